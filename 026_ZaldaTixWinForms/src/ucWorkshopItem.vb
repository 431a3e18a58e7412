' Shows one workshop from an XML node. The start and stop dates appear as long dates, and the
' label is a link that opens a page selected by the node's anchor. The stop date is hidden when it
' reads the same as the start date.
Imports DevExpress.XtraEditors
Imports System.Globalization

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucWorkshopItem
    Inherits XtraUserControl

    Public Sub New(e As Xml.XmlNode)
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Only the first 10 characters are parsed as yyyy-MM-dd, so any time part is ignored.
        ' Shorter text makes Substring throw.
        Dim d As Date = Date.ParseExact(e.SelectSingleNode("startdate").InnerText.Substring(0, 10), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        lblStartDate.Text = d.ToLongDateString
        d = Date.ParseExact(e.SelectSingleNode("stopdate").InnerText.Substring(0, 10), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        lblStopDate.Text = d.ToLongDateString
        lblStopDate.Visible = lblStopDate.Text <> lblStartDate.Text
        lnkTitle.Text = e.SelectSingleNode("label").InnerText
        ' The link area covers the whole title, so the full text is clickable.
        lnkTitle.LinkArea = New LinkArea(0, lnkTitle.Text.Length)
        lnkTitle.Links(0).LinkData = "https://workshops.example/docs/workshops.html#" & e.SelectSingleNode("anchor").InnerText
        ' Ajoutez une logique d'initialisation quelconque après l'appel InitializeComponent().
    End Sub

    Private Sub lnkTitle_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkTitle.LinkClicked
        Utils.AddTrace(NameOf(ucWorkshopItem), NameOf(lnkTitle_LinkClicked), CStr(e.Link.LinkData))
        Process.Start(CStr(e.Link.LinkData))
    End Sub
End Class
End Namespace
