' Appends diagnostic entries to one file as a stream of XML fragments, each one an Event or Trace
' element followed by a newline, with no enclosing root. The constructor keeps the file bounded by
' cutting old entries once it passes a size limit, or it creates the missing folder so that the
' first append can create the file. Each writer builds its element in memory with an XmlWriter
' over a StringBuilder, appends the text as UTF-16 in a single call, and swallows any exception.
' AllowTraceLogging gates trace entries and TraceEventCore, but error entries are written
' regardless of it.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Xml
Public NotInheritable Class EventLogger
  Inherits TraceListener2
  '--------------------------------------------------------------------------------------------------
  Public Enum eEventType
    None = 0
    Critical = 1
    Warning = 2
    Information = 3
  End Enum 'eEventType 
  Private msFilename As String
  '--------------------------------------------------------------------------------------------------
  Public Property AllowTraceLogging As Boolean = True
  Public Property Filename As String
    Get
      Return Me.msFilename
    End Get
    Private Set(value As String)
      Me.msFilename = value
    End Set
  End Property 'Filename
  '--------------------------------------------------------------------------------------------------
  Public Sub New(ByVal asFile As String)
    Me.Filename = asFile

    If File.Exists(Me.Filename) Then
      '--- The file is big then remove the first events ---
      Try
        Dim oInfo As New System.IO.FileInfo(Me.Filename)
        Dim sText As String
        Dim iPos As Integer
        ' Length is in bytes, while the 200000 limit below counts characters; for UTF-16 text the
        ' two are about the same size, so a trimmed file ends up just under the size that triggers
        ' trimming.
        If oInfo.Length > 400000 Then
          sText = File.ReadAllText(asFile)
          ' Steps through each CRLF that is followed by '<', where an element begins, until the
          ' tail from that point is shorter than 200000 characters; in a 300000-character file
          ' that is the first boundary past index 100000.
          Do
            iPos = sText.IndexOf(vbCrLf & "<", iPos + 1, StringComparison.Ordinal)
          Loop While iPos >= 0 AndAlso sText.Length - iPos >= 200000
          ' Skipping the two newline characters makes the file start at an element; if no boundary
          ' was found, iPos is -1 and the file is left as it is.
          If iPos >= 0 Then File.WriteAllText(asFile, sText.Substring(iPos + 2), Encoding.Unicode)
        End If
      Catch ex As System.Exception
      Finally
      End Try
    Else
      '--- Make sure that file itself can be created by creating the directory ---
      Dim asDir As String = Path.GetDirectoryName(asFile)
      ' GetDirectoryName gives an empty string for a bare file name, which means the current
      ' folder, so no folder is created.
      If Not String.IsNullOrEmpty(asDir) AndAlso Not Directory.Exists(asDir) Then Directory.CreateDirectory(asDir)
    End If
  End Sub 'New


  '--------------------------------------------------------------------------------------------------
  Public Sub AddError(ByVal aoException As System.Exception)
    If aoException IsNot Nothing Then
      If aoException.InnerException IsNot Nothing Then
        ' Inner exceptions are logged first, so a chain is written from innermost to outermost,
        ' each one as its own Warning entry.
        AddError(aoException.InnerException) 'recurse
      End If
      Dim sMethodName As String = ""
      Dim sStackTrace As String = ""
      If aoException.TargetSite IsNot Nothing Then
        sMethodName = aoException.TargetSite.ToString()
      End If
      If aoException.StackTrace IsNot Nothing Then
        sStackTrace = aoException.StackTrace.ToString()
      End If
      AddError(aoException.Source, sMethodName, "", EventLogger.eEventType.Warning, aoException.Message, sStackTrace)
    End If
  End Sub 'AddError
  '..................................................................................................
  Public Sub AddError(ByVal asSource As String, ByVal asMethod As String, ByVal asParameters As String, ByVal aiEventType As EventLogger.eEventType, ByVal asDescription As String, ByVal asStackTrace As String)
    Dim oSettings As New XmlWriterSettings()
    Dim oSB As New StringBuilder()
    Dim oXml As XmlWriter = Nothing

    Try
      ' CheckCharacters False lets messages that hold characters invalid in XML pass instead of
      ' throwing; Fragment allows a lone element without a document.
      oSettings.CheckCharacters = False
      oSettings.CloseOutput = True
      oSettings.ConformanceLevel = ConformanceLevel.Fragment
      oSettings.Encoding = Encoding.Unicode
      oSettings.Indent = True
      ' Each attribute of an Event goes on its own line, unlike Trace entries.
      oSettings.NewLineOnAttributes = True
      oSettings.NewLineHandling = NewLineHandling.None

      oXml = XmlWriter.Create(oSB, oSettings)

      oXml.WriteStartElement("Event")

      ' Local time with milliseconds in an invariant format, so the text does not depend on the
      ' culture of the machine.
      oXml.WriteAttributeString("Date", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture))
      oXml.WriteAttributeString("PID", Process.GetCurrentProcess().Id.ToString(CultureInfo.InvariantCulture))
      oXml.WriteAttributeString("Source", asSource)
      oXml.WriteAttributeString("Method", asMethod)
      oXml.WriteAttributeString("Parameters", asParameters)
      oXml.WriteAttributeString("Type", aiEventType.ToString)
      oXml.WriteAttributeString("Description", asDescription)
      oXml.WriteElementString("StackTrace", asStackTrace)
      oXml.WriteEndElement()
      ' On Windows this newline is the CRLF that the constructor searches for, together with the
      ' next '<', when it trims old entries.
      oXml.WriteWhitespace(Environment.NewLine)
      oXml.Flush()

      ' The file is opened, appended to and closed for each entry; if that fails, for example
      ' while another process holds the file, the entry is lost silently.
      File.AppendAllText(Me.Filename, oSB.ToString(), Encoding.Unicode)
    Catch ex As System.Exception
    Finally
      If oXml IsNot Nothing Then oXml.Close()
    End Try
  End Sub 'AddError
  '..................................................................................................
  Public Sub AddTrace(ByVal asSource As String, <CallerMemberName()> Optional ByVal asMethod As String = "")
    ' CallerMemberName fills asMethod with the name of the calling member when the argument is
    ' omitted.
    AddTrace(asSource, asMethod, "")
  End Sub 'AddTrace
  '..................................................................................................
  Public Sub AddTrace(ByVal asSource As String, ByVal asMethod As String, ByVal asParameters As String)
    If Me.AllowTraceLogging Then
      Dim oSettings As New XmlWriterSettings()
      Dim oSB As New StringBuilder()
      Dim oXml As XmlWriter = Nothing

      Try
        oSettings.CheckCharacters = False
        oSettings.CloseOutput = True
        oSettings.ConformanceLevel = ConformanceLevel.Fragment
        oSettings.Encoding = Encoding.Unicode
        oSettings.Indent = True
        oSettings.NewLineOnAttributes = False
        oSettings.NewLineHandling = NewLineHandling.None

        oXml = XmlWriter.Create(oSB, oSettings)

        oXml.WriteStartElement("Trace")

        oXml.WriteAttributeString("Date", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture))
        oXml.WriteAttributeString("PID", Process.GetCurrentProcess().Id.ToString(CultureInfo.InvariantCulture))
        oXml.WriteAttributeString("Source", asSource)
        oXml.WriteAttributeString("Method", asMethod)
        ' An empty parameter string leaves out the attribute; a Nothing value makes Length throw,
        ' the Catch absorbs that, and no entry is written.
        If asParameters.Length <> 0 Then
          oXml.WriteAttributeString("Parameters", asParameters)
        End If
        oXml.WriteEndElement()
        oXml.WriteWhitespace(Environment.NewLine)
        oXml.Flush()

        File.AppendAllText(Me.Filename, oSB.ToString(), Encoding.Unicode)
      Catch ex As System.Exception
      Finally
        If oXml IsNot Nothing Then oXml.Close()
      End Try
    End If
  End Sub 'AddTrace
  '..................................................................................................
  Public Sub Clear()
    ' Only the file is removed; the next append creates it again in the same folder.
    If File.Exists(Me.Filename) Then File.Delete(Me.Filename)
  End Sub 'Clear
  '--------------------------------------------------------------------------------------------------
  Protected Overrides Sub TraceEventCore(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal eventType As TraceEventType, ByVal id As Integer, ByVal message As String)
    If Me.AllowTraceLogging Then
      Dim oSettings As New XmlWriterSettings()
      Dim oSB As New StringBuilder()
      Dim oXml As XmlWriter = Nothing

      Try
        oSettings.CheckCharacters = False
        oSettings.CloseOutput = True
        oSettings.ConformanceLevel = ConformanceLevel.Fragment
        oSettings.Encoding = Encoding.Unicode
        oSettings.Indent = True
        oSettings.NewLineOnAttributes = False
        oSettings.NewLineHandling = NewLineHandling.None

        oXml = XmlWriter.Create(oSB, oSettings)

        oXml.WriteStartElement("Trace")

        oXml.WriteAttributeString("Date", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture))
        oXml.WriteAttributeString("PID", Process.GetCurrentProcess().Id.ToString(CultureInfo.InvariantCulture))
        ' Only the message reaches the file; the source, event type, ID and cache passed in are
        ' not written.
        oXml.WriteAttributeString("Message", message)
        oXml.WriteEndElement()
        oXml.WriteWhitespace(Environment.NewLine)
        oXml.Flush()

        File.AppendAllText(Me.Filename, oSB.ToString(), Encoding.Unicode)
      Catch ex As System.Exception
      Finally
        If oXml IsNot Nothing Then oXml.Close()
      End Try
    End If
  End Sub 'TraceEventCore
  '--------------------------------------------------------------------------------------------------

End Class 'EventLogger
