Imports System.Globalization
Imports System.IO

Imports LORDATIX
Imports LORDATIX.Units
Public NotInheritable Class DipstickReader
  Implements IFileReader

#Region "DataStorage class"
  Private NotInheritable Class DataStorage
    Friend Profile As New Collections.FixedList(Of Single)

#Region "Properties"
    Private Property Capacity As Integer

    Private ReadOnly Property NumberFormat As NumberFormatInfo

    Private _Length As Integer
    Friend Property Length As Integer
      Get
        Return _Length
      End Get
      Private Set(ByVal value As Integer)
        _Length = value
      End Set
    End Property
#End Region 'Properties

#Region "Code"
#Region "Construction & Destruction"
    Friend Sub New(ByVal aInitialCapacity As Integer, ByVal aNumberFormat As NumberFormatInfo)
      MyBase.New()
      Capacity = aInitialCapacity
      _NumberFormat = aNumberFormat
      ResizeToCapacity()
    End Sub
#End Region 'Construction & Destruction

#Region " Data In Methods "
    ''' <summary>
    ''' When full, capacity grows by 20 percent, so 1000 becomes 1200.
    ''' </summary>
    Private Sub Increment()
      If (Length = Capacity) Then
        Capacity = CInt(1.2 * Capacity)
        ResizeToCapacity()
      End If
      Length += 1
    End Sub 'Increment()

    Private Sub ResizeToCapacity()
      Profile.Resize(Capacity)
    End Sub 'ResizeToCapacity()

    Friend Sub AddLine(ByVal aData As String)
      ' Parsing uses the invariant format, so a comma decimal separator is not accepted. A
      ' non-numeric line throws, and the exception ends the read.
      Dim lValue As Single = Single.Parse(aData, NumberFormat)
      Profile.Add(lValue)
      Increment()
    End Sub
#End Region 'Data In Methods

#End Region 'Code
  End Class 'DataStorage
#End Region 'DataStorage class

#Region "CountRows function"
  ''' <summary>
  ''' Estimates the initial row count at about seven bytes per line, so a 7000-byte stream starts
  ''' with room for 1000 values. Non-seekable streams with no given length fall back to 5000. This
  ''' is only a starting capacity, since storage grows as needed.
  ''' </summary>
  Private Shared Function CountRows(ByVal aStream As Stream, _
                                    ByVal aStreamLength As Long) As Integer
    If (aStream Is Nothing) Then Throw New ArgumentNullException("aStream")
    Dim lRows As Integer
    If (aStreamLength = 0) Then
      If (aStream.CanSeek()) Then
        lRows = CInt(aStream.Length / 7.0R)
      Else
        lRows = 5000
      End If
    Else
      lRows = CInt(aStreamLength / 7.0R)
    End If

    Return lRows
  End Function 'CountRows
#End Region 'CountRows function

#Region " IFileReader Members "

  Public Function Read(ByVal aFile As DataFile, _
                       ByVal aPath As String, _
                       ByVal aProcessor As DataFileProcessor) As Integer _
      Implements IFileReader.Read
    Dim lStatus As Integer
    Using lStream As FileStream = File.Open(aPath, FileMode.Open, FileAccess.Read, FileShare.Read)
      lStatus = Read(aFile, lStream, aProcessor)
    End Using
    ' Names are set only on success. For example, "survey.txt" gives OriginalFile "survey.txt"
    ' and "survey" for the title and Name.
    If (lStatus = 1) Then
      Dim lFileName As String = Path.GetFileName(aPath)
      aFile.OriginalFile.SetValue(lFileName)
      lFileName = Path.GetFileNameWithoutExtension(lFileName)
      aFile.SectionTitle.SetValue(lFileName)
      aFile.Name = lFileName
    End If
    Return lStatus
  End Function
  Public Function Read(ByVal aFile As DataFile, _
                       ByVal aStream As Stream, _
                       ByVal aProcessor As DataFileProcessor) As Integer _
      Implements IFileReader.Read
    Dim lNumHeaderLines As Integer
    Dim lStatus As Integer
    Dim lData As DataStorage = Nothing
    Dim lNumberFormat As NumberFormatInfo = NumberFormatInfo.InvariantInfo
    Using lRd As StreamReader = New StreamReader(aStream)
      Dim lLine As String = Nothing
      ' Lines starting with a double quote are headers. The first line that does not is kept in
      ' lLine and becomes the first data value.
      Do
        lLine = lRd.ReadLine()
        If (lLine Is Nothing) _
            OrElse (Not lLine.StartsWith("""", StringComparison.Ordinal)) Then Exit Do
        lNumHeaderLines += 1
      Loop
      If (lLine Is Nothing) Then
        'can't do Exit Do...Loop when the Do Loop condition is a multiline expression
        ' will just skip reading data and process as "no data read" returning status 0
      Else
        ' The length includes the header bytes, so the estimate slightly overcounts.
        Dim lRows As Integer = CountRows(lRd.BaseStream, 0)
        lData = New DataStorage(lRows, lNumberFormat)
        Do While lLine IsNot Nothing
          If lLine.Trim().Length > 0 Then lData.AddLine(lLine)
          lLine = lRd.ReadLine()
        Loop
      End If
    End Using
    ' A file with only headers, or with no lines, yields NoData and adds no profile.
    If (lData IsNot Nothing) AndAlso (lData.Length > 0) Then
      ' Populate Data Into File
      Dim lProfile As Profile = aFile.Profiles.Add()
      lProfile.Name.SetValue("Channel")
      lProfile.Location.SetUnit(eUnit.Inches, False)
      lProfile.Elevation.SetUnit(eUnit.Inches, False)
      lProfile.Elevation.SetValues(lData.Profile.AsSegment())
      ' Set File Info
      aFile.DateLastModified.SetValue(DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
      aFile.TimeLastModified.SetValue(DateTime.Now.ToString("HHmmss", CultureInfo.InvariantCulture))
      aFile.DateImported.SetValue(DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
      aFile.TimeImported.SetValue(DateTime.Now.ToString("HHmmss", CultureInfo.InvariantCulture))
      aFile.SampleInterval.SetUnit(eUnit.Feet, False)
      aFile.SampleInterval.SetValue(1.0!)
      aFile.StartMilepost.SetUnit(eUnit.Feet, False)
      aFile.StopMilepost.SetUnit(eUnit.Feet, False)
      aFile.Distance.SetUnit(eUnit.Feet, False)
      aFile.DistanceOffset.SetUnit(eUnit.Feet, False)
      aFile.NumPoints.SetValue(lData.Length)
      ' Process File
      If (aProcessor IsNot Nothing) Then aProcessor.ProcessFile(aFile)
      lStatus = 1
    Else
      lStatus = 0
    End If

    Return lStatus
  End Function

#End Region 'IFileReader Members

End Class 'DipstickReader
