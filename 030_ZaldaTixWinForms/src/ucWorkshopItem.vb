' Fills a workshop entry from an XML node: long-form start and end dates, and a title link to an
' event page built from the node's id attribute.
Imports System.Globalization
Friend NotInheritable Class ucWorkshopItem
    Public Sub New(ByVal aoNode As Xml.XmlNode)
        InitializeComponent()
        ' Only the first ten characters, the yyyy-MM-dd part, are parsed, so any time portion is
        ' ignored.
        Dim ldDate As Date = Date.ParseExact(aoNode.SelectSingleNode("start_date").InnerText.Substring(0, 10), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        lblStartDate.Text = ldDate.ToLongDateString
        ldDate = Date.ParseExact(aoNode.SelectSingleNode("end_date").InnerText.Substring(0, 10), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        lblStopDate.Text = ldDate.ToLongDateString
        ' A one-day workshop shows only its start date.
        lblStopDate.Visible = lblStopDate.Text <> lblStartDate.Text
        lnkTitle.Text = aoNode.SelectSingleNode("title").InnerText
        lnkTitle.LinkArea = New LinkArea(0, lnkTitle.Text.Length)
        lnkTitle.Links(0).LinkData = "https://www.eventbrite.com/event/" & aoNode.SelectSingleNode("@id").InnerText
    End Sub
    Private Sub lnkTitle_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkTitle.LinkClicked
        System.Diagnostics.Process.Start(CStr(e.Link.LinkData))
    End Sub
End Class
