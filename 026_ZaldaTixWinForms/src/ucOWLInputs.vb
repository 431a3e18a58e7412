' Edits the OWL analysis settings of the current project: site type, bridging filter, comparison
' display and filter, shrouding distance and profile selection. UpdateData fetches the analysis
' from the project and pushes its values into the controls while event handling is off, then
' LoadProfiles and LoadComparison fill the selector and comparison widgets and UpdateLanguage sets
' the captions. After that, each control event writes its new value back into the shared analysis
' field. Changing the comparison filter or the profile selection clears both the BG and AG
' analyses.
Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucOWLInputs
    Inherits IContentControl

    ''' <summary>
    ''' Set by UpdateData and cleared by ClearData; the handlers use it without a null check, so
    ''' UpdateData must have run first.
    ''' </summary>
    Private ofOWLAnalysis As Common.Analyses.OWL.Analysis

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Control events"

    Private Sub chkUseBridging_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkUseBridging.CheckedChanged
        ' Skips the write-back while UpdateData or a Load method is setting control values, so
        ' loading never echoes back into the analysis.
        If Not IsHandlingEvents() Then Return

        Utils.AddTrace(GetType(ucOWLInputs).Name, "chkUseBridging_CheckedChanged", chkUseBridging.Checked.ToString())

        ofOWLAnalysis.UseBridgingFilter.SetValue(chkUseBridging.Checked)
    End Sub

    Private Sub chkShowComparison_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkShowComparison.CheckedChanged
        If Not IsHandlingEvents() Then Return

        Utils.AddTrace(GetType(ucOWLInputs).Name, "chkShowComparison_CheckedChanged", chkShowComparison.Checked.ToString())

        ofOWLAnalysis.ShowComparison.SetValue(chkShowComparison.Checked)

        ' Refreshes the filter label and link so that their enabled state follows the new flag.
        LoadComparison()
    End Sub


    Private Sub lnkComparisonFilter_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkComparisonFilter.LinkClicked
        If Not IsHandlingEvents() Then Return

        Dim ofFilter As New frmFilter

        ' The dialog is offered only these seven filter types.
        Dim filters() As LORDATIX.WavelengthFilterType.eWavelengthFilterType = { _
        LORDATIX.WavelengthFilterType.eWavelengthFilterType.None, _
        LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass, _
        LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass, _
        LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass, _
        LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass, _
        LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageHighpass, _
        LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageBandpass}

        ' The text is taken before the dialog opens. A change is detected by comparing the text of
        ' ComparisonFilter before and after the dialog.
        Dim sOriginalFilter As String = ofOWLAnalysis.ComparisonFilter.ToString()

        Utils.AddTrace(GetType(ucOWLInputs).Name, "lnkComparisonFilter_LinkClicked", sOriginalFilter)

        ofFilter.ShowDialog(ParentForm, ofOWLAnalysis.ComparisonFilter, filters)
        ofFilter.Dispose()

        ' Only when the text differs are the link caption updated and both stored analyses
        ' cleared, so cancelling or choosing the same filter keeps existing results.
        If sOriginalFilter <> ofOWLAnalysis.ComparisonFilter.ToString() Then
            lnkComparisonFilter.Text = ofOWLAnalysis.ComparisonFilter.ToString()
            ofOWLAnalysis.ClearBGAnalysis()
            ofOWLAnalysis.ClearAGAnalysis()
        End If
    End Sub


    Private Sub rgSiteType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rgSiteType.SelectedIndexChanged
        If Not IsHandlingEvents() Then Return

        ' The cast works because Initialize gave the two radio items eSiteType values.
        Dim ofNewType As Common.Analyses.OWL.SiteType.eSiteType = DirectCast(rgSiteType.EditValue, Common.Analyses.OWL.SiteType.eSiteType)

        Utils.AddTrace(GetType(ucOWLInputs).Name, "rgSiteType_SelectedIndexChanged", Common.Analyses.OWL.SiteType.ToString(ofNewType))

        ofOWLAnalysis.SiteType.SetValue(ofNewType)
    End Sub


    Private Sub txtShrouding_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtShrouding.EditValueChanged
        If Not IsHandlingEvents() Then Return

        Utils.AddTrace(GetType(ucOWLInputs).Name, "txtShrouding_EditValueChanged", txtShrouding.Text)

        ' The mask set in UpdateData limits the text to digits with at most one dot, so "12.5" is
        ' stored as 12.5.
        ofOWLAnalysis.ShroudingDistance.SetValue(CSng(txtShrouding.Text))
    End Sub

#End Region

