' A WinForms user control that shows the APS analysis settings of the current workspace project
' and writes user edits back into that analysis model. UpdateData fetches the model and fills
' every control while the Ready flag is cleared, because the change handlers push values to the
' model only when Ready is true. Text handlers parse their input and store valid values. Parse
' failures are kept either as keys in ViewValidation, which ValidateInputs merges into the model's
' messages, or as messages added to the model directly. Profile selection and filter editing go
' through ucProfiles and frmFilter.
Imports DevExpress.LookAndFeel
Imports LORDATIX
Imports LORDATIX.UI.Win
Imports LORDATIX.Extensions
Imports LORDATIX.Profiles
Imports LORDATIX.Units
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.APS
Imports ZaldaTix.Languages

Partial Friend NotInheritable Class ucAPSInputs
    Inherits IContentControl


    ''' <summary>
    ''' Raised after the model's validation messages are rebuilt, added to or removed from.
    ''' </summary>
    Friend Event ValidationChanged()
    ''' <summary>
    ''' Assigned by UpdateData and set to Nothing by ClearData; the handlers reach it only inside
    ''' their Ready checks.
    ''' </summary>
    Private Property Model As ZaldaTix.Common.Analyses.APS.Analysis
    ''' <summary>
    ''' Filled once in the constructor and passed to frmFilter for both the basis and the comparison
    ''' filter.
    ''' </summary>
    Private ReadOnly Property AvailableFilters As eWavelengthFilterType()
    ''' <summary>
    ''' Message keys for text boxes whose content failed to parse. ValidateInputs adds each one back
    ''' to the model's messages after Model.Validate runs.
    ''' </summary>
    Private ReadOnly Property ViewValidation As HashSet(Of String) = New HashSet(Of String)

#Region " Selection Event "

    ''' <summary>
    ''' The text box enablement is set outside the Ready check, so it also follows the checkbox
    ''' while UpdateData is loading values.
    ''' </summary>
    Private Sub chkAdjustInterval_CheckedChanged(sender As Object, e As EventArgs) Handles chkAdjustInterval.CheckedChanged
        If Ready Then
            Model.UseIntervalAdjustment.SetValue(chkAdjustInterval.Checked)
        End If
        txtIntervalAdjustment.Enabled = chkAdjustInterval.Checked
    End Sub

    Private Sub chkUseDecimation_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseDecimation.CheckedChanged
        If Ready Then
            Model.UseDecimation.SetValue(chkUseDecimation.Checked)
        End If
        txtDecimation.Enabled = chkUseDecimation.Checked
    End Sub

    Private Sub chkUsePadding_CheckedChanged(sender As Object, e As EventArgs) Handles chkUsePadding.CheckedChanged
        If Ready Then
            Model.UsePadding.SetValue(chkUsePadding.Checked)
        End If
    End Sub

    Private Sub chkUseUpsampling_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseUpsampling.CheckedChanged
        If Ready Then
            Model.UseUpsampling.SetValue(chkUseUpsampling.Checked)
        End If
    End Sub

    ''' <summary>
    ''' The cast holds because the constructor adds only ListItem(Of eChannelType) entries, and the
    ''' list style blocks typed text.
    ''' </summary>
    Private Sub ddProfileLocation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddProfileLocation.SelectedIndexChanged
        If Ready Then
            Dim loSelection = DirectCast(ddProfileLocation.SelectedItem, ListItem(Of eChannelType))
            Me.Model.ProfileLocation.SetValue(loSelection.Value)
        End If
    End Sub

    ''' <summary>
    ''' The dialog is given the model's basis filter. Comparing its string form before and after,
    ''' ignoring case, decides whether the link text needs refreshing.
    ''' </summary>
    Private Sub lnkBasisFilter_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkBasisFilter.LinkClicked
        If Ready Then
            Dim lsOrig = Model.BasisFilter.ToString()
            Using frm As New frmFilter
                frm.ShowDialog(ParentForm, Model.BasisFilter, AvailableFilters)
            End Using
            If Not String.Equals(lsOrig, Model.BasisFilter.ToString, StringComparison.OrdinalIgnoreCase) Then
                lnkBasisFilter.Text = Model.BasisFilter.ToString()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the basis filter link, applied to the comparison filter.
    ''' </summary>
    Private Sub lnkCompFilter_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkCompFilter.LinkClicked
        If Ready Then
            Dim lsOrig = Model.CompFilter.ToString()
            Using frm As New frmFilter
                frm.ShowDialog(ParentForm, Model.CompFilter, AvailableFilters)
            End Using
            If Not String.Equals(lsOrig, Model.CompFilter.ToString, StringComparison.OrdinalIgnoreCase) Then
                lnkCompFilter.Text = Model.CompFilter.ToString()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keys other than digits and control characters such as backspace are dropped. Text that
    ''' arrives by other routes is still checked by the TryParse in TextChanged.
    ''' </summary>
    Private Sub txtDecimation_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDecimation.KeyPress
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Ready is cleared while handling so that nested change events do not write to the model
    ''' again. NumberStyles.None accepts only digits, so "4" stores 4, while "" or "4.5" adds the
    ''' CCVDecimation key.
    ''' </summary>
    Private Sub txtDecimation_TextChanged(sender As Object, e As EventArgs) Handles txtDecimation.TextChanged
        If Ready Then
            Ready = False
            Dim lnVal As Integer
            If Integer.TryParse(txtDecimation.Text, Globalization.NumberStyles.None, Globalization.CultureInfo.CurrentCulture, lnVal) Then
                Model.DecimationFactor.SetValue(lnVal)
                Me.ViewValidation.Remove(Strings.CCVDecimation)
            Else
                Me.ViewValidation.Add(Strings.CCVDecimation)
            End If
            Me.ValidateInputs()
            Ready = True
        End If
    End Sub

    ''' <summary>
    ''' Unlike the decimation and offset boxes, this one adds or removes its message on the model
    ''' directly and does not call ValidateInputs. AllowDecimalPoint without a sign flag makes "-1"
    ''' fail, while "0.25" parses when the culture uses "." as separator.
    ''' </summary>
    Private Sub txtIntervalAdjustment_TextChanged(sender As Object, e As EventArgs) Handles txtIntervalAdjustment.TextChanged
        If Ready Then
            Ready = False
            Dim lnIntervalAdjustment As Single
            If Single.TryParse(txtIntervalAdjustment.Text, Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.CurrentCulture, lnIntervalAdjustment) Then
                RemoveValidationMessage(Strings.CCVIntervalAdjustment)
                Model.IntervalAdjustment.SetValue(lnIntervalAdjustment)
            Else
                AddValidationMessage(Strings.CCVIntervalAdjustment)
            End If
            Ready = True
        End If
    End Sub

    ''' <summary>
    ''' Follows the decimation pattern with a Single. For example, "1.50" stores 1.5, and "abc" adds
    ''' the CCVMaxOffset key before revalidation.
    ''' </summary>
    Private Sub txtMaxOffset_TextChanged(sender As Object, e As EventArgs) Handles txtMaxOffset.TextChanged
        If Ready Then
            Ready = False
            Dim lnVal As Single
            If Single.TryParse(txtMaxOffset.Text, Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.CurrentCulture, lnVal) Then
                Model.MaximumOffset.SetValue(lnVal)
                Me.ViewValidation.Remove(Strings.CCVMaxOffset)
            Else
                Me.ViewValidation.Add(Strings.CCVMaxOffset)
            End If
            Me.ValidateInputs()
            Ready = True
        End If
    End Sub

    ''' <summary>
    ''' When the added record brings the model's selection count to exactly one, that profile
    ''' becomes the basis in the grid and the reference in the model. Results are cleared on every
    ''' addition event, even when the profile is not selected.
    ''' </summary>
    Private Sub ucProfiles_SelectionAdded(aoRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        If Ready Then
            If aoRecord.ProfileSelected Then
                Model.AddSelection(aoRecord.FileKey)
                If Model.SelectedProfiles.Count = 1 Then
                    aoRecord.Basis = True
                    Model.SelectedProfiles(0).IsReference.SetValue(True)
                End If
            End If
            Model.ClearResults()
        End If
    End Sub

    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If Ready Then
            Model.ClearResults()
        End If
    End Sub

#End Region

#Region " Constructor "

    Public Sub New()
        InitializeComponent()

        _AvailableFilters = New eWavelengthFilterType(4) _
                {eWavelengthFilterType.None, eWavelengthFilterType.IRI, eWavelengthFilterType.Butterworth4Bandpass, eWavelengthFilterType.Butterworth3Lowpass, eWavelengthFilterType.Butterworth3Highpass}

        ' DropDownList allows only the listed items to be chosen, which the cast in the selection
        ' handler relies on.
        ddProfileLocation.DropDownStyle = ComboBoxStyle.DropDownList
        ddProfileLocation.Items.Add(New ListItem(Of eChannelType)(ProfileLocation.ToString(eChannelType.Left), eChannelType.Left))
        ddProfileLocation.Items.Add(New ListItem(Of eChannelType)(ProfileLocation.ToString(eChannelType.Center), eChannelType.Center))
        ddProfileLocation.Items.Add(New ListItem(Of eChannelType)(ProfileLocation.ToString(eChannelType.Right), eChannelType.Right))

    End Sub

#End Region

#Region " Private Sub "

    ''' <summary>
    ''' Inflate(1, 1) grows the panel bounds by one pixel on every side, so bounds (10,10,100,50)
    ''' become (9,9,102,52), and the border is drawn just outside the panel.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim loRect = pnlInputs.Bounds
        loRect.Inflate(1, 1)
        ControlPaint.DrawBorder(e.Graphics, loRect, SystemColors.ControlDark, ButtonBorderStyle.Solid)
    End Sub

