' Binds a user control to the project's APS analysis and writes the user's edits straight back
' into that shared object. UpdateData fetches the analysis, reloads the profile list, sets the
' offset mask and value and the location choice, and only then marks loading complete and
' refreshes the text. Every event handler first checks IsLoadComplete, so values set during
' UpdateData are not fed back into the analysis. Initialize must fill the location dropdown before
' UpdateData can select the current item in it. ClearData drops the analysis reference, and
' UpdateLanguage tolerates that.
Imports ZaldaTix.Common
Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAPSInputs

    ''' <summary>
    ''' Analysis edited by every handler; it is Nothing until UpdateData runs and again after
    ''' ClearData.
    ''' </summary>
    Private w_apsData As Common.Analyses.APS.Analysis

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Event Handlers"

    Private Sub ddProfileLocation_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProfileLocation.SelectedIndexChanged
        If IsLoadComplete() Then
            Utils.AddTrace(Name, "Changing Profile Location to {0}", ddProfileLocation.SelectedInt32Item.Text)
            ' The item's Value holds the enum stored by Initialize, so the cast gets back the
            ' chosen channel type.
            w_apsData.ProfileLocation.SetValue(DirectCast(ddProfileLocation.SelectedInt32Item.Value, LORDATIX.Profiles.eChannelType))
        End If
    End Sub
    Private Sub lnkBasisFilter_OpenLink(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.OpenLinkEventArgs) Handles lnkBasisFilter.OpenLink
        If IsLoadComplete() Then
            Utils.AddTrace(Name, "Opening basis filter dialog", String.Empty)
            Dim frmFilt As New frmFilter
            Dim w_origval As String
            ' A bound of 4 gives five slots, 0 through 4, one for each filter offered.
            Dim availableFilters(4) As LORDATIX.WavelengthFilterType.eWavelengthFilterType
            availableFilters(0) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.None
            availableFilters(1) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.IRI
            availableFilters(2) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
            availableFilters(3) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass
            availableFilters(4) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass

            ucProfiles.SelectionFilters = availableFilters
            ' The string form is captured before the dialog opens. After the dialog closes it is
            ' compared again, so the link text is rewritten only when the filter's string form
            ' differs.
            w_origval = w_apsData.BasisFilter.ToString
            frmFilt.ShowDialog(ParentForm, w_apsData.BasisFilter, availableFilters)
            frmFilt.Dispose()
            If w_origval <> w_apsData.BasisFilter.ToString Then
                lnkBasisFilter.Text = w_apsData.BasisFilter.ToString()
            End If
        End If
    End Sub
    Private Sub lnkCompFilter_OpenLink(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.OpenLinkEventArgs) Handles lnkCompFilter.OpenLink
        If IsLoadComplete() Then
            Utils.AddTrace(Name, "Opening comp filter dialog", String.Empty)
            Dim frmFilt As New frmFilter
            Dim w_origval As String
            Dim availableFilters(4) As LORDATIX.WavelengthFilterType.eWavelengthFilterType
            availableFilters(0) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.None
            availableFilters(1) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.IRI
            availableFilters(2) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
            availableFilters(3) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass
            availableFilters(4) = LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass

            ucProfiles.SelectionFilters = availableFilters
            ' The same before-and-after comparison as the basis filter, applied to the comparison
            ' filter.
            w_origval = w_apsData.CompFilter.ToString
            frmFilt.ShowDialog(ParentForm, w_apsData.CompFilter, availableFilters)
            frmFilt.Dispose()
            If w_origval <> w_apsData.CompFilter.ToString Then
                lnkCompFilter.Text = w_apsData.CompFilter.ToString()
            End If
        End If
    End Sub
    ''' <summary>
    ''' EditValue is applied only when it is numeric; empty or incomplete values are ignored.
    ''' </summary>
    Private Sub txtMaxOffset_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxOffset.EditValueChanged
        If IsLoadComplete() Then
            Utils.AddTrace(Name, "Input changed: '{0}'", txtMaxOffset.Text)
            Dim w_val As Single
            ' A null EditValue converts to an empty string and a partly typed number fails to
            ' parse. In both cases the stored maximum offset keeps its previous value.
            If Single.TryParse(Convert.ToString(txtMaxOffset.EditValue), w_val) Then
                w_apsData.MaximumOffset.SetValue(w_val)
            End If
        End If
    End Sub

    Private Sub ucProfiles_SelectionAdded(ByVal record As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        If IsLoadComplete() Then
            If record.ProfileSelected Then
                ' Only records that end up selected are added to the analysis; a deselected record
                ' still reaches the result clearing below.
                w_apsData.AddSelection(record.FileKey)
                'If this is the first profile selected, It is the Basis
                If w_apsData.SelectedProfiles.Count = 1 Then
                    record.Basis = True
                    w_apsData.SelectedProfiles(0).IsReference.SetValue(True)
                End If
            End If
            'Every time the selection changes we need to clear the results.
            w_apsData.ClearResults(False)
        End If
    End Sub

    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If IsLoadComplete() Then
            'Every time the selection changes we need to clear the results.
            w_apsData.ClearResults(False)
        End If
    End Sub


#End Region

    Friend Overrides Sub Initialize(ByVal ribbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        ' Reference state is forced before any profiles load, and the three channel choices are
        ' added here so UpdateData can later select one by its enum value.
        ucProfiles.ForceReferenceState(True)
        ddProfileLocation.AddItem(LORDATIX.Profiles.ProfileLocation.ToString(LORDATIX.Profiles.eChannelType.Left), LORDATIX.Profiles.eChannelType.Left)
        ddProfileLocation.AddItem(LORDATIX.Profiles.ProfileLocation.ToString(LORDATIX.Profiles.eChannelType.Center), LORDATIX.Profiles.eChannelType.Center)
        ddProfileLocation.AddItem(LORDATIX.Profiles.ProfileLocation.ToString(LORDATIX.Profiles.eChannelType.Right), LORDATIX.Profiles.eChannelType.Right)
    End Sub

    ''' <summary>
    ''' Selection events raised while the list reloads are ignored, so they neither add duplicates
    ''' nor clear results. Load complete is restored to the state it had before.
    ''' </summary>
    Private Sub LoadProfiles()
        ' The caller's state is saved because UpdateData calls this while loading is already
        ' switched off. Restoring the saved state, rather than setting it to true, keeps it off
        ' until UpdateData finishes.
        Dim w_wasComplete As Boolean = IsLoadComplete()
        SetLoadComplete(False)
        ucProfiles.PickBasis = True
        ' The list shows the analysis's own selection collection, so reloading reflects what was
        ' stored earlier.
        ucProfiles.SelectedProfiles = w_apsData.SelectedProfiles
        ucProfiles.LoadProfiles(False, True, True, False, False)
        SetLoadComplete(w_wasComplete)
    End Sub

    Friend Overrides Sub ClearData()
        ucProfiles.ClearData()
        ' After this, UpdateLanguage skips the analysis-dependent text until UpdateData runs
        ' again.
        w_apsData = Nothing
    End Sub

    Friend Overrides Sub UpdateData()
        ' Loading is switched off first, so setting the text box and dropdown below does not
        ' trigger handlers that write into the analysis.
        SetLoadComplete(False)

        w_apsData = DirectCast(Application.Project.Analyses.Item(AnalysisType.eAnalysisType.APS), Common.Analyses.APS.Analysis)
        LoadProfiles()

        ' The mask's decimal count follows the value's display format; with two digits it becomes
        ' "n2?". The invariant culture keeps the digit count free of locale formatting.
        txtMaxOffset.Properties.Mask.EditMask = "n" + w_apsData.MaximumOffset.DisplayFormat.NumberDecimalDigits.ToString(Globalization.CultureInfo.InvariantCulture) + "?"
        txtMaxOffset.EditValue = w_apsData.MaximumOffset.ToString
        ddProfileLocation.SetCurrentItem(w_apsData.ProfileLocation.GetValue)
        SetLoadComplete(True)
        ' Called last, once the analysis is loaded, so the filter links and the offset label with
        ' its unit get their values.
        UpdateLanguage()
    End Sub

    Friend Overrides Sub UpdateLanguage()
        ucProfiles.UpdateLanguage()
        lblProfileLocation.Text = My.Resources.Strings.ProfileLocation
        lblBasisFilter.Text = My.Resources.Strings.BasisFilter
        lblCompFilter.Text = My.Resources.Strings.ComparisonFilter

        ' Labels that do not depend on the analysis still update while no analysis is loaded.
        If Not w_apsData Is Nothing Then
            lnkBasisFilter.Text = w_apsData.BasisFilter.ToString()
            lnkCompFilter.Text = w_apsData.CompFilter.ToString()
            lblMaxOffset.Text = My.Resources.Strings.MaximumOffset & w_apsData.MaximumOffset.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
        End If
        ' Accessibility names copy the label text, so they must be set after the labels above.
        txtMaxOffset.AccessibilityObject.Name = lblMaxOffset.Text
        ddProfileLocation.AccessibilityObject.Name = lblProfileLocation.Text
    End Sub

End Class
End Namespace
