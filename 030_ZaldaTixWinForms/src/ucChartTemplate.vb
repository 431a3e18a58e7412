' Edits a chart template through a preview chart control. LoadTemplate hands the chart to the
' template's DrawChart, fills the editors from the template's first line style and then lets the
' value handlers act. Each handler writes its editor's value straight onto the preview chart's
' axes, legend, plot area or selected series, sets the dirty flag and raises Changed. The chart
' therefore holds the pending edits until SaveTemplate copies them back into the template.
' LoadTemplate must run before SaveTemplate, because it supplies the template object that
' SaveTemplate writes into.
Imports C1.Win.C1Chart
Imports DevExpress.XtraEditors
Imports ZaldaTix.Common
Imports LORDATIX.Profiles
Imports LORDATIX.UI

Friend NotInheritable Class ucChartTemplate

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Font = SystemFonts.MessageBoxFont

        chartTemplate.Font = SystemFonts.MessageBoxFont
        ' With no Right anchor, the chart keeps its width and only stretches vertically when the
        ' control is resized.
        chartTemplate.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left

    End Sub

    ''' <summary>
    ''' Stays False until LoadTemplate finishes, so editor values set during loading are not written
    ''' to the chart. It is also cleared briefly while the editors are synced to a newly selected
    ''' series.
    ''' </summary>
    Private mbReady As Boolean
    ''' <summary>
    ''' Set by every edit; SaveTemplate copies nothing back unless it is True.
    ''' </summary>
    Private mbChanged As Boolean

    ''' <summary>
    ''' Holds the template given to LoadTemplate; SaveTemplate writes the edits into this same
    ''' object.
    ''' </summary>
    Private moTemplate As LORDATIX.UI.Win.ChartTemplate

    Friend Event Changed()

#Region "Chart template"

    Private Sub btnAxisFont_Click(sender As Object, e As EventArgs) Handles btnAxisFont.Click

        ' Both axes get one shared font, so the X axis font seeds the dialog and is the one
        ' SaveTemplate stores.
        dlgFont.Font = chartTemplate.ChartArea.AxisX.Font
        If dlgFont.ShowDialog = DialogResult.OK Then
            chartTemplate.ChartArea.AxisX.Font = dlgFont.Font
            chartTemplate.ChartArea.AxisY.Font = dlgFont.Font
            mbChanged = True
            RaiseEvent Changed()
        End If
    End Sub

    Private Sub btnLegendFont_Click(sender As Object, e As EventArgs) Handles btnLegendFont.Click

        dlgFont.Font = chartTemplate.Legend.Style.Font
        If dlgFont.ShowDialog = DialogResult.OK Then
            chartTemplate.Legend.Style.Font = dlgFont.Font
            mbChanged = True
            RaiseEvent Changed()
        End If
    End Sub

    Private Sub ddBackgroundColor_EditValueChanged(sender As Object, e As EventArgs) Handles ddBackgroundColor.EditValueChanged
        If mbReady = True Then
            chartTemplate.ChartArea.PlotArea.BackColor = ddBackgroundColor.Color
            mbChanged = True
            RaiseEvent Changed()
        End If
    End Sub

    Private Sub lboxStyles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lboxStyles.SelectedIndexChanged
        If mbReady = True Then
            ' Cleared so that loading the selected series into the editors below does not trigger
            ' the edit handlers and write the same values back.
            mbReady = False
            ddLineColor.Color = chartTemplate.ChartGroups.Group0.ChartData.SeriesList(lboxStyles.SelectedIndex).LineStyle.Color
            ddLinePattern.SetCurrentItem(chartTemplate.ChartGroups.Group0.ChartData.SeriesList(
                lboxStyles.SelectedIndex).LineStyle.Pattern)
            udLineThickness.Value = chartTemplate.ChartGroups.Group0.ChartData.SeriesList(
                lboxStyles.SelectedIndex).LineStyle.Thickness
            mbReady = True
        End If
    End Sub

    Private Sub ddLineColor_EditValueChanged(sender As Object, e As EventArgs) Handles ddLineColor.EditValueChanged
        If mbReady = True Then
            chartTemplate.ChartGroups.Group0.ChartData.SeriesList(
                lboxStyles.SelectedIndex).LineStyle.Color = ddLineColor.Color
            mbChanged = True
            RaiseEvent Changed()
        End If
    End Sub

    Private Sub ddLinePattern_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddLinePattern.SelectedIndexChanged
        If mbReady = True Then
            chartTemplate.ChartGroups.Group0.ChartData.SeriesList(lboxStyles.SelectedIndex).LineStyle.Pattern =
                CType(ddLinePattern.SelectedInt32Item.Value, LinePatternEnum)
            mbChanged = True
            RaiseEvent Changed()
        End If
    End Sub

    Private Sub udLineThickness_ValueChanged(sender As Object, e As EventArgs) Handles udLineThickness.ValueChanged
        If mbReady = True Then
            chartTemplate.ChartGroups.Group0.ChartData.SeriesList(
                lboxStyles.SelectedIndex).LineStyle.Thickness = Convert.ToInt32(udLineThickness.Value)
            mbChanged = True
            RaiseEvent Changed()
        End If
    End Sub

