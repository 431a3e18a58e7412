''' <summary>
''' Factory contract that chooses an IFileReader to suit a given file name.
''' </summary>
Public Interface IReaderFactory

    ''' <summary>
    ''' Creates a new FileReader appropriate to the file
    ''' type implied in the filename.
    ''' </summary>
    ''' <remarks>
    ''' If the file does not exist, then a null is returned.
    ''' </remarks>
    Function CreateReader(filename As String) As IFileReader

End Interface
