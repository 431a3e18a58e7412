' Picks a reader by the file name's extension, ignoring case, and returns Nothing when the
' extension is unknown, missing or unreadable.
Imports System.IO

''' <summary>
''' Chooses and creates a reader used to open a file
''' </summary>
Public NotInheritable Class ReaderFactory
  Implements IReaderFactory
  
  Public Function CreateReader(filename As String) As IFileReader Implements IReaderFactory.CreateReader
    Dim extension As String = Nothing
    ' If Path.GetExtension throws on a malformed name, extension stays Nothing and falls through
    ' to Case Else.
    Try
      extension = Path.GetExtension(filename)
    Catch
      ' ignore
    End Try

    ' Upper-casing lets ".ppf" match ".PPF".
    Select Case extension?.ToUpperInvariant()
      Case Is = ".ADF", ".ARD", ".LDF"
        Return New AmesReader
      Case Is = ".ERD"
        Return New ERDReader
      Case Is = ".ELV"
        Return New DipstickReader
      Case Is = ".PPF"
        Return New PPFReader
      Case Is = ".PRO"
        Return New TexasReader
      Case Is = ".RSP"
        Return New RSPReader
      Case Else
        Return Nothing
    End Select
  End Function
End Class
