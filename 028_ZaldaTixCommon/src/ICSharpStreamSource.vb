Imports System.IO
Imports ICSharpCode.SharpZipLib

''' <summary>
''' IStaticDataSource implemented for SharpZipLib (ICSharpCode.SharpZipLib.dll)
''' To allow an in-memory stream to be added to the Zip package.
''' </summary>
Friend NotInheritable Class ICSharpStreamSource

  Implements Zip.IStaticDataSource
  Implements IDisposable

  'save an in memory version of the xml file, which will then be zipped
  Private ReadOnly moStream As MemoryStream

  ''' <summary>
  ''' Every call returns the same stream object, rewound, so it must hold all data before the zip
  ''' reads it.
  ''' </summary>
  Public Function GetSource() As Stream Implements Zip.IStaticDataSource.GetSource

    ' Rewind before handing over, because writing leaves the position at the end and the zip
    ' library would otherwise read no bytes.
    moStream.Position = 0

    Return moStream

  End Function

  Public Sub New()

    'Initialize a memory stream, the stream will be closed automatically
    moStream = New MemoryStream()

  End Sub

#Region " IDisposable Support "
  ' IDisposable
  Private disposedValue As Boolean  ' To detect redundant calls

  ' IDisposable
  Private Sub Dispose(ByVal disposing As Boolean)
    ' Calls after the first do nothing.
    If Not Me.disposedValue Then
      If disposing Then
        moStream?.Dispose()
      End If
    End If
    Me.disposedValue = True
  End Sub

  Public Sub Dispose() Implements System.IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
