' Shows one XML news item: the title becomes a link carrying the item's link plus the extra text,
' and the publication date is shown in long form; clicking opens that address only if it is an
' absolute http or https URI.
Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucNewsItem
    Sub New(ByVal frstNode As Xml.XmlNode, ByVal strDescExtra As String)
        InitializeComponent()
        Try
            'Row0: title
            Me.lnkTitle.Text = frstNode.SelectSingleNode("title").InnerText
            ' The link area spans the whole title, so any part of it is clickable.
            Me.lnkTitle.LinkArea = New LinkArea(0, Me.lnkTitle.Text.Length)
            Me.lnkTitle.Links(0).LinkData = frstNode.SelectSingleNode("link").InnerText & strDescExtra

            ' Keeps the first 16 characters, the weekday, day (one or two digits), month and year
            ' of an RFC 822 date; shorter or differently formatted text throws.
            Dim pDate As Date = Date.ParseExact(frstNode.SelectSingleNode("pubDate").InnerText.Substring(0, 16), "ddd, d MMM yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AllowTrailingWhite)
            Me.lblDate.Text = pDate.ToLongDateString
        Catch ex As Exception
            ' A missing node or unparsable date ends filling early; labels already set keep their
            ' text.
            Application.DoEvents()
        End Try
    End Sub

    Private Sub lnkTitle_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkTitle.LinkClicked
        Utils.AddTrace("ucNewsItem", "Open site")
        Dim strUrl As String = CStr(e.Link.LinkData)
        Dim linkUri As Uri = Nothing
        If Uri.TryCreate(strUrl, UriKind.Absolute, linkUri) AndAlso (linkUri.Scheme = Uri.UriSchemeHttp OrElse linkUri.Scheme = Uri.UriSchemeHttps) Then
            System.Diagnostics.Process.Start(strUrl)
        End If
    End Sub
End Class
End Namespace
