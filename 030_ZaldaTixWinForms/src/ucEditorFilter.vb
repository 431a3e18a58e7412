Imports ZaldaTix.Common
Imports ZaldaTix.Common.eWavelengthFilterType
Imports ZaldaTix.Languages
Imports ZaldaTix.Reports
Imports ZaldaTix.Wpf.TelemetryUtils
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win

''' <summary>
''' This control can be used to filter the current data file.
''' It contains a ucFilter control that shows the filter options to the user.
''' It also contains a chart control that will show the filtered data.
''' It will have 2 buttons to apply filter to current file or to create a new file with the filtered data.
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class ucEditorFilter


#Region "Properties"
    Private WithEvents moEditor As Editor
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New()
        ' This call is required by the windows form designer.
        InitializeComponent()

        ' Set the available filters to display to the user
        Dim availableFilters() As eWavelengthFilterType = _
            {
            eWavelengthFilterType.Butterworth4Bandpass, _
            eWavelengthFilterType.Butterworth3Lowpass, _
            eWavelengthFilterType.Butterworth3Highpass, _
            eWavelengthFilterType.None, _
            eWavelengthFilterType.MovingAverageBandpass, _
            eWavelengthFilterType.MovingAverageHighpass, _
            eWavelengthFilterType.MovingAverageLowpass}
        ucFilter.AvailableFilters = availableFilters

    End Sub

    Public Overrides Sub Hide()
        MyBase.Visible = False
    End Sub

    Public Overrides Sub Show(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        'this page has filter stuff on the ribbon
        aoRibbon.Pages(0).Groups("editor").Visible = False
        MyBase.Visible = True
    End Sub
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Gets the selected File in Workspace.Project.Files using the moEditor FileKey
    ''' </summary>
    ''' <value></value>
    ''' <returns>returns the selected datafile, or nothing</returns>
    ''' <remarks></remarks>
    Private ReadOnly Property SelectedFile() As DataFile
        Get
            ' An empty FileKey means no file is selected, and the property then returns Nothing.
            If moEditor.FileKey.Length > 0 Then
                Return Workspace.Project.Files(moEditor.FileKey.GetValue())
            End If

            Return Nothing
        End Get
    End Property

    Private Sub moEditor_FilteredStatusChanged() Handles moEditor.FilteredStatusChanged
        UpdateChart()
        btnFilter.Enabled = True
        btnSave.Enabled = False
        ' Save is hidden, not only disabled, when no filter type is chosen.
        If (moEditor.FilterInputs.FilterType.GetValue = eWavelengthFilterType.None) Then
            btnSave.Visible = False
        Else
            btnSave.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Runs the filter and update the chart to show the filtered profiles
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        Dim isFiltered As Boolean, resultMessage As String
        Using Wpf.TelemetryUtils.Instrumentation.StartActivity($"{NameOf(ucEditorFilter)}.{NameOf(btnFilter_Click)}")
            resultMessage = ValidateSelectionsFilters()

            If resultMessage.Length = 0 Then

                isFiltered = moEditor.RunFilter(Workspace.Project.Files(moEditor.FileKey.GetValue()))

            End If
        End Using


        ' Results are handled after the Using block, so the activity ends before any modal message
        ' box opens.
        If resultMessage.Length = 0 Then
            If isFiltered Then
                ' Filter stays disabled after a successful run until FilteredStatusChanged enables
                ' it again.
                btnFilter.Enabled = False
                ' With no filter type selected there is nothing to save, so Save stays disabled.
                btnSave.Enabled = Not (moEditor.FilterInputs.FilterType.GetValue = eWavelengthFilterType.None)
            Else
                btnSave.Enabled = False
                WindowsUtils.ShowMessageBox(ParentForm, Strings.FilterError, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            WindowsUtils.ShowMessageBox(ParentForm, resultMessage, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        UpdateChart()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim oFromFile As DataFile = SelectedFile()

        Dim newFile As DataFile = moEditor.SaveFilteredProfiles(oFromFile)

        'If anything is changed (new file in project) mark it as an unsaved change
        If newFile IsNot Nothing Then
            ' A source named "Run 1" becomes "Run 1 - " followed by the filter's short name.
            newFile.Name = AppendFilterName(oFromFile.Name)
            'Add the file to the project. This will marke the project as changed.
            Workspace.Project.AddFile(newFile)
            btnSave.Enabled = False
        Else
            ' Nothing from SaveFilteredProfiles adds no file and leaves Save enabled so the user
            ' can retry.
            btnSave.Enabled = True
        End If
    End Sub

#Region "Reporting"
    Private Sub chartProfiles_DrawChartForPrinting(ByVal aoChart As ChartEx) Handles chartProfiles.DrawChartForPrinting
        ' Printing draws the same filter chart, with True passed in place of the False used on
        ' screen.
        EditorCharts.DrawFilterChart(moEditor, aoChart, True)
    End Sub

#End Region

#End Region

#Region "Private methods"

    Private Function AppendFilterName(ByVal aText As String) As String
        Return String.Format("{0} - {1}", aText, moEditor.FilterInputs.FilterType.ToShortString())
    End Function
    ''' <summary>
    ''' Updates the editor filter chart.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateChart()
        EditorCharts.DrawFilterChart(moEditor, chartProfiles.Chart, False)
        ' Axis ranges are reset after every redraw, so the new profiles fit the view.
        chartProfiles.UpdateDefaultAxisRanges(True)
    End Sub
#End Region

    Public Overrides Sub ClearData()
        ' Setting the WithEvents field to Nothing also detaches FilteredStatusChanged from the old
        ' editor.
        moEditor = Nothing
        chartProfiles.Clear()
    End Sub

    Public Overrides Sub UpdateData()
        ' Assigning the WithEvents field hooks FilteredStatusChanged on the project's current
        ' editor.
        moEditor = Workspace.Project.Editor

        'let the filter know what filter input values to use
        ucFilter.FilterInputs = moEditor.FilterInputs

        ' Filter is enabled only when the filter type's numeric value is nonzero.
        btnFilter.Enabled = (CInt(moEditor.FilterInputs.FilterType.GetValue) <> 0)

        'update editor chart if visible
        Me.UpdateChart()
    End Sub

    Public Overrides Sub UpdateLanguage()
        'Set Strings
        btnFilter.Text = Strings.Filter
        btnSave.Text = "Create file"
        btnSave.ToolTip = "Create a new file using the filtered profiles."
        ucFilter.UpdateLanguage()
        chartProfiles.UpdateStrings()
    End Sub

#Region "Validation"

    ''' <summary>
    ''' Validates the current filter parameters, depending on the Sample Interval value
    ''' </summary>
    ''' <returns>The string that tells what is wrong in the filter parameters</returns>
    ''' <remarks></remarks>
    Private Function ValidateSelectionsFilters() As String
        ' An empty string means the selections are valid, and callers test only its length.
        Dim validate As String = ""
        'Filter Wavelength validation
        Dim unit As LORDATIX.Units.eUnit
        ' The cutoff and interval are read in one unit so the comparison and the message agree: um
        ' for metric projects and mil otherwise.
        If Workspace.Project.UsingMetric.GetValue() Then
            unit = LORDATIX.Units.eUnit.Micron
        Else
            unit = LORDATIX.Units.eUnit.Mils
        End If
        ' Assumes a file is selected, because SelectedFile returns Nothing when FileKey is empty.
        Dim space As Single = SelectedFile.SampleInterval.GetValue(unit)
        Select Case moEditor.FilterInputs.FilterType.GetValue
            Case eWavelengthFilterType.Butterworth4Bandpass
                ' Band-pass and low-pass short cutoffs must be at least 2.316466 times the sample
                ' interval. For example, a 250 um interval needs a cutoff of at least 579.12 um,
                ' and the message shows "579.12" in the same unit.
                If moEditor.FilterInputs.BPShortCutoff.GetValue(unit) < 2.316466 * space Then
                    validate = String.Format(Globalization.CultureInfo.CurrentCulture, Strings.ValidationLowpassFilter, ((2.316466 * space).ToString("#0.00", Globalization.CultureInfo.CurrentCulture)), LORDATIX.Units.UnitConversion.Units(unit).ToString(LORDATIX.Units.UnitFormat.ShortNameNone))
                End If
            Case eWavelengthFilterType.Butterworth3Lowpass
                If moEditor.FilterInputs.LPShortCutoff.GetValue(unit) < 2.316466 * space Then
                    validate = String.Format(Globalization.CultureInfo.CurrentCulture, Strings.ValidationLowpassFilter, ((2.316466 * space).ToString("#0.00", Globalization.CultureInfo.CurrentCulture)), LORDATIX.Units.UnitConversion.Units(unit).ToString(LORDATIX.Units.UnitFormat.ShortNameNone))
                End If
            Case eWavelengthFilterType.MovingAverageBandpass
                ' Moving-average cutoffs need only twice the sample interval, so a 250 um interval
                ' allows 500 um.
                If moEditor.FilterInputs.MABPShortCutoff.GetValue(unit) < 2 * space Then
                    validate = String.Format(Globalization.CultureInfo.CurrentCulture, Strings.ValidationLowpassFilter, ((2 * space).ToString("#0.00", Globalization.CultureInfo.CurrentCulture)), LORDATIX.Units.UnitConversion.Units(unit).ToString(LORDATIX.Units.UnitFormat.ShortNameNone))
                End If
            Case eWavelengthFilterType.MovingAverageLowpass
                If moEditor.FilterInputs.MAShortCutoff.GetValue(unit) < 2 * space Then
                    validate = String.Format(Globalization.CultureInfo.CurrentCulture, Strings.ValidationLowpassFilter, ((2 * space).ToString("#0.00", Globalization.CultureInfo.CurrentCulture)), LORDATIX.Units.UnitConversion.Units(unit).ToString(LORDATIX.Units.UnitFormat.ShortNameNone))
                End If
            ' Gaussian, high-pass and no-filter selections add no rule here, so the empty result
            ' lets the filter run.
            Case eWavelengthFilterType.MovingAverageHighpass
        End Select

        Return validate

    End Function

#End Region

End Class
