' Provides an editing panel for the profiler certification analysis taken from the current
' workspace project: profile selection, filters, pass/fail scores and processing options.
' UpdateData loads the analysis into Model and fills the controls, and the event handlers then
' write edits back through each setting's SetValue. The inherited Ready flag gates those handlers,
' and each text handler clears it while it runs, so changes made in code do not write back into
' the model. Text that fails to parse is recorded as a critical validation message, and
' ValidationChanged tells other controls to re-check. Model is Nothing before UpdateData and after
' ClearData, so handlers rely on Ready to avoid touching it then.
Imports System.ComponentModel

Imports LORDATIX
Imports LORDATIX.Profiles
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports System.Globalization

Friend NotInheritable Class ucPCInputs

#Region " Events, Events, Events "

	Friend Event ValidationChanged()

#End Region


#Region " Fields and Properties "

	''' <summary>
	''' Analysis being edited. Handlers read it without a null check, so they depend on Ready being
	''' False or on UpdateData having run.
	''' </summary>
	Private _Model As ZaldaTix.Common.Analyses.PC.Analysis
	Private Property Model As ZaldaTix.Common.Analyses.PC.Analysis
		Get
			Return _Model
		End Get
		Set(value As ZaldaTix.Common.Analyses.PC.Analysis)
			_Model = value
		End Set
	End Property

	''' <summary>
	''' Filter types offered by the filter dialog, set once in the constructor.
	''' </summary>
	Private ReadOnly _AvailableFilters As ZaldaTix.Common.eWavelengthFilterType()
	Private ReadOnly Property AvailableFilters As ZaldaTix.Common.eWavelengthFilterType()
		Get
			Return _AvailableFilters
		End Get
	End Property

	''' <summary>
	''' Messages for text boxes whose text failed to parse. After each Model.Validate,
	''' ValidateInputs re-adds any that the model's list lacks, so the error stays until the text
	''' parses again.
	''' </summary>
	Private ReadOnly _ViewValidation As New HashSet(Of String)
	Private ReadOnly Property ViewValidation As HashSet(Of String)
		Get
			Return _ViewValidation
		End Get
	End Property

#End Region


