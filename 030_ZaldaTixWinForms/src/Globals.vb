' Shared helpers for the UI: building string keys from tile coordinates, turning a GDI+ image into
' a WPF ImageSource through an in-memory PNG, and opening hyperlink targets. The class holds no
' state and cannot be instantiated.
Imports System.IO
Imports System.Windows.Documents
Imports System.Windows.Navigation

Public NotInheritable Class Globals

    Private Sub New()
    End Sub

#Region " Core Methods "

    Public Shared Function CreateTileKey( _
     ByVal aiX As Int32, _
     ByVal aiY As Int32) As String
        ' Invariant culture keeps keys the same in every locale, e.g. (3, -7) gives "3|-7".
        Return aiX.ToString(Globalization.CultureInfo.InvariantCulture) & _
         "|" & aiY.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Shared Function BitmapToImageSource( _
     ByVal aoBitmap As System.Drawing.Image) As System.Windows.Media.ImageSource

        Dim loMemoryStream As New MemoryStream

        aoBitmap.Save(loMemoryStream, System.Drawing.Imaging.ImageFormat.Png)
        ' Rewind after saving so the decoder reads the PNG from its first byte.
        loMemoryStream.Seek(0, SeekOrigin.Begin)

        Dim loBitmapImage As New System.Windows.Media.Imaging.BitmapImage

        loBitmapImage.BeginInit()
        ' OnLoad decodes the whole image during EndInit, so nothing reads the stream later.
        loBitmapImage.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
        loBitmapImage.StreamSource = loMemoryStream
        loBitmapImage.EndInit()

        Return loBitmapImage

    End Function

#End Region

#Region " Event Handler Methods "

    Friend Shared Sub Link_RequestNavigate( _
     ByVal sender As Object, _
     ByVal e As RequestNavigateEventArgs)

        ' The event source is cast to Hyperlink, and its URI is passed to the shell to open.
        Process.Start(CType(e.Source, Hyperlink).NavigateUri.ToString)

    End Sub

#End Region

End Class
