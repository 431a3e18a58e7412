Imports System.Globalization
Friend NotInheritable Class ucNewsItem
    Public Sub New(ByVal aoNode As Xml.XmlNode, ByVal asCampaign As String)
        InitializeComponent()
        ' Missing nodes or bad dates are swallowed; labels set before the failure stay.
        Try
            lnkTitle.Text = aoNode.SelectSingleNode("title").InnerText
            lnkTitle.LinkArea = New LinkArea(0, lnkTitle.Text.Length)
            lnkTitle.Links(0).LinkData = aoNode.SelectSingleNode("link").InnerText & asCampaign
            ' Keeps the 16-character day-name and date prefix, dropping time and zone; a one- or
            ' two-digit day is read, the space after a one-digit day's year left over.
            Dim ldDate As Date = Date.ParseExact(aoNode.SelectSingleNode("pubDate").InnerText.Substring(0, 16), "ddd, d MMM yyyy", CultureInfo.InvariantCulture, DateTimeStyles.AllowTrailingWhite)
            lblDate.Text = ldDate.ToLongDateString
        Catch
        End Try
    End Sub
    Private Sub lnkTitle_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkTitle.LinkClicked
        Try
            Dim loUri As Uri = Nothing
            ' Only absolute http or https links are opened.
            If Uri.TryCreate(CStr(e.Link.LinkData), UriKind.Absolute, loUri) AndAlso (loUri.Scheme = Uri.UriSchemeHttp OrElse loUri.Scheme = Uri.UriSchemeHttps) Then
                System.Diagnostics.Process.Start(loUri.AbsoluteUri)
            End If
        Catch
        End Try
    End Sub
End Class