#End Region

#Region " Common "

    ''' <summary>
    ''' With Model set to Nothing, a later UpdateLanguage skips the filter links and the offset
    ''' label.
    ''' </summary>
    Public Overrides Sub ClearData()
        ucProfiles.ClearData()
        Me.Model = Nothing
    End Sub

    ''' <summary>
    ''' This does nothing if Ready is already false. While it runs, the handlers triggered by
    ''' setting controls only adjust enablement; they neither write to the model nor validate.
    ''' </summary>
    Public Overrides Sub UpdateData()

        If Ready Then
            Ready = False

            Model = DirectCast(Workspace.Project.Analyses(eAnalysisType.APS), ZaldaTix.Common.Analyses.APS.Analysis)

            ucProfiles.CurrentProject = Workspace.Project
            ucProfiles.ShowAvailable = True
            ucProfiles.Selections = Model.SelectedProfiles
            ucProfiles.LoadProfiles(False, True, True, False, False)
            ucProfiles.ShowInterval = True
            ' Values are formatted in the current culture, which is the same culture the
            ' TextChanged handlers parse with, so they read back cleanly.
            txtMaxOffset.Text = Model.MaximumOffset.GetValue().ToString("f2", Globalization.CultureInfo.CurrentCulture)

            chkAdjustInterval.Checked = Model.UseIntervalAdjustment.GetValue
            ttController.SetToolTip(chkAdjustInterval, Strings.UseIntervalAdjustmentHint)
            chkUseDecimation.Checked = Model.UseDecimation.GetValue
            ttController.SetToolTip(chkUseDecimation, Strings.UseDecimationHint)
            chkUsePadding.Checked = Model.UsePadding.GetValue
            ttController.SetToolTip(chkUsePadding, Strings.UsePaddingHint)
            chkUseUpsampling.Checked = Model.UseUpsampling.GetValue
            ttController.SetToolTip(chkUseUpsampling, Strings.UseUpsamplingHint)

            txtDecimation.Text = Model.DecimationFactor.GetValue().ToString("f0", Globalization.CultureInfo.CurrentCulture)
            ttController.SetToolTip(txtDecimation, Strings.DecimationHint)
            txtIntervalAdjustment.Text = Model.IntervalAdjustment.GetValue.ToString("f2", Globalization.CultureInfo.CurrentCulture)
            ttController.SetToolTip(txtIntervalAdjustment, Strings.IntervalAdjustmentHint)

            ' Selects the item whose channel matches the model. If none matches, the current
            ' selection stays as it is.
            For Each loItem As ListItem(Of eChannelType) In ddProfileLocation.Items
                If loItem.Value = Model.ProfileLocation.GetValue() Then
                    ddProfileLocation.SelectedItem = loItem
                    Exit For
                End If
            Next

            ' Ready is restored before UpdateLanguage so that later user edits reach the model.
            Ready = True

            UpdateLanguage()

        End If

    End Sub

    Public Overrides Sub UpdateLanguage()
        ucProfiles.UpdateLanguage()
        lblProfileLocation.Text = Strings.ProfileLocation

        lblBasisFilter.Text = Strings.BasisFilter
        lblCompFilter.Text = Strings.ComparisonFilter
        ' The filter links and the offset label need the model. The label joins the localized
        ' caption with the unit's short name in parentheses.
        If Model IsNot Nothing Then
            lnkBasisFilter.Text = Model.BasisFilter.ToString()
            lnkCompFilter.Text = Model.CompFilter.ToString()
            lblMaxOffset.Text = Strings.MaximumOffset & Model.MaximumOffset.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
        End If
        ' Set after the label text so that screen readers get the current caption.
        txtMaxOffset.AccessibilityObject.Name = lblMaxOffset.Text
        ddProfileLocation.AccessibilityObject.Name = lblProfileLocation.Text
        chkUseDecimation.Text = Strings.UseDecimation
        chkAdjustInterval.Text = Strings.UseIntervalAdjustment
        chkUsePadding.Text = Strings.UsePadding
        chkUseUpsampling.Text = Strings.UseUpsampling
    End Sub

