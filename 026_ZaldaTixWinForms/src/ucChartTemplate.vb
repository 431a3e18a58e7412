Option Explicit On
Option Strict On
Option Infer On

Imports LORDATIX.UI.Win.Utils
Imports C1.Win.C1Chart
Imports System.Globalization
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common

Namespace ZaldaTix.WinForms
''' <summary>
''' UserControl containing the ChartEx object designed as a Chart Template.
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class ucChartTemplate
    ''' <summary>
    ''' Flag that indicates whether template properties changed.
    ''' </summary>
    ''' <remarks></remarks>
    Private _isTemplateChanged As Boolean

    ''' <summary>
    ''' Flag that indicates whether control events should be handled.
    ''' </summary>
    ''' <remarks></remarks>
    Private _enableEvents As Boolean

    ''' <summary>
    ''' The LORDATIX.UI.Win.ChartTemplate object to handle.
    ''' </summary>
    ''' <remarks></remarks>
    Private _template As ChartTemplate

#Region "  Events  "
    ''' <summary>
    ''' Occurs when a template property changed.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Event Changed()
#End Region

#Region "  Public methods  "
    ''' <summary>
    ''' Loads a LORDATIX.UI.Win.ChartTemplate object into the control.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadTemplate(ByVal chartTemplate As ChartTemplate)

        'Add items to ddLinePattern
        ddLinePattern.AddItem("Solid", 0)
        ' The item values are cast straight to LinePatternEnum when the pattern changes, so each
        ' value must equal the enum's integer value for that name.
        ddLinePattern.AddItem("Dash", 1)
        ddLinePattern.AddItem("Dot", 2)

        ' This runs before events are enabled, so the background handler does not fire and the
        ' template is not flagged.
        ddBackgroundColor.Color = chartTemplate.BackgroundColor

        'Draw chart
        chartTemplate.DrawChart(Me.chartTemplate)

        'Add items to image list box
        lboxStyles.BeginUpdate()
        For i As Integer = 1 To chartTemplate.LineStyles.Count
            ' Each entry's value is its 1-based position. The handlers index SeriesList by
            ' lboxStyles.SelectedIndex, so list entries must match the chart series one to one and
            ' in the same order.
            Me.lboxStyles.Items.Add(Me.lboxStyles.Items.Count + 1)
        Next
        lboxStyles.EndUpdate()

        'Display data
        _template = chartTemplate

        'In case styles are defined in the template, only the 1st is displayed
        Me.lboxStyles.SelectedIndex = 0
        ' _enableEvents is still False here, so setting the selection and the style fields does
        ' not run the change handlers; enabling events earlier would mark an unedited template as
        ' changed.
        Me.ddLineColor.EditValue = _template.LineStyles.Item(0).Color
        ' Item(0) requires the template to hold at least one line style.
        Me.ddLinePattern.SetCurrentItem(CInt(_template.LineStyles.Item(0).Pattern))

        Me.udLineThickness.Value = _template.LineStyles.Item(0).Thickness

        ' Allow events computation
        Me._enableEvents = True

        ' Initialize labels
        Me.lblBackgroundColor.Text = My.Resources.Strings.BackgroundColor
        Me.lblLineColor.Text = My.Resources.Strings.LineColor
        Me.lblLinePattern.Text = My.Resources.Strings.LinePattern
        Me.lblLineThickness.Text = My.Resources.Strings.LineThickness
        Me.btnAxisFont.Text = My.Resources.Strings.AxisFont

        ' Add missing accessible names
        Me.ddBackgroundColor.AccessibilityObject.Name = Me.lblBackgroundColor.Text
        ' Accessible names are copied from the label text, so this must run after the labels are
        ' set.
        Me.ddLineColor.AccessibilityObject.Name = Me.lblLineColor.Text
        Me.ddLinePattern.AccessibilityObject.Name = Me.lblLinePattern.Text
        Me.udLineThickness.AccessibilityObject.Name = Me.lblLineThickness.Text
        Me.lboxStyles.AccessibleName = "LineStyles"
    End Sub

    ''' <summary>
    ''' Saves the current template data into the LORDATIX.UI.Win.ChartTemplate object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveTemplate()

        ' Do nothing if no template change
        If Not _isTemplateChanged Then
            ' Without an edit the template object is left exactly as loaded.
            Exit Sub
        End If

        ' Save background color
        _template.BackgroundColor = Me.ddBackgroundColor.Color

        ' Save axis font
        _template.AxisFont = Me.chartTemplate.ChartArea.AxisX.Font

        ' Save line styles hold in chart data series
        _template.LineStyles.Clear()
        ' Line styles are rebuilt from the chart series after clearing, so series order becomes
        ' line style order and no old entries are kept twice.
        For Each lineStyle As ChartDataSeries In Me.chartTemplate.ChartGroups.Group0.ChartData.SeriesList
            _template.AddLineStyle(lineStyle.LineStyle.Color, lineStyle.LineStyle.Pattern, lineStyle.LineStyle.Thickness)
        Next lineStyle

        ' Reinitialize current chart template if modified
        If ZaldaTix.Common.Application.Options.CurrentChartTemplate.Key = _template.Key Then
            ' This flags the shared options only when the edited template is the one currently in
            ' use.
            ZaldaTix.Common.Application.Options.MarkCurrentChartTemplateChanged()
        End If
    End Sub
#End Region