#Region " Event Handling "

	''' <summary>
	''' Writes the model only when Ready, but always toggles the text box, so the checks set in
	''' UpdateData also set its enabled state.
	''' </summary>
	Private Sub chkAdjustInterval_CheckedChanged(sender As Object, e As EventArgs) Handles chkAdjustInterval.CheckedChanged
		If Me.Ready Then Model.UseIntervalAdjustment.SetValue(Me.chkAdjustInterval.Checked)
		Me.txtIntervalAdjustment.Enabled = Me.chkAdjustInterval.Checked
	End Sub

	Private Sub chkUseDecimation_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseDecimation.CheckedChanged
		If Me.Ready Then Me.Model.UseDecimation.SetValue(Me.chkUseDecimation.Checked)
		Me.txtDecimation.Enabled = Me.chkUseDecimation.Checked
	End Sub

	Private Sub chkUsePadding_CheckedChanged(sender As Object, e As EventArgs) Handles chkUsePadding.CheckedChanged
		If Me.Ready Then Me.Model.UsePadding.SetValue(Me.chkUsePadding.Checked)
	End Sub

	Private Sub chkUseUpsampling_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseUpsampling.CheckedChanged
		If Me.Ready Then Me.Model.UseUpsampling.SetValue(Me.chkUseUpsampling.Checked)
	End Sub

	''' <summary>
	''' The filter object is passed to the dialog. A change is detected by comparing its string form
	''' before and after, ignoring case, and only then is the link text refreshed.
	''' </summary>
	Private Sub lnkBasisFilter_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkBasisFilter.LinkClicked
		If Not Me.Ready Then Exit Sub

		Dim lsCurrent As String = Me.Model.BasisFilter.ToString
		Using loEditor As New frmFilter()
			loEditor.ShowDialog(Me.ParentForm, Me.Model.BasisFilter, Me.AvailableFilters)
		End Using
		If Not String.Equals(lsCurrent, Me.Model.BasisFilter.ToString, StringComparison.OrdinalIgnoreCase) Then Me.lnkBasisFilter.Text = Me.Model.BasisFilter.ToString
	End Sub

	Private Sub lnkCompFilter_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkCompFilter.LinkClicked
		If Not Me.Ready Then Exit Sub

		Dim lsCurrent As String = Me.Model.CompFilter.ToString
		Using loEditor As New frmFilter()
			loEditor.ShowDialog(Me.ParentForm, Me.Model.CompFilter, Me.AvailableFilters)
		End Using
		If Not String.Equals(lsCurrent, Me.Model.CompFilter.ToString, StringComparison.OrdinalIgnoreCase) Then Me.lnkCompFilter.Text = Me.Model.CompFilter.ToString
	End Sub

	''' <summary>
	''' Control characters pass, so Backspace and Ctrl+V still work, and pasted text is not filtered
	''' here; the TextChanged parse covers that case.
	''' </summary>
	Private Sub txtRepeatPassScore_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtRepeatPassScore.KeyPress
		' Only numbers are allowed in this text box
		If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' Wired with AddHandler in the constructor rather than Handles. NumberStyles.None accepts only
	''' digits, so "85" sets 85, while "8.5", "-3" or empty text leave the model value unchanged and
	''' add no message.
	''' </summary>
	Private Sub txtRepeatPassScore_TextChanged(sender As Object, e As EventArgs)
		If Me.Ready Then Me.Ready = False Else Exit Sub

		Dim lfValue As Single
		If Single.TryParse(Me.txtRepeatPassScore.Text, NumberStyles.None, CultureInfo.CurrentCulture, lfValue) Then
			Me.Model.MinRepeatability.SetValue(lfValue)
		End If

		ValidateInputs()

		Me.Ready = True
	End Sub

	Private Sub txtAccuracyPassScore_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtAccuracyPassScore.KeyPress
		' Only numbers are allowed in this text box
		If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
			e.Handled = True
		End If
	End Sub

	Private Sub txtAccuracyPassScore_TextChanged(sender As Object, e As EventArgs)
		If Me.Ready Then Me.Ready = False Else Exit Sub

		Dim lfValue As Single
		If Single.TryParse(Me.txtAccuracyPassScore.Text, NumberStyles.None, CultureInfo.CurrentCulture, lfValue) Then
			Me.Model.MinAccuracy.SetValue(lfValue)
		End If

		ValidateInputs()

		Me.Ready = True
	End Sub

	Private Sub txtDecimation_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDecimation.KeyPress
		' Only numbers are allowed in this text box
		If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' A valid integer updates the factor and drops the decimation message from the view set. Any
	''' failure, such as empty text, adds the message, and ValidateInputs merges it into the model's
	''' messages.
	''' </summary>
	Private Sub txtDecimation_TextChanged(sender As Object, e As EventArgs) Handles txtDecimation.TextChanged
		If Me.Ready Then Me.Ready = False Else Exit Sub

		Dim liValue As Integer
		If Integer.TryParse(Me.txtDecimation.Text, NumberStyles.None, CultureInfo.CurrentCulture, liValue) Then
			Me.Model.DecimationFactor.SetValue(liValue)
			Me.ViewValidation.Remove(Strings.CCVDecimation)
		Else
			Me.ViewValidation.Add(Strings.CCVDecimation)
		End If

		' Perform the validations on the analysis
		ValidateInputs()

		Me.Ready = True
	End Sub

	Private Sub txtIntervalAdjustment_TextChanged(sender As Object, e As EventArgs) Handles txtIntervalAdjustment.TextChanged
		If Me.Ready Then Me.Ready = False Else Exit Sub

		Dim lfValue As Single
		' AllowDecimalPoint uses the current culture's separator, so "1.25" parses where that
		' separator is ".", while a sign makes parsing fail.
		If Single.TryParse(Me.txtIntervalAdjustment.Text, NumberStyles.AllowDecimalPoint, CultureInfo.CurrentCulture, lfValue) Then
			' This box updates the model's message list directly through the helpers instead of
			' ViewValidation.
			RemoveValidationMessage(Strings.CCVIntervalAdjustment)
			Model.IntervalAdjustment.SetValue(lfValue)
		Else
			AddValidationMessage(Strings.CCVIntervalAdjustment)
		End If

		Me.Ready = True
	End Sub

	Private Sub txtMaxOffset_TextChanged(sender As Object, e As EventArgs) Handles txtMaxOffset.TextChanged

		If Me.Ready Then Me.Ready = False Else Exit Sub

		Dim lfOffset As Single
		' Same pattern as decimation, but a decimal point is allowed, so "2.5" sets 2.5.
		If Single.TryParse(Me.txtMaxOffset.Text, NumberStyles.AllowDecimalPoint, CultureInfo.CurrentCulture, lfOffset) Then
			Me.Model.MaximumOffset.SetValue(lfOffset)
			Me.ViewValidation.Remove(Strings.CCVMaxOffset)
		Else
			Me.ViewValidation.Add(Strings.CCVMaxOffset)
		End If

		' Perform the validations on the analysis
		ValidateInputs()

		Me.Ready = True
	End Sub

	''' <summary>
	''' Only a record marked selected is added, using the file found by its key. Run numbers are
	''' reassigned before the selector redraws them. Results are cleared in either case.
	''' </summary>
	Private Sub ucProfiles_SelectionAdded(ByVal aoRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
		If Not Me.Ready Then Exit Sub

		If aoRecord.ProfileSelected Then
			Me.Model.AddSelection(Me.Model.FilesReadOnly(aoRecord.FileKey))
			Me.Model.SelectedProfiles.SetRunNumbers()
			Me.ucProfiles.UpdateRunNumbers()
		End If

		Model.ClearResults()
	End Sub

	Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
		If Not Me.Ready Then Exit Sub

		' Reassigns run numbers before clearing results and refreshing the selector, so the
		' displayed numbers match the new order.
		Me.Model.SelectedProfiles.SetRunNumbers()

		Model.ClearResults()

		Me.ucProfiles.UpdateRunNumbers()
	End Sub

#End Region


	Public Sub New()
		Me.InitializeComponent()
		' Filter choices offered by both filter links.
		Me._AvailableFilters = {eWavelengthFilterType.None, eWavelengthFilterType.IRI, eWavelengthFilterType.Butterworth4Bandpass, eWavelengthFilterType.Butterworth3Lowpass, eWavelengthFilterType.Butterworth3Highpass}

		' Handle control specific events here
		AddHandler txtRepeatPassScore.TextChanged, AddressOf Me.txtRepeatPassScore_TextChanged
		AddHandler txtAccuracyPassScore.TextChanged, AddressOf Me.txtAccuracyPassScore_TextChanged
	End Sub

	Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
		MyBase.OnPaint(e)

		Dim loBounds As System.Drawing.Rectangle = pnlInputs.Bounds
		' Growing the rectangle by one pixel on each side draws the border just outside the panel
		' instead of over its edge.
		loBounds.Inflate(1, 1)
		Windows.Forms.ControlPaint.DrawBorder(e.Graphics, loBounds, SystemColors.ControlDark, ButtonBorderStyle.Solid)
	End Sub

	''' <summary>Performs some action on each of the content controls</summary>
	Public Overrides Sub PerformAction(ByVal aiAction As eAction)

		Select Case aiAction
			' Adds every project file, renumbers the runs and reloads the selector with the same
			' flags as UpdateData. Results are cleared because the selection changed.
			Case eAction.SelectAll
				' Select all profiles
				Me.Model.AddSelectionAll(Workspace.Project.Files)
				Me.Model.SelectedProfiles.SetRunNumbers()
				Me.ucProfiles.LoadProfiles(False, True, False, True, False)
				Me.Model.ClearResults()

			Case eAction.ClearSelection
				' Deselect all selected profiles
				Me.Model.SelectedProfiles.Clear()

				Me.ucProfiles.LoadProfiles(False, True, False, True, False)
				Me.Model.ClearResults()
		End Select
	End Sub

	''' <summary>Clears the data displayed on the content controls</summary>
	Public Overrides Sub ClearData()
		' After this, Model is Nothing until the next UpdateData, and UpdateLanguage skips the
		' parts that need it.
		Me.ucProfiles.ClearData()
		Me.Model = Nothing
	End Sub

	''' <summary>Updates the data on the content controls</summary>
	Public Overrides Sub UpdateData()
		' Runs only when Ready is already True. Ready stays False while controls are filled, so
		' the TextChanged and CheckedChanged events raised here do not write back into the model.
		If Not Me.Ready Then Exit Sub
		Me.Ready = False

		' Load the current analysis object
		Me.Model = CType(Workspace.Project.Analyses(eAnalysisType.ProfilerCertification), ZaldaTix.Common.Analyses.PC.Analysis)

		' Initialize the profile selector control
		Me.ucProfiles.CurrentProject = Workspace.Project
		Me.ucProfiles.ShowAvailable = True
		Me.ucProfiles.Selections = Me.Model.SelectedProfiles
		Me.ucProfiles.LoadProfiles(False, True, False, True, False)
		Me.ucProfiles.ShowInterval = True

		' Update the max offset value
		Me.txtMaxOffset.Text = CStr(Model.MaximumOffset.GetValue.ToString("f2", CultureInfo.CurrentCulture))

		' Load the pass/fail inputs
		Me.txtRepeatPassScore.Text = CStr(Me.Model.MinRepeatability.GetValue.ToString("f0", CultureInfo.CurrentCulture))
		Me.txtAccuracyPassScore.Text = CStr(Me.Model.MinAccuracy.GetValue.ToString("f0", CultureInfo.CurrentCulture))

		' Load the current processing options
		Me.chkAdjustInterval.Checked = Me.Model.UseIntervalAdjustment.GetValue
		Me.ttController.SetToolTip(Me.chkAdjustInterval, Strings.UseIntervalAdjustmentHint)
		Me.chkUseDecimation.Checked = Me.Model.UseDecimation.GetValue
		Me.ttController.SetToolTip(Me.chkUseDecimation, Strings.UseDecimationHint)
		Me.chkUsePadding.Checked = Me.Model.UsePadding.GetValue
		Me.ttController.SetToolTip(Me.chkUsePadding, Strings.UsePaddingHint)
		Me.chkUseUpsampling.Checked = Me.Model.UseUpsampling.GetValue
		Me.ttController.SetToolTip(Me.chkUseUpsampling, Strings.UseUpsamplingHint)
		Me.txtDecimation.Text = CStr(Me.Model.DecimationFactor.GetValue.ToString("f0", CultureInfo.CurrentCulture))
		Me.ttController.SetToolTip(Me.txtDecimation, Strings.DecimationHint)
		' Rounded to two places and converted with CStr, so 0.125 may show as "0.12" or "0.13",
		' depending on how Math.Round settles the tie.
		Me.txtIntervalAdjustment.Text = CStr(Math.Round(Me.Model.IntervalAdjustment.GetValue, 2))
		Me.ttController.SetToolTip(Me.txtIntervalAdjustment, Strings.IntervalAdjustmentHint)

		' Restored before UpdateLanguage so later user edits reach the model.
		Me.Ready = True

		Me.UpdateLanguage()
	End Sub

	''' <summary>Updates the language on the content controls</summary>
	Public Overrides Sub UpdateLanguage()

		' Show available
		Me.ucProfiles.UpdateLanguage()

		' Filter labels
		Me.lblBasisFilter.Text = Strings.BasisFilter
		Me.lblCompFilter.Text = Strings.ComparisonFilter
		' Filter and unit text come from the model, so they are skipped after ClearData, when the
		' model is Nothing.
		If Me.Model IsNot Nothing Then
			Me.lnkBasisFilter.Text = Me.Model.BasisFilter.ToString
			Me.lnkCompFilter.Text = Me.Model.CompFilter.ToString

			' Input labels
			lblMaxOffset.Text = Strings.MaximumOffset & Me.Model.MaximumOffset.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
			lblRepeatPassScore.Text = Strings.MinRepeatScore & Me.Model.MinRepeatability.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
			lblAccuracyPassScore.Text = Strings.MinAccuracyScore & Me.Model.MinAccuracy.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
		End If

		chkUseDecimation.Text = Strings.UseDecimation
		chkAdjustInterval.Text = Strings.UseIntervalAdjustment
		chkUsePadding.Text = Strings.UsePadding
		chkUseUpsampling.Text = Strings.UseUpsampling

		' Provide accessible names to the pass/fail input objects
		Me.txtMaxOffset.AccessibilityObject.Name = Me.lblMaxOffset.Text
		Me.txtRepeatPassScore.AccessibilityObject.Name = Me.lblRepeatPassScore.Text
		Me.txtAccuracyPassScore.AccessibilityObject.Name = Me.lblAccuracyPassScore.Text
	End Sub

#Region " Validation "

	''' <summary>Adds validation error messages for the view</summary>
	Private Sub ValidateInputs()

		' The model's own validation runs first, then parse errors still pending in the view are
		' added without duplicates.
		Me.Model.Validate()

		' Display the messages
		For Each lsMessage In Me.ViewValidation
			If Model.ValidationMessages.None(Function(item) item.Message = lsMessage) Then
				Model.ValidationMessages.Add(New ValidationMessage(Model.AnalysisType.ToString, lsMessage, LORDATIX.EventLogger.eEventType.Critical))
			End If
		Next

		' Other controls may need to validate
		RaiseEvent ValidationChanged()
	End Sub

	Private Sub AddValidationMessage(asMessage As String)
		' Add if it's not in the list
		If Model.ValidationMessages.None(Function(item) item.Message = asMessage) Then
			Model.ValidationMessages.Add(New ValidationMessage(Model.AnalysisType.ToString, asMessage, LORDATIX.EventLogger.eEventType.Critical))

			' Other controls may need to validate
			RaiseEvent ValidationChanged()
		End If
	End Sub

	Private Sub RemoveValidationMessage(asMessage As String)
		' Removes only the first matching message and stops at once, so the loop never reads past
		' the shortened list. ValidationChanged is raised only if a match was found.
		For liIndex As Integer = 0 To Model.ValidationMessages.Count - 1
			If Model.ValidationMessages(liIndex).Message = asMessage Then
				Model.ValidationMessages.RemoveAt(liIndex)

				' Other controls may need to validate
				RaiseEvent ValidationChanged()

				Exit For
			End If
		Next
	End Sub

#End Region

End Class
