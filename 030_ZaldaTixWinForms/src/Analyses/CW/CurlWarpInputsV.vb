' Binds a profile selector, five text boxes and a check box to a curl-warp view model. Edits flow
' one way through handlers attached in the constructor, and UpdateData pushes view model values
' back into the controls. The Ready flag stops selector events raised during loading from changing
' the view model's selection. ViewModel must be assigned before UpdateData runs; ClearData sets it
' back to Nothing.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Windows.Forms
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Resources
Imports LORDATIX.Profiles

Namespace Analyses.CW

    Partial Friend NotInheritable Class CurlWarpInputsV
        Inherits IContentControl

#Region "Event Handlers"

        ''' <summary>
        ''' Ticking a profile adds its file key paired with that file's default section key in the
        ''' current project. Unticking removes the file key. Events that arrive while Ready is False
        ''' are ignored.
        ''' </summary>
        Private Sub Profiles_SelectionAdded(ByVal aoRecord As ProfileSelectorRecord)
            If Me.Ready Then
                If aoRecord.ProfileSelected Then
                    Me.ViewModel.AddSelection(aoRecord.FileKey, ucProfiles.CurrentProject.Files(aoRecord.FileKey).DefaultSectionKey.GetValue)
                Else
                    Me.ViewModel.RemoveSelection(aoRecord.FileKey)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The raw text is passed unchanged on every keystroke, with no parsing here. These text
        ''' handlers do not check Ready, so the Text assignments in UpdateData also write the same
        ''' values back into the view model.
        ''' </summary>
        Private Sub txtJointWindow_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.ViewModel.JointWindow = Me.txtJointWindow.Text
        End Sub

        Private Sub txtKValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.ViewModel.KValue = Me.txtKValue.Text
        End Sub

        Private Sub txtModulus_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.ViewModel.PccModulus = Me.txtModulus.Text
        End Sub

        Private Sub txtRatio_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.ViewModel.PccPoissonsRatio = Me.txtRatio.Text
        End Sub

        Private Sub txtThickness_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.ViewModel.PccThickness = Me.txtThickness.Text
        End Sub

        Private Sub chkIncludeJointsInLeaveOuts_CheckedChanged(sender As Object, e As EventArgs)
            Me.ViewModel.IncludeJointsInLeaveOuts = Me.chkIncludeJointsInLeaveOuts.Checked
        End Sub

#End Region

#Region "Properties"
        Public Property ViewModel As CurlWarpInputsVM

#End Region

#Region "Methods"

        ''' <summary>
        ''' Handlers are attached after InitializeComponent so that every control they refer to
        ''' already exists.
        ''' </summary>
        Friend Sub New()
            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            AddHandler txtJointWindow.TextChanged, AddressOf txtJointWindow_TextChanged
            AddHandler txtKValue.TextChanged, AddressOf txtKValue_TextChanged
            AddHandler txtModulus.TextChanged, AddressOf txtModulus_TextChanged
            AddHandler txtRatio.TextChanged, AddressOf txtRatio_TextChanged
            AddHandler txtThickness.TextChanged, AddressOf txtThickness_TextChanged
            AddHandler ucProfiles.SelectionAdded, AddressOf Profiles_SelectionAdded
            AddHandler chkIncludeJointsInLeaveOuts.CheckedChanged, AddressOf chkIncludeJointsInLeaveOuts_CheckedChanged
        End Sub

        ''' <summary>
        ''' Ready stays False while the selector is refilled, so its SelectionAdded events leave the
        ''' view model alone. It ends by setting Ready to True, even when UpdateData called it.
        ''' </summary>
        Private Sub LoadProfiles()
            Ready = False
            Me.ucProfiles.Selections = Me.ViewModel.Model.SelectedProfiles
            Me.ucProfiles.ShowAvailable = Me.ViewModel.ProfileSelector.ShowAvailable
            Me.ucProfiles.LoadProfiles(Me.ViewModel.ProfileSelector.ShowProfiles, Me.ViewModel.ProfileSelector.ShowBasis, Me.ViewModel.ProfileSelector.ShowSection, Me.ViewModel.ProfileSelector.ShowRun, Me.ViewModel.ProfileSelector.ShowFilter)
            Me.ucProfiles.ShowInterval = Me.ViewModel.ProfileSelector.ShowInterval
            Ready = True
        End Sub

        ''' <summary>
        ''' After this call UpdateData cannot run until a new ViewModel is assigned, because it
        ''' reads ViewModel members directly.
        ''' </summary>
        Public Overrides Sub ClearData()
            ViewModel = Nothing
            Me.ucProfiles.ClearData()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)

            ' Bounds are in this control's coordinates, which match e.Graphics. Inflating by one
            ' pixel places the border just outside the panel. For example, a panel at (10,10)
            ' sized 100x50 gives a border at (9,9) sized 102x52.
            Dim R As Rectangle = Me.pnlInputs.Bounds
            R.Inflate(1, 1)
            ControlPaint.DrawBorder(e.Graphics, R, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub

        Public Overrides Sub UpdateData()
            Ready = False
            ' The project is set first because LoadProfiles fills the selector from it, and the
            ' selection handler looks up files in CurrentProject.
            Me.ucProfiles.CurrentProject = Workspace.Project
            LoadProfiles()
            Me.txtJointWindow.Text = Me.ViewModel.JointWindow
            Me.txtKValue.Text = Me.ViewModel.KValue
            Me.txtModulus.Text = Me.ViewModel.PccModulus
            Me.txtRatio.Text = Me.ViewModel.PccPoissonsRatio
            Me.txtThickness.Text = Me.ViewModel.PccThickness
            Me.chkIncludeJointsInLeaveOuts.Checked = Me.ViewModel.IncludeJointsInLeaveOuts
            Ready = True
            UpdateLanguage()
            Me.ucProfiles.UpdateLanguage()
            ' Each text box's accessible name repeats its label text, so screen readers announce
            ' the same caption that is shown on screen.
            Me.lblJointWindow.Text = Me.ViewModel.JointWindowLabel
            Me.txtJointWindow.AccessibilityObject.Name = Me.ViewModel.JointWindowLabel
            Me.lblKValue.Text = Me.ViewModel.KValueLabel
            Me.txtKValue.AccessibilityObject.Name = Me.ViewModel.KValueLabel
            Me.lblModulus.Text = Me.ViewModel.PccModulusLabel
            Me.txtModulus.AccessibilityObject.Name = Me.ViewModel.PccModulusLabel
            Me.lblRatio.Text = Me.ViewModel.PccPoissonsRatioLabel
            Me.txtRatio.AccessibilityObject.Name = Me.ViewModel.PccPoissonsRatioLabel
            Me.lblThickness.Text = Me.ViewModel.PccThicknessLabel
            Me.txtThickness.AccessibilityObject.Name = Me.ViewModel.PccThicknessLabel
            Me.chkIncludeJointsInLeaveOuts.Text = Me.ViewModel.IncludeJointsInLeaveOutsLabel
        End Sub

#End Region

    End Class

End Namespace
