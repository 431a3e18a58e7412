' Shows and edits the settings of the project's automated faulting analysis. UpdateData fetches
' that analysis and fills the profile selector, the method dropdown, three numeric editors and two
' checkboxes, then refreshes the labels. Each change handler logs a trace and writes the new value
' back to the analysis, but only while Loaded is True. Because of this, the filling done with
' Loaded set to False neither writes back nor logs. Any change to the profile selection clears the
' joints and faulting results.
Imports ZaldaTix.Common.Analyses
Imports ZaldaTix.Common
Imports System.Globalization
Imports LORDATIX


Namespace ZaldaTix.WinForms
Friend NotInheritable Class ucAFMInputs
    Inherits IContentControl

    ''' <summary>
    ''' The analysis being edited. UpdateData sets it and ClearData sets it to Nothing, and the
    ''' handlers use it only when Loaded is True.
    ''' </summary>
    Private dAFM As AFM.Analysis

    Friend Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The dropdown item holds the enum as an Int32, so it is cast back to the enum before it is
    ''' stored.
    ''' </summary>
    Private Sub ddMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddMethod.SelectedIndexChanged
        If Me.Loaded Then
            Utils.AddTrace(Me.Name, CuAFMInputs_JointingMethodChanged, ddMethod.SelectedInt32Item.Text)
            dAFM.JointIDMethod.SetValue(CType(ddMethod.SelectedInt32Item.Value, AFM.JointIDMethod.eJointIDMethod))
        End If
    End Sub

    Private Sub txtJointSpacing_EditValueChanged(sender As Object, e As EventArgs) Handles txtJointSpacing.EditValueChanged
        If Me.Loaded Then
            Utils.AddTrace(Me.Name, CuAFMInputs_JointSpacingChanged, txtJointSpacing.Text)
            ' GetSingle reads the masked editor text as a Single for the setting.
            dAFM.JointSpacing.SetValue(txtJointSpacing.GetSingle)
        End If
    End Sub

    Private Sub txtSegmentLength_EditValueChanged(sender As Object, e As EventArgs) Handles txtSegmentLength.EditValueChanged
        If Me.Loaded Then
            Utils.AddTrace(Me.Name, CuAFMInputs_SegmentLengthChanged, txtSegmentLength.Text)
            dAFM.SegmentLength.SetValue(txtSegmentLength.GetSingle)
        End If
    End Sub

    Private Sub txtJointWindow_EditValueChanged(sender As Object, e As EventArgs) Handles txtJointWindow.EditValueChanged
        If Me.Loaded Then
            Utils.AddTrace(Me.Name, CuAFMInputs_JointWindowChanged, txtJointWindow.Text)
            dAFM.JointWindow.SetValue(txtJointWindow.GetSingle)
        End If
    End Sub

    Private Sub chkSkewedJoints_CheckedChanged(sender As Object, e As EventArgs) Handles chkSkewedJoints.CheckedChanged
        If Me.Loaded Then
            Utils.AddTrace(Me.Name, CuAFMInputs_SkewedJointsChanged, chkSkewedJoints.Checked.ToString())
            dAFM.UseSkewedJoints.SetValue(chkSkewedJoints.Checked)
        End If
    End Sub

    Private Sub chkIncludeCracks_CheckedChanged(sender As Object, e As EventArgs) Handles chkIncludeCracks.CheckedChanged
        If Me.Loaded Then
            Utils.AddTrace(Me.Name, CuAFMInputs_IncludedCracksChanged, chkIncludeCracks.Checked.ToString())
            dAFM.IncludeCracks.SetValue(chkIncludeCracks.Checked)
        End If
    End Sub

    ''' <summary>
    ''' A checked record adds the project file with that key, and an unchecked record removes it by
    ''' key. In both cases the joint and faulting results are cleared, because they were computed
    ''' for the old profile set.
    ''' </summary>
    Private Sub ucProfiles_SelectionAdded(ProfileRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
        If Me.Loaded Then
            If ProfileRecord.ProfileSelected Then
                dAFM.AddSelection(Project.Files(ProfileRecord.FileKey))
            Else
                dAFM.SelectedProfiles.Remove(ProfileRecord.FileKey)
            End If
            dAFM.ClearJointsAnalysis()
            dAFM.ClearFaultingAnalysis()
        End If
    End Sub

    ''' <summary>
    ''' Other selection changes also invalidate the computed results, so both are cleared.
    ''' </summary>
    Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
        If Me.Loaded Then
            dAFM.ClearJointsAnalysis()
            dAFM.ClearFaultingAnalysis()
        End If
    End Sub

    Friend Overrides Sub Initialize(ByVal ribbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        ' Each item shows the method's display string and stores its enum value, which
        ' ddMethod_SelectedIndexChanged and UpdateData convert to and from Int32.
        ddMethod.AddItem(AFM.JointIDMethod.ToString(AFM.JointIDMethod.eJointIDMethod.SMK), AFM.JointIDMethod.eJointIDMethod.SMK)
        ddMethod.AddItem(AFM.JointIDMethod.ToString(AFM.JointIDMethod.eJointIDMethod.MSDot), AFM.JointIDMethod.eJointIDMethod.MSDot)
        ddMethod.AddItem(AFM.JointIDMethod.ToString(AFM.JointIDMethod.eJointIDMethod.Pattern), AFM.JointIDMethod.eJointIDMethod.Pattern)
    End Sub

    Private Sub LoadProfiles()
        ' Loaded is saved and restored rather than set to True, so a caller such as UpdateData
        ' that cleared it keeps it cleared. Selection events raised while the profiles load then
        ' leave dAFM untouched.
        Dim wasLoaded As Boolean = Loaded
        Loaded = False
        ucProfiles.SelectedProfiles = dAFM.SelectedProfiles
        ucProfiles.AllowChangeSelection = True
        ucProfiles.AllowAddFiles = True
        ucProfiles.LoadProfiles(False, False, True, False, False)
        Loaded = wasLoaded
    End Sub

    Friend Overrides Sub ClearData()
        ucProfiles.ClearData()
        dAFM = Nothing
    End Sub

    Friend Overrides Sub UpdateData()
        ' Setting Loaded to False first stops the assignments below from firing the handlers.
        Loaded = False
        dAFM = Project.Analyses(AnalysisType.eAnalysisType.AutomatedFaulting)

        LoadProfiles()

        ' CInt matches the Int32 values stored in the dropdown items.
        ddMethod.SetCurrentItem(CInt(dAFM.JointIDMethod.GetValue()))


        ' The mask is built as prefix, digit count and suffix. A setting with 2 decimal digits
        ' gives c_NumberMask & "2" & c_NumberEndMask, and the invariant culture keeps the digit
        ' text the same in every locale.
        Me.txtJointSpacing.Properties.Mask.EditMask = c_NumberMask & dAFM.JointSpacing.DisplayFormat.NumberDecimalDigits.ToString(CultureInfo.InvariantCulture) & c_NumberEndMask
        Me.txtJointSpacing.EditValue = dAFM.JointSpacing.ToString

        Me.txtJointWindow.Properties.Mask.EditMask = c_NumberMask & dAFM.JointWindow.DisplayFormat.NumberDecimalDigits.ToString(CultureInfo.InvariantCulture) & c_NumberEndMask
        Me.txtJointWindow.EditValue = dAFM.JointWindow.ToString

        Me.txtSegmentLength.Properties.Mask.EditMask = c_NumberMask & dAFM.SegmentLength.DisplayFormat.NumberDecimalDigits.ToString(CultureInfo.InvariantCulture) & c_NumberEndMask
        Me.txtSegmentLength.EditValue = dAFM.SegmentLength.ToString

        Me.chkIncludeCracks.Checked = dAFM.IncludeCracks.GetValue()
        Me.chkSkewedJoints.Checked = dAFM.UseSkewedJoints.GetValue()
        ' Loaded is turned on only after every control holds the analysis values, so later edits
        ' come from the user.
        Loaded = True

        ' This runs after dAFM is set, so the labels gain their unit suffixes.
        Me.UpdateLanguage()
    End Sub

    Friend Overrides Sub UpdateLanguage()
        ucProfiles.UpdateLanguage()
        lblJointSpacing.Text = My.Resources.Strings.NominalJointSpacing
        lblJointWindow.Text = My.Resources.Strings.JointWindow
        lblSegmentLength.Text = My.Resources.Strings.SegmentLength
        lblMethod.Text = My.Resources.Strings.JointIDMethod
        chkIncludeCracks.Text = My.Resources.Strings.IncludeCracks
        chkSkewedJoints.Text = My.Resources.Strings.SkewedJoints
        ' Unit suffixes are added only when an analysis is loaded. After ClearData the labels show
        ' the bare resource text.
        If dAFM IsNot Nothing Then
            lblJointSpacing.Text &= dAFM.JointSpacing.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            lblSegmentLength.Text &= dAFM.SegmentLength.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
            lblJointWindow.Text &= dAFM.JointWindow.Unit.ToString(eUnitFormat.ShortNameSpaceAndParantheses)
        End If

        ' The accessible names are copied after the units are appended, so they match the visible
        ' labels.
        txtJointSpacing.AccessibilityObject.Name = lblJointSpacing.Text
        txtSegmentLength.AccessibilityObject.Name = lblSegmentLength.Text
        txtJointWindow.AccessibilityObject.Name = lblJointWindow.Text
        ddMethod.AccessibilityObject.Name = lblMethod.Text

    End Sub
End Class
End Namespace