#Region "  Control Event Handlers  "
    ''' <summary>
    ''' Calls standard .NET font dialog box.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnAxisFont_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAxisFont.Click

        'Trace
        AddTrace("ucChartTemplate", "btnAxisFont")
        ' Initialize font dialog box
        Me.dlgAxisFont.Font = Me.chartTemplate.ChartArea.AxisX.Font

        ' Show dialog box and handle click on OK button
        If Me.dlgAxisFont.ShowDialog = DialogResult.OK Then

            ' Update axis font
            Me.chartTemplate.ChartArea.AxisX.Font = Me.dlgAxisFont.Font
            ' Only the X axis font is read back in SaveTemplate, so both axes must always be given
            ' the same font.
            Me.chartTemplate.ChartArea.AxisY.Font = Me.dlgAxisFont.Font

            ' Update template status
            Me._isTemplateChanged = True
            ' Nothing is flagged or raised when the dialog is cancelled.
            RaiseEvent Changed()
        End If
    End Sub

    ''' <summary>
    ''' Handles change of background color.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ddBackgroundColor_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddBackgroundColor.EditValueChanged

        ' Do nothing if events already in progress
        If Not Me._enableEvents Then
            ' Edits are also ignored until LoadTemplate has finished filling the fields.
            Exit Sub
        End If

        ' Trace
        AddTrace("ucChartTemplate", "ddBackgroundColor", Me.ddBackgroundColor.Color.ToString())

        ' Update chart background
        Me.chartTemplate.ChartArea.PlotArea.BackColor = Me.ddBackgroundColor.Color

        ' Update template status
        Me._isTemplateChanged = True
        RaiseEvent Changed()
    End Sub

    ''' <summary>
    ''' Handles change of line style selection.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub lboxStyles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lboxStyles.SelectedIndexChanged

        ' Do nothing if events already in progress
        If Not Me._enableEvents Then
            ' This also stops reentry when the selection changes while fields are being loaded.
            Exit Sub
        End If

        ' Trace
        AddTrace("ucChartTemplate", "lboxStyles", Me.lboxStyles.SelectedIndex.ToString(CultureInfo.InvariantCulture))

        ' Disable change event just before modifying data (events disabled)
        Me._enableEvents = False

        ' Initialize style fields
        Me.ddLineColor.Color = Me.chartTemplate.ChartGroups.Group0.ChartData.SeriesList(Me.lboxStyles.SelectedIndex).LineStyle.Color
        ' These assignments fire the field handlers, which exit because _enableEvents was cleared
        ' above; otherwise just switching the selected style would write the same values back and
        ' mark the template changed.
        Me.ddLinePattern.SetCurrentItem(CInt(Me.chartTemplate.ChartGroups.Group0.ChartData.SeriesList(Me.lboxStyles.SelectedIndex).LineStyle.Pattern))
        ' The designer limits the spin editor to whole numbers from 1 to 5.
        Me.udLineThickness.Value = Me.chartTemplate.ChartGroups.Group0.ChartData.SeriesList(Me.lboxStyles.SelectedIndex).LineStyle.Thickness

        ' Reenable change event (events enabled)
        Me._enableEvents = True
    End Sub

    ''' <summary>
    ''' Handles change of line color.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ddLineColor_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddLineColor.EditValueChanged

        ' Do nothing if events already in progress
        If Not Me._enableEvents Then
            Exit Sub
        End If

        ' Trace
        AddTrace("ucChartTemplate", "ddLineColor", Me.ddLineColor.Color.ToString())

        ' Update chart line color
        Me.chartTemplate.ChartGroups.Group0.ChartData.SeriesList(Me.lboxStyles.SelectedIndex).LineStyle.Color = Me.ddLineColor.Color

        ' Update template status
        Me._isTemplateChanged = True
        RaiseEvent Changed()
    End Sub

    ''' <summary>
    ''' Handles change of line pattern.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ddLinePattern_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddLinePattern.SelectedIndexChanged

        ' Do nothing if events already in progress
        If Not Me._enableEvents Then
            Exit Sub
        End If

        ' Trace
        AddTrace("ucChartTemplate", "ddLinePattern", Me.ddLinePattern.SelectedInt32Item.Text)

        ' Update chart line pattern
        Me.chartTemplate.ChartGroups.Group0.ChartData.SeriesList(Me.lboxStyles.SelectedIndex).LineStyle.Pattern = CType(Me.ddLinePattern.SelectedInt32Item.Value, LinePatternEnum)

        ' Update template status
        Me._isTemplateChanged = True
        RaiseEvent Changed()
    End Sub

    ''' <summary>
    ''' Handles change of line thickness.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub udLineThickness_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles udLineThickness.ValueChanged

        ' Do nothing if events already in progress
        If Not Me._enableEvents Then
            Exit Sub
        End If

        ' Trace
        AddTrace("ucChartTemplate", "udLineThickness", Me.udLineThickness.Value.ToString(CultureInfo.InvariantCulture))

        ' Update chart line thickness
        Me.chartTemplate.ChartGroups.Group0.ChartData.SeriesList(Me.lboxStyles.SelectedIndex).LineStyle.Thickness = Convert.ToInt32(Me.udLineThickness.Value)

        ' Update template status
        Me._isTemplateChanged = True
        RaiseEvent Changed()
    End Sub
#End Region

End Class
End Namespace
