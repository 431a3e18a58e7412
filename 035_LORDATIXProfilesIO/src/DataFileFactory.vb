Imports System.IO
Imports LORDATIX.Profiles

''' <summary>
''' Custom factory used to copy Profile Data Files.
''' </summary>
Public NotInheritable Class DataFileFactory
    
#Region "Code"

    ''' <summary>
    ''' Handed unchanged to every reader this factory calls; it is the only state the factory
    ''' keeps.
    ''' </summary>
    Private ReadOnly _dataFileProcessor As DataFileProcessor

    #Region "Constructor"
                
    ''' <summary>
    ''' Creates a new instance of the Profile Factory.
    ''' </summary>
    ''' <param name="aDataFileProcessor">Data Processor to be used to 
    ''' process the files being created.</param>
    ''' <remarks></remarks>
    Public Sub New(aDataFileProcessor As DataFileProcessor)
        MyBase.New()
        _dataFileProcessor = aDataFileProcessor
    End Sub

    #End Region

    #Region "Public Functions"

    ''' <summary>
    ''' Makes an in-memory copy of the given data file.
    ''' </summary>
    ''' <param name="aSource">Source file to copy.</param>
    ''' <returns>In-memory copy or NOTHING</returns>
    ''' <remarks>This function uses the PPF Reader/Writer to copy the file.</remarks>
    Public Function Copy(aSource As DataFile) As DataFile
        Dim oRetVal As DataFile = Nothing

        Try
            ' The copy is a round trip. The source is written as PPF into memory and then read
            ' back into a new DataFile.
            Using oStream As New MemoryStream
                Dim oWriter As New PPFWriter
                ' Only a return of 1 counts as success. Any other code leaves the result as
                ' Nothing.
                If oWriter.Write(aSource, oStream) = 1 Then
                    Dim oReader As New PPFReader
                    ' Rewind so the reader starts at the first byte the writer produced, not
                    ' where the writer stopped.
                    oStream.Position = 0
                    oRetVal = New DataFile
                    If oReader.Read(oRetVal, oStream, _dataFileProcessor, True) <> 1 Then oRetVal = Nothing
                End If
            End Using

        Catch
            oRetVal = Nothing
        End Try
        Return oRetVal
    End Function
    ''' <summary>
    ''' Creates a data file from the given source file.
    ''' </summary>
    ''' <param name="aSource">File to create the profile data file from.</param>
    ''' <returns>Structured Data File or NOTHING</returns>
    ''' <remarks>This function supports any file format supported by a 
    ''' <see cref="LORDATIX.Profiles.IO.ReaderFactory">File Reader Factory</see> Method.</remarks>
    Public Function Create(ByVal aSource As String) As DataFile
        Dim oRetVal As DataFile = Nothing
        Dim oReader As IFileReader
        Dim oRF As IReaderFactory = New ReaderFactory
        Try
            ' The reader factory chooses a reader from the path. Nothing means the format is
            ' not supported, and the result stays Nothing.
            oReader = oRF.CreateReader(aSource)
            If Not (oReader Is Nothing) Then
                oRetVal = New DataFile
                If (oReader.Read(oRetVal, aSource, _dataFileProcessor) <> 1) Then
                    oRetVal = Nothing
                End If
            End If
        Catch
            oRetVal = Nothing
        End Try
        Return oRetVal
    End Function
    ''' <summary>
    ''' Creates a Data File from an open stream.
    ''' </summary>
    ''' <param name="aSource">Stream to read from.</param>
    ''' <returns>Data file or NOTHING</returns>
    ''' <remarks>Currently the only supported source format is that of native PPF files.</remarks>
    Public Function Create(ByVal aSource As Stream) As DataFile
        Dim oRetVal As DataFile = Nothing
        Try
            ' Stream input is always read as PPF, whatever the stream holds.
            Dim oReader As IFileReader = New PPFReader
            If Not (oReader Is Nothing) Then
                oRetVal = New DataFile
                ' The stream is not rewound or disposed here. Its position and lifetime stay
                ' with the caller.
                If (oReader.Read(oRetVal, aSource, _dataFileProcessor) <> 1) Then
                    oRetVal = Nothing
                End If
            End If
        Catch
            oRetVal = Nothing
        End Try
        Return oRetVal
    End Function

    #End Region

#End Region

End Class
