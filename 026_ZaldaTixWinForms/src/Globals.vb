' Shared helpers for the forms. CreateTileKey joins two integers into a "left; center" string key.
' BitmapToImageSource turns a GDI+ image into a WPF ImageSource by writing it as PNG to memory and
' decoding it back. Link_RequestNavigate opens a hyperlink's target.
Imports System.Globalization
Imports ZaldaTix.Common

Namespace ZaldaTix.WinForms
Public NotInheritable Class Globals
    Private Sub New()
    End Sub

    Public Shared Function CreateTileKey(ByVal left As Integer,
                                         ByVal center As Integer) As String
        ' Invariant culture keeps the key the same under any locale, e.g. left 3 and center 7 give
        ' "3; 7".
        Return (left.ToString(CultureInfo.InvariantCulture) & "; " & center.ToString(CultureInfo.InvariantCulture))
    End Function

    Public Shared Function BitmapToImageSource(ByVal bitmapImg As System.Drawing.Image) As System.Windows.Media.ImageSource
        Dim stream As New System.IO.MemoryStream()
        bitmapImg.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
        ' Rewinds after Save so the decoder reads the PNG from its first byte.
        stream.Seek(0, System.IO.SeekOrigin.Begin)
        Dim img As New System.Windows.Media.Imaging.BitmapImage()
        img.BeginInit()
        ' OnLoad makes EndInit read the whole stream, so the returned image holds its pixels after
        ' creation.
        img.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
        img.StreamSource = stream
        img.EndInit()
        Return img
    End Function

    Friend Shared Sub Link_RequestNavigate(sender As Object, e As System.Windows.Navigation.RequestNavigateEventArgs)
        System.Diagnostics.Process.Start(CType(e.[Source], System.Windows.Documents.Hyperlink).NavigateUri.ToString())
    End Sub
End Class
End Namespace