#Region "Profile Selector"

    Private Sub ucProfiles_SelectionAdded(ByVal e As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        If Not IsHandlingEvents() Then Return

        ' A ticked profile is added with its file and profile keys; an unticked one is removed by
        ' its file key alone.
        If e.ProfileSelected = True Then
            ofOWLAnalysis.AddSelection(e.FileKey, e.ProfileKey)
        Else
            ofOWLAnalysis.SelectedProfiles.Remove(e.FileKey)
        End If

        ' Any change to the selection invalidates results computed from the old selection.
        ofOWLAnalysis.ClearBGAnalysis()
        ofOWLAnalysis.ClearAGAnalysis()
    End Sub

    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If Not IsHandlingEvents() Then Return

        ofOWLAnalysis.ClearBGAnalysis()
        ofOWLAnalysis.ClearAGAnalysis()
    End Sub

    Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged
        If Not IsHandlingEvents() Then Return
    End Sub

#End Region

#Region "Methods"

    Friend Overrides Sub Initialize(ByVal e As DevExpress.XtraBars.Ribbon.RibbonControl)
        ' Binding the enum values to the items lets UpdateData assign SiteType directly to
        ' EditValue and lets the handler cast EditValue back.
        rgSiteType.Properties.Items(0).Value = Common.Analyses.OWL.SiteType.eSiteType.Type1
        rgSiteType.Properties.Items(1).Value = Common.Analyses.OWL.SiteType.eSiteType.Type2
    End Sub

    Private Sub LoadComparison()
        ' Turned off so the enabled and text changes below raise no handlers, and turned back on
        ' at the end. This also happens when UpdateData is the caller.
        SetHandlingEvents(False)

        lblComparisonFilter.Enabled = ofOWLAnalysis.ShowComparison.GetValue()
        lnkComparisonFilter.Enabled = ofOWLAnalysis.ShowComparison.GetValue()
        lnkComparisonFilter.Text = ofOWLAnalysis.ComparisonFilter.ToString()

        SetHandlingEvents(True)
    End Sub

    Private Sub LoadProfiles()
        SetHandlingEvents(False)

        ' Assigned before LoadProfiles runs, so the list is built with the analysis's existing
        ' selection.
        ucProfiles.SelectedProfiles = ofOWLAnalysis.SelectedProfiles
        ucProfiles.IsReferenceProfilesAvailable = False
        ucProfiles.LoadProfiles(True, False, True, False, False)

        SetHandlingEvents(True)
    End Sub

#End Region

#Region "IContentControl Methods"

    ''' <summary>
    ''' Afterwards the control holds no analysis until UpdateData runs again.
    ''' </summary>
    Friend Overrides Sub ClearData()
        ucProfiles.ClearData()
        ofOWLAnalysis = Nothing
    End Sub

    Friend Overrides Sub UpdateData()
        SetHandlingEvents(False)

        ' Fetched fresh from the project's analyses by OWL type on every update.
        ofOWLAnalysis = CType(Common.Application.Project.Analyses(Common.AnalysisType.eAnalysisType.OWL), Common.Analyses.OWL.Analysis)

        rgSiteType.EditValue = ofOWLAnalysis.SiteType.GetValue()
        chkUseBridging.Checked = ofOWLAnalysis.UseBridgingFilter.GetValue()
        chkShowComparison.Checked = ofOWLAnalysis.ShowComparison.GetValue()
        txtShrouding.Properties.Mask.EditMask = "[0-9]*[.]{0,1}[0-9]*"

        txtShrouding.Text = ofOWLAnalysis.ShroudingDistance.ToString()

        LoadProfiles()

        LoadComparison()

        SetHandlingEvents(True)

        ' Runs last because it appends the shrouding unit, which needs ofOWLAnalysis to be set.
        UpdateLanguage()
    End Sub

    Friend Overrides Sub UpdateLanguage()
        ucProfiles.UpdateLanguage()

        chkShowComparison.Text = My.Resources.Strings.ShowComparison
        chkUseBridging.Text = My.Resources.Strings.UseBridgingFilter
        lblComparisonFilter.Text = My.Resources.Strings.ComparisonFilter
        rgSiteType.Properties.Items(0).Description = "Waveguide (thick-plate)"
        rgSiteType.Properties.Items(1).Description = "Coated (thick-plate) or Thin-coated"
        lblShrouding.Text = My.Resources.Strings.ShroudingDistance
        lblSiteType.Text = "Site Type:"

        ' With no analysis loaded, the label keeps only the base text; otherwise the distance unit
        ' is appended in its short, parenthesised form.
        If ofOWLAnalysis IsNot Nothing Then
            lblShrouding.Text = lblShrouding.Text & ofOWLAnalysis.ShroudingDistance.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
        End If

        'Accessibility
        txtShrouding.AccessibilityObject.Name = lblShrouding.Text
    End Sub

#End Region

End Class
End Namespace
