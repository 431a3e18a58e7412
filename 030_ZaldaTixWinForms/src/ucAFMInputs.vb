' Binds this control to the project's automated-faulting analysis. UpdateData fetches the analysis
' from the workspace, loads its profile selections into the profile selector, sets input masks and
' values from the analysis settings, then refreshes the captions. Edit and check events write
' values straight back into the analysis, and profile selection events add or remove profiles and
' clear the analysis's faulting results. The Ready flag is lowered while loading, so that values
' set by code are not written back into the analysis.
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.AFM
Imports LORDATIX.Units

Friend NotInheritable Class ucAFMInputs

#Region "Member Variables"
    ''' <summary>
    ''' Set by UpdateData and released by ClearData; each event handler reaches it only after the
    ''' Ready check.
    ''' </summary>
    Private moAnalysis As ZaldaTix.Common.Analyses.AFM.Analysis = Nothing
#End Region

#Region "User Interface Events"
    Private Sub txtSegmentLength_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSegmentLength.EditValueChanged
        If Not Ready Then Exit Sub
        moAnalysis.SegmentLength.SetValue(txtSegmentLength.GetSingle)
    End Sub

    Private Sub txtJointWindow_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtJointWindow.EditValueChanged
        If Not Ready Then Exit Sub
        moAnalysis.JointWindow.SetValue(txtJointWindow.GetSingle)

    End Sub

    Private Sub chkIncludeCracks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not Ready Then Exit Sub
        moAnalysis.IncludeCracks.SetValue(chkIncludeCracks.Checked)
    End Sub

    Private Sub chkIncludeJointsInLeaveOuts_CheckedChanged(sender As Object, e As EventArgs)
        If Not Ready Then Exit Sub
        moAnalysis.IncludeJointsInLeaveOuts.SetValue(chkIncludeJointsInLeaveOuts.Checked)
    End Sub

    Private Sub ucProfiles_SelectionAdded(ByVal aoRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        If Not Ready Then Exit Sub

        ' A selected profile is added by looking up its file in the project; a deselected one is
        ' removed from the selection by its file key.
        If aoRecord.ProfileSelected Then
            moAnalysis.AddSelection(Workspace.Project.Files(aoRecord.FileKey))
        Else
            moAnalysis.SelectedProfiles.Remove(aoRecord.FileKey)
        End If

        ' Any change to the profile set makes earlier faulting results stale, so they are cleared.
        moAnalysis.ClearFaultingAnalysis()
    End Sub

    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If Not Ready Then Exit Sub

        moAnalysis.ClearFaultingAnalysis()
    End Sub

#End Region

#Region "Overrides"
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        AddHandler chkIncludeCracks.CheckedChanged, AddressOf chkIncludeCracks_CheckedChanged
        AddHandler chkIncludeJointsInLeaveOuts.CheckedChanged, AddressOf chkIncludeJointsInLeaveOuts_CheckedChanged
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim bounds As Drawing.Rectangle = pnlInputs.Bounds
        ' Grows the rectangle by one pixel on every side, so the border is drawn just outside the
        ' panel instead of over its edge.
        bounds.Inflate(1, 1)
        ControlPaint.DrawBorder(e.Graphics, bounds, Drawing.SystemColors.ControlDark, ButtonBorderStyle.Solid)
    End Sub

#End Region

#Region "Procedures"
    Private Sub LoadProfiles()
        ' Lowered so that selection events raised by the selector while it loads are ignored.
        Me.Ready = False

        ucProfiles.Selections = moAnalysis.SelectedProfiles
        ucProfiles.ShowInterval = True
        ucProfiles.ShowAvailable = True
        ucProfiles.LoadProfiles(False, False, True, False, False)

        Me.Ready = True
    End Sub

#End Region

#Region "IContentControl Implementation"
    Public Overrides Sub ClearData()
        ucProfiles.ClearData()
        moAnalysis = Nothing
    End Sub

    Public Overrides Sub UpdateData()
        Me.Ready = False

        moAnalysis = CType(Workspace.Project.Analyses(Common.eAnalysisType.AutomatedFaulting), ZaldaTix.Common.Analyses.AFM.Analysis)

        ucProfiles.CurrentProject = Workspace.Project
        Me.LoadProfiles()

        ' The mask allows up to three whole digits and an optional decimal part, capped at the
        ' analysis's display decimal count. For example, with 2 decimals "123.45" is accepted and
        ' "1234" is not.
        txtJointWindow.Properties.Mask.EditMask = "\d{1,3}(\R.\d{1," & moAnalysis.JointWindow.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & "})?"
        txtJointWindow.EditValue = moAnalysis.JointWindow.ToString()

        ' This uses the same pattern but allows up to five whole digits.
        txtSegmentLength.Properties.Mask.EditMask = "\d{1,5}(\R.\d{1," & moAnalysis.SegmentLength.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & "})?"
        txtSegmentLength.EditValue = moAnalysis.SegmentLength.ToString()

        chkIncludeCracks.Checked = moAnalysis.IncludeCracks.GetValue
        chkIncludeJointsInLeaveOuts.Checked = moAnalysis.IncludeJointsInLeaveOuts.GetValue

        ' Raised only after every control has been filled, so the assignments above do not echo
        ' back into the analysis.
        Me.Ready = True
        UpdateLanguage()
    End Sub

    Public Overrides Sub UpdateLanguage()
        ucProfiles.UpdateLanguage()

        lblJointWindow.Text = Languages.Strings.JointWindow
        lblSegmentLength.Text = Languages.Strings.SegmentLength
        chkIncludeCracks.Text = Languages.Strings.IncludeCracks
        chkIncludeJointsInLeaveOuts.Text = Languages.Strings.IncludeJointsInLeaveOuts

        ' The unit suffix is added only when an analysis is loaded, because UpdateLanguage can
        ' also run before UpdateData or after ClearData.
        If moAnalysis IsNot Nothing Then
            lblSegmentLength.Text &= moAnalysis.SegmentLength.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
            lblJointWindow.Text &= moAnalysis.JointWindow.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
        End If

        ' The edit boxes take the label text, including the unit, as their accessible names.
        txtSegmentLength.AccessibilityObject.Name = lblSegmentLength.Text
        txtJointWindow.AccessibilityObject.Name = lblJointWindow.Text

    End Sub

#End Region

End Class
