Imports System.IO

''' <summary>
''' Defines minimum functionality for a Data File reader.  Readers
''' usually support reading a public format, but may otherwise
''' extend existing functionality and may not be public.
''' </summary>
Public Interface IFileReader

    ''' <summary>
    ''' Reads a file at the specified path and populates the
    ''' instance of DataFile.
    ''' </summary>
    Function Read(aFile As DataFile, aPath As String, aProcessor As DataFileProcessor) As Int32

    ''' <summary>
    ''' Reads a DataFile from the specified stream and populates the
    ''' instance of DataFile.
    ''' </summary>
    Function Read(aFile As DataFile, aStream As Stream, aProcessor As DataFileProcessor) As Int32

End Interface

''' <summary>
''' Defines minimum methods for a writer of DataFile
''' </summary>
Public Interface IFileWriter

    ''' <summary>
    ''' Writes the in-memory DataFile to the designated file path
    ''' </summary>
    Function Write(aSource As DataFile, aTarget As String) As Int32

    ''' <summary>
    ''' Writes the in-memory DataFile to the designated stream
    ''' </summary>
    Function Write(aSource As DataFile, aTarget As Stream) As Int32

End Interface
