' Binds the OWL analysis settings in the current workspace project to this panel's controls, and
' writes each user edit straight back to that analysis. UpdateData fetches the analysis, pushes
' its site type, bridging, comparison and profile selections into the controls, and then applies
' the language strings. While values are being loaded, Ready is cleared so that the change
' handlers do not write them back. Changing the comparison filter or the profile selection clears
' both the BG and AG results of the analysis.
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.OWL
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports ZaldaTix.Common.Analyses
Imports LORDATIX.Profiles.C.ProfileBase

Friend NotInheritable Class ucOWLInputs
    Dim moAnalysis As ZaldaTix.Common.Analyses.OWL.Analysis

    ''' <summary>
    ''' Writes only when Ready is set, so that loading the checkbox in UpdateData does not echo the
    ''' value back.
    ''' </summary>
    Private Sub chkUseBridging_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseBridging.CheckedChanged
        If Ready Then
            moAnalysis.UseBridgingFilter.SetValue(chkUseBridging.Checked)
        End If
    End Sub

    Private Sub chkShowComparison_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowComparison.CheckedChanged
        If Ready Then
            moAnalysis.ShowComparison.SetValue(chkShowComparison.Checked)

            ' Reloads so that the filter label and link are enabled or disabled to match the new
            ' setting.
            LoadComparison()
        End If
    End Sub

    Private Sub lnkComparisonFilter_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkComparisonFilter.LinkClicked
        If Ready Then
            Dim lodlg As New frmFilter
            Dim prevComparisonFilterText As String

            ' The filter text is captured before the dialog, so cached results are cleared only
            ' when the dialog leaves a different filter.
            prevComparisonFilterText = moAnalysis.ComparisonFilter.ToString
            ' The dialog offers seven filter types, including None.
            lodlg.ShowDialog(ParentForm, moAnalysis.ComparisonFilter, New eWavelengthFilterType() {eWavelengthFilterType.None, eWavelengthFilterType.Butterworth3Lowpass, eWavelengthFilterType.Butterworth3Highpass,
                                                                                                  eWavelengthFilterType.Butterworth4Bandpass, eWavelengthFilterType.MovingAverageLowpass, eWavelengthFilterType.MovingAverageHighpass, eWavelengthFilterType.MovingAverageBandpass})
            lodlg.Dispose()

            If prevComparisonFilterText <> moAnalysis.ComparisonFilter.ToString Then
                lnkComparisonFilter.Text = moAnalysis.ComparisonFilter.ToString
                moAnalysis.ClearBGAnalysis()
                moAnalysis.ClearAGAnalysis()
            End If
        End If
    End Sub

    Private Sub rgSiteType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rgSiteType.SelectedIndexChanged
        If Ready Then
            ' EditValue holds the OwlSiteType that Initialize assigned to each radio item.
            Dim seSiteType As OwlSiteType = CType(rgSiteType.EditValue, OwlSiteType)
            moAnalysis.SiteType.SetValue(seSiteType)
        End If
    End Sub

    Private Sub ucProfiles_SelectionAdded(aoRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        If Ready Then
            ' A selected record adds its file and profile keys, and a deselected record removes
            ' the entry by file key alone.
            If aoRecord.ProfileSelected Then
                moAnalysis.AddSelection(aoRecord.FileKey, aoRecord.ProfileKey)
            Else
                moAnalysis.SelectedProfiles.Remove(aoRecord.FileKey)
            End If

            moAnalysis.ClearBGAnalysis()
            moAnalysis.ClearAGAnalysis()
        End If
    End Sub

    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If Ready Then
            moAnalysis.ClearBGAnalysis()
            moAnalysis.ClearAGAnalysis()
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim rect As Rectangle = pnlInputs.Bounds

        ' Growing the rectangle by one pixel on each side draws the border just outside the panel,
        ' not over its edge.
        rect.Inflate(1, 1)

        ControlPaint.DrawBorder(e.Graphics, rect, SystemColors.ControlDark, ButtonBorderStyle.Solid)
    End Sub

    Public Overrides Sub Initialize(aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        ' These item values must be set before UpdateData assigns EditValue, or the stored site
        ' type matches no item.
        rgSiteType.Properties.Items.Item(0).Value = OwlSiteType.Type1
        rgSiteType.Properties.Items.Item(1).Value = OwlSiteType.Type2
    End Sub

    Private Sub LoadComparison()
        ' Ready is cleared so that handlers skip writes caused by loading, and it is set again at
        ' the end.
        Ready = False

        lblComparisonFilter.Enabled = moAnalysis.ShowComparison.GetValue
        lnkComparisonFilter.Enabled = moAnalysis.ShowComparison.GetValue

        lnkComparisonFilter.Text = moAnalysis.ComparisonFilter.ToString

        Ready = True
    End Sub

    Private Sub LoadProfiles()
        Ready = False

        ' The profile selector is given the analysis's own selection collection.
        ucProfiles.Selections = moAnalysis.SelectedProfiles
        ucProfiles.ShowAvailable = False
        ucProfiles.LoadProfiles(True, False, True, False, False)

        Ready = True
    End Sub

    Public Overrides Sub ClearData()
        ucProfiles.ClearData()

        ' The analysis reference is dropped until the next UpdateData fetches it again.
        moAnalysis = Nothing
    End Sub

    Public Overrides Sub UpdateData()
        MyBase.UpdateData()

        Ready = False

        ' The analysis is looked up by type, and every control below is loaded from it.
        moAnalysis = Common.Workspace.Project.Analyses(Common.eAnalysisType.OWL)
        rgSiteType.EditValue = moAnalysis.SiteType.GetValue
        chkUseBridging.Checked = moAnalysis.UseBridgingFilter.GetValue
        chkShowComparison.Checked = moAnalysis.ShowComparison.GetValue

        ucProfiles.CurrentProject = Common.Workspace.Project

        LoadProfiles()
        LoadComparison()

        Ready = True

        UpdateLanguage()
    End Sub

    Public Overrides Sub UpdateLanguage()
        ucProfiles.UpdateLanguage()
        chkShowComparison.Text = ZaldaTix.Languages.Strings.ShowComparison
        chkUseBridging.Text = ZaldaTix.Languages.Strings.UseBridgingFilter
        lblComparisonFilter.Text = ZaldaTix.Languages.Strings.ComparisonFilter

        ' The site type captions are fixed English text, unlike the other labels, which come from
        ' the language strings.
        rgSiteType.Properties.Items.Item(0).Description = "Type I"
        rgSiteType.Properties.Items.Item(1).Description = "Type II"

        lblSiteType.Text = "Site Type"
    End Sub
End Class