#End Region

#Region " Validation "

    ''' <summary>
    ''' Model.Validate runs first, and then each pending view key is added as a Critical message
    ''' unless a message with the same text already exists, so repeated calls do not duplicate it.
    ''' </summary>
    Private Sub ValidateInputs()

        Model.Validate()

        For Each lsMessage In Me.ViewValidation
            ' The lambda captures a local copy rather than the loop variable.
            Dim lsMessageCopy As String = lsMessage
            If Model.ValidationMessages.None(Function(item) item.Message = lsMessageCopy) Then
                Model.ValidationMessages.Add(New ValidationMessage(Model.AnalysisType.ToString, lsMessageCopy, EventLogger.eEventType.Critical))
            End If
        Next

        RaiseEvent ValidationChanged()

    End Sub

    ''' <summary>
    ''' The message is added as Critical only if no message with the same text exists. The event is
    ''' raised only when something was added.
    ''' </summary>
    Private Sub AddValidationMessage(asMessage As String)
        If Model.ValidationMessages.None(Function(item) item.Message = asMessage) Then
            Model.ValidationMessages.Add(New ValidationMessage(Model.AnalysisType.ToString, asMessage, EventLogger.eEventType.Critical))
            RaiseEvent ValidationChanged()
        End If
    End Sub

    ''' <summary>
    ''' Removes the first matching message and raises the event. Exit For is also required because
    ''' RemoveAt shifts later items while the loop's upper bound was fixed at its start.
    ''' </summary>
    Private Sub RemoveValidationMessage(asMessage As String)
        For index = 0 To Model.ValidationMessages.Count - 1
            If Model.ValidationMessages(index).Message = asMessage Then
                Model.ValidationMessages.RemoveAt(index)
                RaiseEvent ValidationChanged()
                Exit For
            End If
        Next
    End Sub

#End Region

End Class
