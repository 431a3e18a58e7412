Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Xml

''' <summary>Class of general purpose utility functions
''' </summary>
Public NotInheritable Class Utility

    'shlobj.h
    Private Enum eRecentDocsFlag
        ''' <summary>
        ''' SHARD_PATHA tells the shell that the argument is an ANSI path string, matching
        ''' CharSet.Ansi and VBByRefStr in the declaration below.
        ''' </summary>
        SHARD_PIDL = &H1
        SHARD_PATHA = &H2
    End Enum

#Region "DLL-Declarations"

    ''' <summary>
    ''' VBByRefStr hands the shell a character buffer rather than a managed string reference.
    ''' </summary>
    <DllImport("Shell32.dll", EntryPoint:="SHAddToRecentDocs", ExactSpelling:=True,
      CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Sub SHAddToRecentDocs(
            ByVal aiFlags As eRecentDocsFlag,
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef asFile As String)
    End Sub

    ''' <summary>
    ''' cchMax counts characters including the terminating null. The result is written into the
    ''' buffer passed as pszOut.
    ''' </summary>
    <DllImport("shlwapi.dll", EntryPoint:="PathCompactPathExW", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Shared Function PathCompactPathEx(
            ByVal pszOut As String, ByVal pszSrc As String, ByVal cchMax As Integer, ByVal dwFlags As Integer) As Integer
    End Function

    ''' <summary>
    ''' Returns the length without the null on success, the required buffer size including the null
    ''' when the buffer is too small, and 0 on failure.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetLongPathNameW", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Shared Function GetLongPathName(
            ByVal lpszShortPath As String, ByVal lpszLongPath As String, ByVal cchBuffer As Integer) As Integer
    End Function

    ''' <summary>
    ''' This overload passes only handles and IntPtr values, so the CharSet setting has no effect on
    ''' it.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessageW", ExactSpelling:=True,
      CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Function SendMessageInt32(
            ByVal hwnd As IntPtr,
            ByVal wMsg As UInt32,
            ByVal wParam As IntPtr,
            ByVal lParam As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessageW", ExactSpelling:=True,
      CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function SendMessageInt32(
            ByVal hwnd As IntPtr,
            ByVal wMsg As UInt32,
            ByVal wParam As IntPtr,
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lParam As String) As IntPtr
    End Function

#End Region

    Private Sub New()
    End Sub

#Region "Public Methods"

    ''' <summary>Reads the entire contents of a text file.</summary>
    ''' <param name="aoStream">Stream to read.</param>
    ''' <param name="asText">Returns the entire contents of the file.</param>
    ''' <returns>true for success.</returns>
    Public Shared Function OpenTextFile(
            ByVal aoStream As Stream, ByRef asText As String) As Boolean
        ' Disposing the StreamReader also closes aoStream, so the caller cannot use the stream
        ' afterwards. Without a byte order mark the text is read as UTF-8.
        Using sr As StreamReader = New StreamReader(aoStream)
            asText = sr.ReadToEnd()
            Return True
        End Using
    End Function

    ''' <summary>Loads a text file as lines.</summary>
    ''' <param name="asFile">File name including path.</param>
    ''' <param name="asLines">Returns the lines of the file (one column).</param>
    ''' <param name="abRemoveEndBlanksLines">remove last line feeds / blank lines
    ''' at the end of text file (e.g. if total number of lines of 2 columns shall remain)</param>
    ''' <returns>true for success.</returns>
    Public Shared Function OpenTextFile(
            ByVal asFile As String, ByRef asLines() As String,
            ByVal abRemoveEndBlanksLines As Boolean) As Boolean

        Dim strText As String = ""
        Dim strSplit As String = ""
        ' A missing or unreadable file throws from ReadAllText. Only an empty file gives False,
        ' and asLines is then left unchanged.
        strText = IO.File.ReadAllText(asFile)
        If Not String.IsNullOrEmpty(strText) Then
            ' Strips every trailing CR and LF so that a final line break does not produce an empty
            ' last element. For example, "a\r\nb\r\n" gives 2 lines instead of 3.
            If abRemoveEndBlanksLines Then _
                strText = strText.TrimEnd(New [Char]() {ControlChars.Lf, ControlChars.Cr})

            'detect the line separator (Windows, Mac or Linux files)
            If strText.IndexOf(ControlChars.CrLf, StringComparison.Ordinal) <> -1 Then
                strSplit = ControlChars.CrLf
            ElseIf strText.IndexOf(ControlChars.Lf & ControlChars.Cr, StringComparison.Ordinal) <> -1 Then
                strSplit = ControlChars.Lf & ControlChars.Cr
            ElseIf strText.IndexOf(ControlChars.Lf) <> -1 Then
                strSplit = ControlChars.Lf
            ElseIf strText.IndexOf(ControlChars.Cr) <> -1 Then
                strSplit = ControlChars.Cr
            End If
            If strSplit.Length > 0 Then
                ' Only the first separator style found is used, checked in the order CRLF, LFCR,
                ' LF, CR; in a mixed file the other breaks stay inside the lines. CR and LF have
                ' no special regex meaning, so Regex.Split splits on the literal sequence.
                asLines = Regex.Split(strText, strSplit)
            Else
                ' Text without any line break becomes a single line.
                asLines = New String() {strText}
            End If
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>Loads a text file as lines.</summary>
    ''' <param name="aoStream">Stream to read.</param>
    ''' <param name="asLines">Returns the lines of the file (one column).</param>
    ''' <param name="abRemoveEndBlanksLines">remove last line feeds / blank lines
    ''' at the end of text file (e.g. if total number of lines of 2 columns shall remain)</param>
    ''' <returns>true for success.</returns>
    Public Shared Function OpenTextFile(
            ByVal aoStream As Stream, ByRef asLines() As String,
            ByVal abRemoveEndBlanksLines As Boolean) As Boolean

        Dim strText As String = ""
        Dim strSplit As String = ""
        ' An empty stream falls through without a Return, so the function yields its default False
        ' and asLines is left unchanged.
        If OpenTextFile(aoStream, strText) Then
            If strText.Length > 0 Then
                ' Same trimming and separator rules as the file overload above.
                If abRemoveEndBlanksLines Then _
                    strText = strText.TrimEnd(New [Char]() {ControlChars.Lf, ControlChars.Cr})

                'detect the line separator (Windows, Mac or Linux files)
                If strText.IndexOf(ControlChars.CrLf, StringComparison.Ordinal) <> -1 Then
                    strSplit = ControlChars.CrLf
                ElseIf strText.IndexOf(ControlChars.Lf & ControlChars.Cr, StringComparison.Ordinal) <> -1 Then
                    strSplit = ControlChars.Lf & ControlChars.Cr
                ElseIf strText.IndexOf(ControlChars.Lf) <> -1 Then
                    strSplit = ControlChars.Lf
                ElseIf strText.IndexOf(ControlChars.Cr) <> -1 Then
                    strSplit = ControlChars.Cr
                End If
                If strSplit.Length > 0 Then
                    asLines = Regex.Split(strText, strSplit)
                Else
                    asLines = New String() {strText}
                End If
                Return True
            End If
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Adds the specified path to the List of Recent Documents
    ''' </summary>
    ''' <param name="asFile">The name of the file to be added (with path)</param>
    Public Shared Sub AddToRecentDocs(ByVal asFile As String)
        SHAddToRecentDocs(eRecentDocsFlag.SHARD_PATHA, asFile)
    End Sub

    ''' <summary>
    ''' Replaces invalid chracters in a file name.
    ''' </summary>
    ''' <param name="asFileName">A proper file name (MS Excel, MS Word, ...).</param>
    ''' <param name="asReplacementCharacter">Character which is used to rplace an invalid character.</param>
    ''' <returns>A valid filename.</returns>
    Public Shared Function CleanFileName(
            ByVal asFileName As String, ByVal asReplacementCharacter As Char) As String

        Dim lsInvalidChars() As Char = Path.GetInvalidFileNameChars()

        ' Checked before any replacement, so an invalid replacement character throws
        ' ArgumentException and the name is not processed at all.
        For iIndex As Integer = 0 To lsInvalidChars.Length - 1
            If lsInvalidChars(iIndex) = asReplacementCharacter Then _
                Throw New ArgumentException("Replacement character is invalid.")
        Next iIndex

        CleanFileName = asFileName
        For Each lsInvalidChar As Char In Path.GetInvalidFileNameChars()
            ' Each invalid character is replaced one for one, so the length stays the same:
            ' "a:b?c" with "_" gives "a_b_c".
            CleanFileName = CleanFileName.Replace(lsInvalidChar, asReplacementCharacter)
        Next lsInvalidChar
    End Function

    ''' <summary>Disposes all the objects in the list that implement IDisposable.</summary>
    ''' <param name="aoList">List of IDisposable objects to dispose.</param>
    Public Shared Sub DisposeClear(ByVal aoList As IList(Of IDisposable))
        ' Disposes from the last item to the first, the reverse of the order they were added. An
        ' exception from Dispose stops the loop, and the list is then not cleared.
        For iIndex As Integer = aoList.Count - 1 To 0 Step -1
            aoList(iIndex).Dispose()
        Next iIndex
        aoList.Clear()
    End Sub

    ''' <summary>
    ''' Gets the compacted path using Windows Explorer logic.
    ''' </summary>
    ''' <param name="asPath">The filepath.</param>
    ''' <param name="aiMaxChars">The maximum number of characters of the compacted value.</param>
    ''' <returns>The compacted path.</returns>
    Public Shared Function GetCompactedPath(
            ByVal asPath As String, ByVal aiMaxChars As Integer) As String

        ' The output buffer has the source length plus one: the compacted text is never longer
        ' than the source, and the extra character holds the null terminator.
        Dim lsInvalidChars As String = New String(" "c, asPath.Length + 1)

        ' A return of 0 means the call failed, and the uncompacted path is returned instead.
        If PathCompactPathEx(lsInvalidChars, asPath, aiMaxChars, 0) = 0 Then
            Return asPath
        Else
            ' Trim with an empty character array trims white space, which removes the padding
            ' spaces left in the buffer; TrimEnd then removes the null terminator.
            Return lsInvalidChars.Trim("".ToCharArray()).TrimEnd(ControlChars.NullChar)
        End If

    End Function

    ''' <summary>Returns the long version of the specified short path.</summary>
    ''' <param name="asPath">The short version of the path to convert.</param>
    ''' <returns>The long path or the empty string if an error occurred.</returns>
    Public Shared Function GetLongPath(ByVal asPath As String) As String
        Dim liStartIndex As Integer
        Dim lsPath As String
        Dim liReturn As Integer
        Dim lsLongPath As String
        lsPath = asPath
        ' The "\\?\" prefix lifts the MAX_PATH limit, and liStartIndex 4 strips it from the result
        ' again. Paths already starting with "\\" are passed unchanged and cut from index 0.
        If Not asPath.StartsWith("\\", StringComparison.Ordinal) Then
            lsPath = "\\?\" & lsPath
            liStartIndex = 4
        End If
        ' 32767 characters is the longest extended-length path Windows accepts.
        lsLongPath = New String(" "c, 32767)
        liReturn = GetLongPathName(lsPath, lsLongPath, 32767)
        ' 0 means the path does not exist or cannot be resolved, which is reported as "".
        If liReturn = 0 Then
            Return ""
        ElseIf liReturn > 32767 Then
            lsLongPath = New String(" "c, 32767)
            ' A return above the buffer size is the required size, so the call is repeated with
            ' it.
            liReturn = GetLongPathName(lsPath, lsLongPath, liReturn)
            GetLongPath = lsLongPath.Substring(liStartIndex, _
                liReturn - liStartIndex)
        Else
            ' liReturn excludes the null. Example: "C:\PROGRA~1" becomes "\\?\C:\Program Files",
            ' the call returns 20, and Substring(4, 16) yields "C:\Program Files".
            GetLongPath = lsLongPath.Substring(liStartIndex, _
                liReturn - liStartIndex)
        End If
    End Function

    ''' <summary>Creates the error message for the last error from the System.</summary>
    ''' <returns>A message that describes the error.</returns>
    Public Shared Function GetErrorMessage() As String
        ' Reads the error stored by the last P/Invoke declared with SetLastError:=True. Call it
        ' right after that call, before another one replaces the value.
        Return New Win32Exception(Marshal.GetLastWin32Error()).Message
    End Function

    ''' <summary>Creates the error message with the specified number from the System.</summary>
    ''' <param name="aiNumber">The error number whose error message you want to resolve.</param>
    ''' <returns>A message that describes the error.</returns>
    Public Shared Function GetErrorMessage(ByVal aiNumber As Integer) As String
        Return New Win32Exception(aiNumber).Message
    End Function

    ''' <summary>Creates a temporary file and returns its name.</summary>
    ''' <param name="asPath">The name of the path.</param>
    ''' <returns>The random file in the specified directory path or the empty
    ''' string if an error occurred.</returns>
    ''' <remarks>The file is created as an empty file.</remarks>
    Public Shared Function GetTempFileName(ByVal asPath As String) As String
        GetTempFileName = ""
        If String.IsNullOrEmpty(asPath) Then
            ' Path.GetTempFileName already creates an empty file in the user's temp folder; the
            ' Create below recreates it empty.
            GetTempFileName = Path.GetTempFileName()
        Else
            ' Up to 100 random names are tried. If all of them exist, "" is returned and no file
            ' is created.
            For iIndex As Integer = 0 To 99
                GetTempFileName = Path.Combine(asPath, Path.GetRandomFileName())
                If Not File.Exists(GetTempFileName) Then Exit For
                GetTempFileName = ""
            Next
        End If
        ' Dispose closes the handle at once so the caller can open the file.
        If GetTempFileName.Length <> 0 Then File.Create(GetTempFileName).Dispose()
    End Function

    ''' <summary>Returns a name for a temporary file.</summary>
    ''' <param name="asPath">The name of the path. (Default: temp of windows)</param>
    ''' <param name="asPrefix">Prefix of Filename.</param>
    ''' <param name="asExtension">Extension of file.</param>
    ''' <returns>Fully qualified path and temporary file name.</returns>
    ''' <remarks>This file does not exist. Use System.IO.File.Create to create it.</remarks>
    Public Shared Function GetTempFileName(
            ByVal asPath As String, ByVal asPrefix As String,
            ByVal asExtension As String) As String

        Dim lsPath As String
        ' An empty asPath falls back to the system temp folder.
        If asPath.Length = 0 Then
            lsPath = Path.GetTempPath()
        Else
            lsPath = asPath
        End If

        ' Tries prefix00 to prefix99 and returns the first name that does not exist. With "log"
        ' and "txt", when log00.txt exists the result is log01.txt. If all 100 exist the function
        ' returns Nothing. The file is not created.
        For iIndex As Integer = 0 To 99
            If Not File.Exists(Path.Combine(lsPath,
                    asPrefix & iIndex.ToString("00",
                    CultureInfo.InvariantCulture) & "." & asExtension)) Then

                Return Path.Combine(lsPath, asPrefix & _
                iIndex.ToString("00", CultureInfo.InvariantCulture) & _
                    "." & asExtension)
            End If
        Next
    End Function

    ''' <summary>Saves the data in the DataTable to the specified TextWriter.</summary>
    ''' <param name="aoTable">The DataTable to be used as the data source. </param>
    ''' <param name="aoTextWriter">The stream to which you will save.</param>
    Public Shared Sub SaveDataTableToStream(
            ByVal aoTable As DataTable, ByVal aoTextWriter As TextWriter)
        ' Output is tab-separated: a header line of captions, where Caption is the ColumnName
        ' unless set otherwise, followed by one line per row.
        Dim lbFirst As Boolean = True
        With aoTable
            For iColumn As Integer = 0 To .Columns.Count - 1 Step 1
                If lbFirst Then
                    lbFirst = False
                Else
                    aoTextWriter.Write(ControlChars.Tab)
                End If
                aoTextWriter.Write(.Columns(iColumn).Caption)
            Next iColumn
            For Each loRow As DataRow In .Rows
                lbFirst = True
                For iColumn As Integer = 0 To .Columns.Count - 1 Step 1
                    If lbFirst Then
                        lbFirst = False
                        ' The line break is written before each row rather than after it. The
                        ' output therefore ends without a line break, and a table without rows
                        ' gives only the header line.
                        aoTextWriter.Write(ControlChars.CrLf)
                    Else
                        aoTextWriter.Write(ControlChars.Tab)
                    End If
                    ' DBNull cells become empty fields; other values are written with ToString in
                    ' the current culture.
                    If loRow.IsNull(iColumn) Then
                        aoTextWriter.Write("")
                    Else
                        aoTextWriter.Write(loRow(iColumn).ToString)
                    End If
                Next iColumn
            Next loRow
        End With
    End Sub
    ''' <summary>Returns the specified number of characters from the right of a string.</summary>
    ''' <param name="asValue">String expression from which the rightmost characters are returned.</param>
    ''' <param name="aiLength">Number of characters to return.</param>
    ''' <returns>The rightmost characters of the string.</returns>
    Public Shared Function StringRight(ByVal asValue As String, ByVal aiLength As Integer) As String
        ' "abcdef" with 2 gives "ef". An aiLength larger than the string throws
        ' ArgumentOutOfRangeException.
        Return asValue.Substring(asValue.Length - aiLength, aiLength)
    End Function

    ''' <summary>Removes the specified number of characters from the end of a string.</summary>
    ''' <param name="asText">Original text</param>
    ''' <param name="aiCount">Number of characters to remove.</param>
    ''' <returns>shortened text</returns>
    Public Shared Function StringTrimEnd(ByVal asText As String, ByVal aiCount As Integer) As String
        ' "abcdef" with 2 gives "abcd". An aiCount above the length throws
        ' ArgumentOutOfRangeException.
        Return asText.Substring(0, asText.Length - aiCount)
    End Function

    ''' <summary>Adds an Attribute to a <see cref="XmlNode"></see></summary>
    ''' <param name="aoNode">XmlNode to add to.</param>
    ''' <param name="asName">Name of new attribute.</param>
    ''' <param name="asValue">Value of new attribute.</param>
    Public Shared Sub AddXMLAttribute(
            ByVal aoNode As XmlNode,
            ByVal asName As String, ByVal asValue As String)
        ' OwnerDocument is Nothing when aoNode is the XmlDocument itself, so the node must be an
        ' element inside a document.
        Dim newAttribute As XmlAttribute = aoNode.OwnerDocument.CreateAttribute(asName)
        newAttribute.InnerText = asValue
        ' An existing attribute with the same name is removed and replaced by the new one.
        aoNode.Attributes.Append(newAttribute)
    End Sub

    ''' <summary>Sends the specified message to a window or control.</summary>
    ''' <param name="aiHandle">The handle of the window or control to receive the window
    ''' procedure message. </param>
    ''' <param name="aiMessage">The message. </param>
    ''' <param name="WParam">Message-specific information. </param>
    ''' <param name="LParam">Message-specific information. </param>
    ''' <returns>The LRESULT value resulting from the message's processing. </returns>
    Public Shared Function SendMessage(ByVal aiHandle As IntPtr, ByVal aiMessage As Integer,
                                       ByVal WParam As IntPtr, ByVal LParam As IntPtr) As IntPtr

        ' CUInt throws OverflowException for a negative aiMessage.
        Return SendMessageInt32(aiHandle, CUInt(aiMessage), WParam, LParam)
    End Function

    ''' <summary>Sends the specified message with a string parameter to a window or control.</summary>
    ''' <param name="aiHandle">The handle of the window or control to receive the window
    ''' procedure message. </param>
    ''' <param name="aiMessage">The message. </param>
    ''' <param name="WParam">Message-specific information.</param>
    ''' <param name="LParam">Message-specific information as string.</param>
    ''' <returns>The LRESULT value resulting from the message's processing. </returns>
    Public Shared Function SendMessage(ByVal aiHandle As IntPtr, ByVal aiMessage As Integer,
                                       ByVal WParam As IntPtr, ByVal LParam As String) As IntPtr

        ' As above, a negative aiMessage throws OverflowException in CUInt.
        Return SendMessageInt32(aiHandle, CUInt(aiMessage), WParam, LParam)
    End Function

    ''' <summary>
    '''  Reads the lines of a text file and gives the items per columns according
    '''  to the decimal symbol (comma or point). Items separation is
    '''  based on tab, comma or spaces. Any quotation marks (") will be
    '''  removed.
    ''' </summary>
    ''' <param name="asText">In: Content of text file as array of strings.
    ''' Each line of the source file contains the list of values of one sample</param>
    ''' <param name="asDecimalSymbol">In: Formatting symbol for current decimal separation, i.e. "," as comma and "." as point </param>
    ''' <returns>Out: List of columns. Each column contains the values of one channel.
    ''' On error the return value is 'nothing'.</returns>
  Public Shared Function SplitToColumns(
            ByVal asText() As String,
            ByVal asDecimalSymbol As String) As IList(Of String())
        ' Starts the import at the first line.
        Return SplitToColumns(asText, asDecimalSymbol, 0)
    End Function 'SplitToColumns

  ''' <summary>
  '''  Reads the lines of a text file or a part of and gives the items per columns according
  '''  to the decimal symbol (comma or point). Items separation is
  '''  based on tab, comma or spaces. Any quotation marks (") will be
  '''  removed.
  ''' </summary>
  ''' <param name="asText">In: Content of text file as array of strings.
  ''' Each line of the source file contains the list of values of one sample</param>
  ''' <param name="asDecimalSymbol">In: Formatting symbol for current decimal separation, i.e. "," as comma and "." as point </param>
  ''' <param name="aiStartRow">In: First row of import (to skip start of file).</param>
  ''' <returns>Out: List of columns. Each column contains the values of one channel.
  ''' On error the return value is 'nothing'.</returns>
  Public Shared Function SplitToColumns(
    ByVal asText() As String,
    ByVal asDecimalSymbol As String,
    ByVal aiStartRow As Integer) As IList(Of String())

    Try
      ' Only the line at aiStartRow decides the separator mode for all rows. An index beyond the
      ' array lands in the Catch, and the function returns Nothing.
      Dim str As String = asText(aiStartRow).Trim 'read first line to determine the splitter

      'find splitter char sequence
      Dim li_analysing_xcl As Integer
      ' With a comma as decimal symbol, commas are never separators. Tab lines keep mode 0, and
      ' quoted values either split on "," sequences (1) or just lose their quotes (2). Otherwise
      ' runs of spaces split (4).
      If asDecimalSymbol = "," Then
        If Not str.Contains(ControlChars.Tab) Then
          If str.Contains("""") Then
            If str.Contains(""",""") Then
              'any quotation mark seuence "," -> ","-splitter
              li_analysing_xcl = 1
            Else
              'any other quotation mark sequence " -> "-splitter
              li_analysing_xcl = 2
            End If
          ElseIf str.Contains(" ") Then
            li_analysing_xcl = 4   'spaces -> spaces split
          End If
        End If
      ElseIf asDecimalSymbol = "." Then
        ' With a point as decimal symbol, tab lines only lose their quotes (2). Otherwise ","
        ' between quotes gives 1, quotes with spaces give 5, plain commas give 3 and spaces give
        ' 4.
        If str.Contains(ControlChars.Tab) Then
          If str.Contains("""") Then li_analysing_xcl = 2
        Else
          If str.Contains("""") Then
            If str.Contains(""",""") Then
              li_analysing_xcl = 1
            ElseIf str.Contains(" ") Then
              li_analysing_xcl = 5
            Else
              li_analysing_xcl = 2
            End If
          ElseIf str.Contains(",") Then
            li_analysing_xcl = 3                  'comma -> tab
          ElseIf str.Contains(" ") Then
            li_analysing_xcl = 4          'spaces -> spaces split
          End If

        End If
      End If

      'replace characters and rebuild the string -----------------
      str = asText(aiStartRow).Trim
      ' Mode 0 changes nothing, so the line is split on tabs only. Example with ".": "1.5,2.5" is
      ' mode 3 and becomes "1.5" and "2.5".
      Select Case li_analysing_xcl
        Case 1
          str = str.Replace("""," & """", ControlChars.Tab).Replace("""", "")
        Case 2
          str = str.Replace("""", "")
        Case 3
          str = str.Replace(",", ControlChars.Tab)
        Case 4
          ' " +" folds a run of spaces into a single tab so that aligned columns do not create
          ' empty items: "1,5   2,5" gives "1,5" and "2,5".
          str = Regex.Replace(str, " +", ControlChars.Tab)
        Case 5
          str = Regex.Replace(str, " +", ControlChars.Tab).Replace("""", "")
        Case Else
      End Select
      ' The item count of the first row sets the initial number of columns.
      Dim v_str_items() As String = str.Split(ControlChars.Tab)


      'split Items
      Dim li_last_row As Integer = asText.Length - aiStartRow       'number of rows in return array
      Dim li_current_cols As Integer                                  'just count columns
      ' Each column holds one entry per row from aiStartRow to the end; 10 lines with aiStartRow 2
      ' give arrays of 8.
      Dim loaColumns As New List(Of String())(v_str_items.Length)   'one array per column

      'build one column per item of the first row ---------------------
      Dim loColumn() As String                                  'single column of return array
      For li_col As Integer = 0 To v_str_items.Length - 1 Step 1
        loColumn = New String(li_last_row - 1) {}              'fetch into col-array
        loaColumns.Add(loColumn)
      Next li_col

      'fill columns and rows, start with the first row ----------------
      For li_loop_row As Integer = aiStartRow To asText.Length - 1 Step 1
        ' Every row gets the replacement chosen for the first row, even when it is formatted
        ' differently.
        str = asText(li_loop_row).Trim
        Select Case li_analysing_xcl          'handle character replacements
          Case 1                              'replace gatherd splitter sign with tab
            str = str.Replace("""," & """", ControlChars.Tab).Replace("""", "")
          Case 2
            str = str.Replace("""", "")       'replace any quotation mark
          Case 3                              'replace comma with tab
            str = str.Replace(",", ControlChars.Tab)
          Case 4                              'replace spaces with tab
            str = Regex.Replace(str, " +", ControlChars.Tab)
          Case 5                              'replace spaces with tab and remove quotation marks
            str = Regex.Replace(str, " +", ControlChars.Tab).Replace("""", "")
          Case Else
        End Select
        v_str_items = str.Split(ControlChars.Tab)

        'in case on irregular items in row -> add blank items
        If v_str_items.Length > loaColumns.Count Then
          ' A row wider than all earlier ones adds columns, and their cells for earlier rows stay
          ' Nothing.
          li_current_cols = loaColumns.Count
          For li_col As Integer = li_current_cols To v_str_items.Length - 1 Step 1
            loColumn = New String(li_last_row - 1) {} 'new column-array
            loaColumns.Add(loColumn)
          Next li_col
        End If

        'put items per column
        For li_col As Integer = 0 To v_str_items.Length - 1 Step 1
          ' The row index is shifted by aiStartRow so the first imported row lands at 0. A row
          ' shorter than the column count leaves its missing cells as Nothing.
          loaColumns(li_col)(li_loop_row - aiStartRow) = v_str_items(li_col)
        Next li_col
      Next li_loop_row

      Return loaColumns      'invalid number of values will generate exception

    Catch foExcept As Exception
      ' Any exception is written to the trace, and the function returns Nothing, its default
      ' value.
      Trace.WriteLine(foExcept.ToString)
    End Try

  End Function  'SplitToColumns


    ''' <summary>Copies bytes from one stream to another.</summary>
    ''' <param name="aoSource">Source stream to copy from.</param>
    ''' <param name="aoTarget">Target stream to copy to.</param>
    ''' <param name="aiLength">Amount of bytes to be copied.</param>
    Public Shared Sub StreamCopy(
            ByVal aoSource As Stream, ByVal aoTarget As Stream,
            ByVal aiLength As Integer)

        Dim data(4095) As Byte
        Dim bytesRead As Integer
        Dim length As Integer

        'write the required bytes
        Dim remaining As Integer = aiLength
        ' Reads at most 4096 bytes per pass, so 10000 bytes are copied as 4096, 4096 and 1808. A
        ' zero or negative aiLength copies nothing.
        While remaining > 0
            If remaining >= 4096 Then
                length = 4096
            Else
                length = remaining
            End If
            ' Read may return fewer bytes than requested, so only bytesRead is written and
            ' subtracted.
            bytesRead = aoSource.Read(data, 0, length)
            ' The end of the source stops the copy early, so fewer than aiLength bytes are then
            ' copied without an error.
            If bytesRead = 0 Then Exit While
            aoTarget.Write(data, 0, bytesRead)
            remaining -= bytesRead
        End While

    End Sub

    ''' <summary>Deletes the specified file.</summary>
    ''' <param name="asFile"> Name of the file to be deleted.</param>
    ''' <returns>True if successful.</returns>
    Public Shared Function DeleteFile(ByVal asFile As String) As Boolean
        Try
            ' File.Delete does not throw when the file does not exist, so a missing file also
            ' yields True.
            File.Delete(asFile)
            Return True
        Catch ex As Exception
            ' Any failure is traced, and the function returns False, its default value.
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>Creates a new NumberFormatInfo.</summary>
    ''' <param name="aiPrecision">Indicates the number of decimal places.</param>
    ''' <returns>NumberFormatInfo object based on the current culture.</returns>
    Public Shared Function CreateNumberFormatInfo(
            ByVal aiPrecision As Integer) As NumberFormatInfo

        Dim loNumberFormatInfo As NumberFormatInfo
        ' A new CultureInfo gives a separate NumberFormatInfo, so setting the digits does not
        ' alter the current culture's formatting.
        loNumberFormatInfo = New CultureInfo(CultureInfo.CurrentCulture.Name).NumberFormat
        ' NumberDecimalDigits accepts 0 to 99; other values throw ArgumentOutOfRangeException.
        loNumberFormatInfo.NumberDecimalDigits = aiPrecision
        Return loNumberFormatInfo
    End Function

#End Region

End Class