#End Region

#Region "Load / save template"

    Public Sub LoadTemplate(aoTemplate As LORDATIX.UI.Win.ChartTemplate)

        ' These item values are what the pattern handler reads back through SelectedInt32Item.
        ddLinePattern.AddItem("Solid", 0)
        ddLinePattern.AddItem("Dash", 1)
        ddLinePattern.AddItem("Dot", 2)

        ddBackgroundColor.Color = aoTemplate.BackgroundColor
        aoTemplate.DrawChart(chartTemplate)
        chartTemplate.ArrangeElements()

        lboxStyles.BeginUpdate()
        ' Entries are numbered from 1, so list index i shows the number i + 1 and is used as
        ' SeriesList(i). For example, three styles give the items 1, 2 and 3.
        For i As Integer = 1 To aoTemplate.LineStyles.Count
            lboxStyles.Items.Add(lboxStyles.Items.Count + 1)
        Next
        lboxStyles.EndUpdate()

        moTemplate = aoTemplate
        ' mbReady is still False here, so the selection handler does nothing and the editors are
        ' filled from the template's first style just below.
        lboxStyles.SelectedIndex = 0
        ddLineColor.EditValue = moTemplate.LineStyles(0).Color
        ddLinePattern.SetCurrentItem(moTemplate.LineStyles(0).Pattern)
        udLineThickness.Value = moTemplate.LineStyles(0).Thickness

        ' From here on, editor changes are applied to the chart and mark the template as changed.
        mbReady = True


        lblBackgroundColor.Text = ZaldaTix.Languages.Strings.BackgroundColor
        lblLineColor.Text = ZaldaTix.Languages.Strings.LineColor
        lblLinePattern.Text = ZaldaTix.Languages.Strings.LinePattern
        lblLineThickness.Text = ZaldaTix.Languages.Strings.LineThickness
        btnAxisFont.Text = ZaldaTix.Languages.Strings.AxisFont
        btnLegendFont.Text = ZaldaTix.Languages.Strings.LegendFont

        ' Accessible names follow the localized label texts set just above.
        ddBackgroundColor.AccessibilityObject.Name = lblBackgroundColor.Text
        ddLineColor.AccessibilityObject.Name = lblLineColor.Text
        ddLinePattern.AccessibilityObject.Name = lblLinePattern.Text
        udLineThickness.AccessibilityObject.Name = lblLineThickness.Text
        lboxStyles.AccessibleName = "Line styles"

    End Sub

    Public Sub SaveTemplate()
        If mbChanged = True Then
            moTemplate.BackgroundColor = ddBackgroundColor.Color
            moTemplate.AxisFont = chartTemplate.ChartArea.AxisX.Font
            moTemplate.LegendFont = chartTemplate.Legend.Style.Font

            ' The template's line styles are rebuilt from the chart's series in series order,
            ' replacing the whole list instead of patching single entries.
            moTemplate.LineStyles.Clear()
            For Each loSeries As ChartDataSeries In chartTemplate.ChartGroups.Group0.ChartData.SeriesList
                moTemplate.AddLineStyle(loSeries.LineStyle.Color, loSeries.LineStyle.Pattern,
                                        loSeries.LineStyle.Thickness)
            Next
            ' The options are flagged only when the edited template is the current chart template.
            If Workspace.Options.CurrentChartTemplate.Key = moTemplate.Key Then
                Workspace.Options.MarkCurrentChartTemplateChanged()
            End If
        End If
    End Sub

#End Region

End Class
