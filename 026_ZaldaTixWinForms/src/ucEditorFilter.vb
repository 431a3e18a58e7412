' A WinForms content control lets the user pick a wavelength filter, run it on the profiles of the
' project's current file, chart the result and save the filtered profiles as a new project file.
' UpdateData binds the control to the project's Editor, and every handler after that reads it
' through moEditor; ClearData drops that reference. The Filter button checks the cutoffs against
' the file's sample interval before calling RunFilter. The editor's FilteredStatusChanged event
' resets the buttons and redraws the chart. Saving writes to a temporary path, adds that file to
' the project and then deletes the temporary file.
Imports ZaldaTix.Common
Imports ZaldaTix.Win
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucEditorFilter
    Inherits IContentControl

    '****************************************************************************
    ' Constructor 
    '****************************************************************************
    Friend Sub New()
        InitializeComponent()
        ' Seven filter types are offered at construction; UpdateData later loads the editor's own
        ' filter inputs into the same selector.
        ucFilter.Initialize({WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass, _
                      WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass, _
                      WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass, _
                      WavelengthFilterType.eWavelengthFilterType.IRI, _
                      WavelengthFilterType.eWavelengthFilterType.MovingAverageBandpass, _
                      WavelengthFilterType.eWavelengthFilterType.MovingAverageHighpass, _
                      WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass})
    End Sub

    '****************************************************************************
    ' File 
    '****************************************************************************
    Private ReadOnly Property File() As File
        Get
            ' The result is Nothing when the editor has no file key, so callers get no file until
            ' one is selected.
            Dim f As File = Nothing
            If moEditor.FileKey.Length <> 0 Then
                f = Application.Project.Files.Item(moEditor.FileKey.GetValue)
            End If
            Return f
        End Get
    End Property

    '****************************************************************************
    ' Editor 
    '****************************************************************************
    Private WithEvents moEditor As Editor
    ''' <summary>
    ''' Any change in the editor's filtered state re-enables Filter and disables Save, so a filter
    ''' must be run again before its result can be saved.
    ''' </summary>
    Private Sub moEditor_FilteredStatusChanged() Handles moEditor.FilteredStatusChanged
        UpdateChart()
        btnFilter.Enabled = True
        btnSave.Enabled = False
        ' IRI results cannot be saved from this control, so Save is hidden rather than only
        ' disabled.
        If moEditor.FilterInputs.FilterType.GetValue = WavelengthFilterType.eWavelengthFilterType.IRI Then
            btnSave.Visible = False
        Else
            btnSave.Visible = True
        End If
    End Sub

    '****************************************************************************
    ' Filter profiles 
    '****************************************************************************
    Private Sub btnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        AddTrace(Me.Name, "RunFilter", String.Empty)
        ' An empty string means the selections are valid; any other text is shown as a warning and
        ' no filter runs.
        Dim strMsgValidation As String = ValidateSelectionsFilters()
        If strMsgValidation.Length = 0 Then
            ' The file is looked up directly by the editor's key, without the empty-key check used
            ' by the File property.
            Dim bResult As Boolean = moEditor.RunFilter(Application.Project.Files.Item(moEditor.FileKey.GetValue))
            If bResult Then
                btnFilter.Enabled = False
                ' After a successful run, Filter stays off until the filtered state changes again,
                ' and Save is enabled for every type except IRI.
                btnSave.Enabled = moEditor.FilterInputs.FilterType.GetValue <> WavelengthFilterType.eWavelengthFilterType.IRI
            Else
                LORDATIX.UI.Win.Utils.ShowMessageBox(ParentForm, My.Resources.Strings.FilterError, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                btnSave.Enabled = False
            End If
        Else
            LORDATIX.UI.Win.Utils.ShowMessageBox(ParentForm, strMsgValidation, My.Resources.Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        ' The chart is redrawn on every path, including failed validation and a failed run.
        UpdateChart()
    End Sub

    '****************************************************************************
    ' Chart 
    '****************************************************************************
    Private Sub UpdateChart()
        ' False selects screen drawing; the printing handler passes True to draw the same data
        ' onto the print chart.
        DrawFilterChart(moEditor, chartProfiles.FileDataChart, False)
        chartProfiles.UpdateDefaultAxisRanges(True)
    End Sub

    Private Sub chartProfiles_DrawChartForPrinting(ByVal uc As ChartEx) Handles chartProfiles.DrawChartForPrinting
        DrawFilterChart(moEditor, uc, True)
    End Sub

    '****************************************************************************
    ' Button save 
    '****************************************************************************
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        AddTrace(Me.Name, btnSave.Name, String.Empty)
        Dim f As File = Application.Project.Files.Item(moEditor.FileKey.GetValue)
        ' The name joins the file name, the filter's short string and the extension resource; the
        ' empty string literal adds nothing. For a file "A" with a short string "X", the name is
        ' "AX" followed by the extension.
        Dim strNewName As String = f.Name + "" + moEditor.FilterInputs.FilterType.ToShortString() + My.Resources.Strings.FileExt
        ' The filtered profiles are first written under the application's temporary folder, not
        ' beside the project.
        Dim strNewKey As String = IO.Path.Combine(Application.TempPath, strNewName)
        If moEditor.SaveFilteredProfiles(f, strNewKey) Then
            ' The project is saved only when AddFile returned a file and the project already has a
            ' filename, so a project that has never been saved is not written here.
            If Not Application.Project.AddFile(strNewKey) Is Nothing AndAlso
                Application.Project.Filename.Length <> 0 Then
                'Save Project
                Application.SaveProject()
            End If
            ' Save is disabled after a successful save so the same result is not added twice; it
            ' stays enabled after a failure so the user can retry.
            btnSave.Enabled = False
        Else
            btnSave.Enabled = True
        End If
        ' The temporary file is deleted whether or not saving succeeded.
        Utility.DeleteFile(strNewKey)
    End Sub

    '****************************************************************************
    ' Interface IContentControl 
    '****************************************************************************
    Friend Overrides Sub Show(ByVal ribbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        ' The Data group on the first ribbon page is hidden while this control is shown; Hide does
        ' not make it visible again.
        ribbon.Pages(0).Groups(My.Resources.Strings.Data).Visible = False
        Visible = True
    End Sub

    Friend Overrides Sub Hide()
        Visible = False
    End Sub

    '*******************************************************************************************
    ' Refresh Chart 
    '*******************************************************************************************
    Friend Overrides Sub ClearData()
        ' Clearing the editor reference leaves the handlers with nothing to act on until
        ' UpdateData runs again.
        moEditor = Nothing
        chartProfiles.Clear()
    End Sub

    Friend Overrides Sub UpdateData()
        moEditor = Application.Project.Editor
        ' The selector shows the editor's current filter inputs, so earlier choices reappear when
        ' the control is reopened.
        ucFilter.Initialize(moEditor.FilterInputs)
        UpdateChart()
    End Sub

    '*******************************************************************************************
    ' Languages
    '*******************************************************************************************
    Friend Overrides Sub UpdateLanguage()
        btnFilter.Text = My.Resources.Strings.Filter
        btnSave.Text = My.Resources.Strings.Save
        ucFilter.UpdateLanguage()
        chartProfiles.UpdateStrings()
    End Sub

    '*******************************************************************************************
    ' Validation for selections filter 
    '*******************************************************************************************
    Private Function ValidateSelectionsFilters() As String
        ' Cutoffs and the sample interval are both read in this unit, so each comparison below
        ' uses one consistent scale.
        Dim oDistanceUnit As eUnit
        Dim strResult As String = String.Empty
        'Units
        If Application.Project.UsingMetric.GetValue() Then
            oDistanceUnit = eUnit.Meters
        Else
            oDistanceUnit = eUnit.Feet
        End If
        ' This goes through the File property, so a file key must be set before validation runs.
        Dim sngSampleInterval As Single = File.SampleInterval.GetValue(oDistanceUnit)
        ' Each case sets at most one message. Butterworth3Highpass and IRI have no case, and
        ' MovingAverageHighpass has an empty one, so these three types always pass.
        Select Case moEditor.FilterInputs.FilterType.GetValue()
            Case WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
                'At least one cutoff must be below Nyquist frequency for this filter 
                If moEditor.FilterInputs.BPShortCutoff.GetValue(oDistanceUnit) < 2.316466 * sngSampleInterval Then
                    strResult = String.Format(Globalization.CultureInfo.CurrentCulture, My.Resources.Strings.ValidationLowpassFilter,
                                              (2.316466 * sngSampleInterval).ToString("F1", System.Globalization.CultureInfo.CurrentCulture),
                                              UnitConversion.Unit(oDistanceUnit).ToString(eUnitFormat.LongNameNone))
                End If
            ' The Butterworth lowpass uses the same 2.316466 factor as the bandpass, but applies
            ' it to the lowpass short cutoff.
            Case WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass
                'At least one cutoff must be below Nyquist frequency for this filter 
                If moEditor.FilterInputs.LPShortCutoff.GetValue(oDistanceUnit) < 2.316466 * sngSampleInterval Then
                    strResult = String.Format(Globalization.CultureInfo.CurrentCulture, My.Resources.Strings.ValidationLowpassFilter,
                                              (2.316466 * sngSampleInterval).ToString("F1", System.Globalization.CultureInfo.CurrentCulture),
                                              UnitConversion.Unit(oDistanceUnit).ToString(eUnitFormat.LongNameNone))
                End If
            Case WavelengthFilterType.eWavelengthFilterType.MovingAverageBandpass
                'At least one cutoff must be below Nyquist frequency for this filter 
                If moEditor.FilterInputs.MABPShortCutoff.GetValue(oDistanceUnit) < 2 * sngSampleInterval Then
                    strResult = String.Format(Globalization.CultureInfo.CurrentCulture, My.Resources.Strings.ValidationLowpassFilter,
                                              (2 * sngSampleInterval).ToString("F1", System.Globalization.CultureInfo.CurrentCulture),
                                              UnitConversion.Unit(oDistanceUnit).ToString(eUnitFormat.LongNameNone))
                End If
            ' The lowpass moving average checks its own short cutoff field against the same 2×
            ' threshold.
            Case WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass
                'At least one cutoff must be below Nyquist frequency for this filter 
                If moEditor.FilterInputs.MAShortCutoff.GetValue(oDistanceUnit) < 2 * sngSampleInterval Then
                    strResult = String.Format(Globalization.CultureInfo.CurrentCulture, My.Resources.Strings.ValidationLowpassFilter,
                                              (2 * sngSampleInterval).ToString("F1", System.Globalization.CultureInfo.CurrentCulture),
                                              UnitConversion.Unit(oDistanceUnit).ToString(eUnitFormat.LongNameNone))
                End If
            Case WavelengthFilterType.eWavelengthFilterType.MovingAverageHighpass
        End Select
        ' The caller treats an empty result as permission to run the filter.
        Return strResult
    End Function

End Class
End Namespace
