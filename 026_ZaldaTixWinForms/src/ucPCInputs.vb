' Provides the editing panel for a profiler-certification analysis: the basis and comparison
' filters, the maximum offset, the minimum repeatability and accuracy scores, and which profiles
' are selected. UpdateData fetches the analysis from the current project and fills every editor
' while ValidInit is False. Each handler checks ValidInit before acting, so values loaded into the
' editors are not written back as edits. Any change to the selection renumbers runs and clears
' results. ClearData drops the analysis reference, and UpdateLanguage then skips the texts that
' depend on it.
Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucPCInputs

	''' <summary>
	''' Analysis whose settings these editors show and change; set in UpdateData and reset to
	''' Nothing in ClearData.
	''' </summary>
	Private WithEvents moAnalysis As Common.Analyses.PC.Analysis

	Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	''' <summary>
	''' Opens frmFilter as a modal dialog over the parent form and passes it the analysis's basis
	''' filter and the allowed filter types. A change is detected by comparing the filter's string
	''' form before and after the dialog, and the link text is rewritten only when that string
	''' differs.
	''' </summary>
	Private Sub lnkBasisFilter_OpenLink(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.OpenLinkEventArgs) Handles lnkBasisFilter.OpenLink
		If ValidInit Then
			AddTrace(Me.Name, "BasisFilter", String.Empty)
			Dim bForm As New frmFilter
			Dim tOldFilter As String
			' Upper bound 4 gives five slots, one for each filter type offered.
			Dim FilterTypes(4) As LORDATIX.WavelengthFilterType.eWavelengthFilterType
			FilterTypes(0) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.None
			FilterTypes(1) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.IRI
			FilterTypes(2) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
			FilterTypes(3) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass
			FilterTypes(4) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass
			ucProfiles.SetFilters(FilterTypes)
			tOldFilter = moAnalysis.BasisFilter.ToString
			bForm.ShowDialog(Me.ParentForm, moAnalysis.BasisFilter, FilterTypes)
			bForm.Dispose()
			If tOldFilter <> moAnalysis.BasisFilter.ToString Then
				lnkBasisFilter.Text = moAnalysis.BasisFilter.ToString
			End If
		End If
	End Sub

	''' <summary>
	''' Works the same way as the basis-filter link, but reads and updates the comparison filter.
	''' </summary>
	Private Sub lnkCompFilter_OpenLink(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.OpenLinkEventArgs) Handles lnkCompFilter.OpenLink
		If ValidInit Then
			AddTrace(Me.Name, lnkCompFilter.Name, String.Empty)
			Dim bForm As New frmFilter
			Dim tOldFilter As String
			Dim FilterTypes(4) As LORDATIX.WavelengthFilterType.eWavelengthFilterType
			FilterTypes(0) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.None
			FilterTypes(1) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.IRI
			FilterTypes(2) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
			FilterTypes(3) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass
			FilterTypes(4) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass
			ucProfiles.SetFilters(FilterTypes)
			tOldFilter = moAnalysis.CompFilter.ToString
			bForm.ShowDialog(Me.ParentForm, moAnalysis.CompFilter, FilterTypes)
			bForm.Dispose()
			If tOldFilter <> moAnalysis.CompFilter.ToString Then
				lnkCompFilter.Text = moAnalysis.CompFilter.ToString
			End If
		End If
	End Sub

	Private Sub txtMaxOffset_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxOffset.EditValueChanged
		If ValidInit Then
			AddTrace(Me.Name, "MaximumOffset", txtMaxOffset.Text)
			' An empty editor is skipped rather than converted with CSng, so the stored offset
			' keeps its previous value.
			If Not String.IsNullOrEmpty(CStr(txtMaxOffset.EditValue)) Then
				moAnalysis.MaximumOffset.SetValue(CSng(txtMaxOffset.EditValue))
			End If
		End If
	End Sub

	Private Sub txtRepeatPassScore_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRepeatPassScore.EditValueChanged
		If ValidInit Then
			AddTrace(Me.Name, "MinRepeatScore", txtRepeatPassScore.Text)
			moAnalysis.MinRepeatability.SetValue(CSng(txtRepeatPassScore.EditValue))
		End If
	End Sub

	Private Sub txtAccuracyPassScore_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccuracyPassScore.EditValueChanged
		If ValidInit Then
			AddTrace(Me.Name, "MinAccuracyScore", txtAccuracyPassScore.Text)
			moAnalysis.MinAccuracy.SetValue(CSng(txtAccuracyPassScore.EditValue))
		End If
	End Sub

	''' <summary>
	''' The profile is added only when it is marked selected, and it is looked up by its file key.
	''' Results are cleared in both cases.
	''' </summary>
	Private Sub ucProfiles_SelectionAdded(ByVal data As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
		If ValidInit Then
			If data.ProfileSelected Then
				moAnalysis.AddSelection(moAnalysis.FilesReadOnly(data.FileKey))
				' Run numbers are reassigned on the analysis before the selector is told to
				' refresh its display of them.
				moAnalysis.SelectedProfiles.SetRunNumbers()
				ucProfiles.UpdateRunNumbers()
			End If
			moAnalysis.ClearResults(False)
		End If
	End Sub

	''' <summary>
	''' A change to the selection invalidates earlier results, so they are cleared after the runs
	''' are renumbered.
	''' </summary>
	Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
		If ValidInit Then
			moAnalysis.SelectedProfiles.SetRunNumbers()
			moAnalysis.ClearResults(False)
			ucProfiles.UpdateRunNumbers()
		End If
	End Sub

	Friend Overrides Sub Initialize(ByVal RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl)
		StatusForm = New frmStatus
		UpdateLanguage()
		ucProfiles.AllowExitSelection = True
	End Sub

	''' <summary>
	''' Both actions change the selected set, reload the profile list with the same flags UpdateData
	''' uses, and then clear the stale results.
	''' </summary>
	Friend Overrides Sub PerformAction(ByVal Action As Common.eAction)
		Select Case Action
			Case Common.eAction.SelectAll
				moAnalysis.AddSelectionAll(Common.Application.Project.Files)
				moAnalysis.SelectedProfiles.SetRunNumbers()
				ucProfiles.LoadProfiles(False, True, False, True, False)
				moAnalysis.ClearResults(False)
			Case Common.eAction.ClearSelection
				moAnalysis.SelectedProfiles.Clear()
				ucProfiles.LoadProfiles(False, True, False, True, False)
				moAnalysis.ClearResults(False)
		End Select
	End Sub

	Friend Overrides Sub ClearData()
		ucProfiles.ClearData()
		moAnalysis = Nothing
	End Sub

	''' <summary>
	''' ValidInit stays False until every editor has been filled, which stops the EditValueChanged
	''' handlers from writing the loaded values back.
	''' </summary>
	Friend Overrides Sub UpdateData()
		ValidInit = False
		moAnalysis = CType(Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.ProfilerCertification), Common.Analyses.PC.Analysis)
		ucProfiles.SetUserCodeFilter()
		ucProfiles.SetFilters(moAnalysis.SelectedProfiles)
		ucProfiles.LoadProfiles(False, True, False, True, False)

		' Builds a mask of digits, optionally followed by the culture's decimal separator and up
		' to the offset's display decimals. The separator is regex-escaped because "." is a
		' metacharacter. For example, with "." and 2 digits the mask is \d{0,}(\.\d{0,2})?, which
		' accepts "12.34" but not "12.345".
		txtMaxOffset.Properties.Mask.EditMask = "\d{0,}(" & System.Text.RegularExpressions.Regex.Escape(My.Application.Culture.NumberFormat.NumberDecimalSeparator) & "\d{0," & moAnalysis.MaximumOffset.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & "})?"
		txtMaxOffset.EditValue = moAnalysis.MaximumOffset.ToString
		txtRepeatPassScore.Properties.Mask.EditMask = Common.RegExNumeric
		txtRepeatPassScore.EditValue = moAnalysis.MinRepeatability.GetValue
		txtAccuracyPassScore.Properties.Mask.EditMask = Common.RegExNumeric
		txtAccuracyPassScore.EditValue = moAnalysis.MinAccuracy.GetValue
		UpdateLanguage()
		ValidInit = True
	End Sub

	''' <summary>
	''' Texts that depend on the analysis are set only when one is loaded. Each value label ends
	''' with its unit in short form.
	''' </summary>
	Friend Overrides Sub UpdateLanguage()
		MyBase.UpdateLanguage()
		ucProfiles.UpdateLanguage()
		lblBasisFilter.Text = Languages.My.Resources.Strings.BasisFilter
		lblCompFilter.Text = Languages.My.Resources.Strings.ComparisonFilter
		If Not moAnalysis Is Nothing Then
			lnkBasisFilter.Text = moAnalysis.BasisFilter.ToString
			lnkCompFilter.Text = moAnalysis.CompFilter.ToString
			lblMaxOffset.Text = Languages.My.Resources.Strings.MaximumOffset & moAnalysis.MaximumOffset.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
			lblRepeatPassScore.Text = Languages.My.Resources.Strings.MinRepeatScore & moAnalysis.MinRepeatability.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
			lblAccuracyPassScore.Text = Languages.My.Resources.Strings.MinAccuracyScore & moAnalysis.MinAccuracy.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
		End If
		' The accessibility names are copied from the labels, so they must come after the labels
		' are updated above.
		txtMaxOffset.AccessibilityObject.Name = lblMaxOffset.Text
		txtRepeatPassScore.AccessibilityObject.Name = lblRepeatPassScore.Text
		txtAccuracyPassScore.AccessibilityObject.Name = lblAccuracyPassScore.Text
	End Sub
End Class
End Namespace
