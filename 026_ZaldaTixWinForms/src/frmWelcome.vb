' Collects first-run settings. On Load, the form fills the file-type drop-down, sets localized
' captions and loads the current values from Common.Application.Options. The browse button changes
' only the text box. Nothing is written to the options until OK, which copies each control back,
' clears FirstStart, saves the options and closes the form.
Namespace ZaldaTix.WinForms
Friend NotInheritable Class frmWelcome

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmWelcome_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' None is added first, so it heads the list. The order of these calls is the order shown
        ' in the drop-down.
        AddFileType(LORDATIX.Profiles.FileType.eFileType.None)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.Ames)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.Dipstick)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.Dynatest)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.ERD)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.KJLaw)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.PavementProfile)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.Texas)

        Me.Text = Languages.My.Resources.Strings.WelcomeTitle

        Me.lblIntroduction.Text = Languages.My.Resources.Strings.WelcomeIntro
        Me.chkMetric.Text = Languages.My.Resources.Strings.OptionMetric
        Me.chkRecordingLog.Text = Languages.My.Resources.Strings.OptionRecordingLog
        Me.lblDefaultFileType.Text = Languages.My.Resources.Strings.OptionsDefaultFileType
        ' The accessibility names reuse the label captions, so these lines must follow the label
        ' assignments.
        Me.ddDefaultFileType.AccessibilityObject.Name = Me.lblDefaultFileType.Text
        Me.lblDefaultPath.Text = Languages.My.Resources.Strings.OptionDefaultProjectPath
        Me.txtDefaultPath.AccessibilityObject.Name = Me.lblDefaultPath.Text
        Me.btnDefaultPath.Text = Languages.My.Resources.Strings.Browse
        Me.btnOK.Text = Languages.My.Resources.Strings.OK

        With Common.Application.Options
            Me.chkMetric.Checked = .UseMetric
            Me.chkRecordingLog.Checked = .UseRecordingLog
            Me.txtDefaultPath.Text = .DefaultProjectPath
            Me.ddDefaultFileType.SetCurrentItem(.DefaultFileType)
        End With
    End Sub

    Private Sub btnDefaultPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefaultPath.Click
        Using FolderDialog As New System.Windows.Forms.FolderBrowserDialog
            ' The dialog starts at the saved path, not at whatever is typed in the text box.
            FolderDialog.SelectedPath = Common.Application.Options.DefaultProjectPath
            If FolderDialog.ShowDialog = DialogResult.OK Then
                AddTrace("frmWelcome", "Browse for project path: ", FolderDialog.SelectedPath)
                Me.txtDefaultPath.Text = FolderDialog.SelectedPath
            End If
        End Using
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        AddTrace("frmWelcome", "OK")

        With Common.Application.Options
            .UseMetric = Me.chkMetric.Checked
            .UseRecordingLog = Me.chkRecordingLog.Checked
            .DefaultProjectPath = Me.txtDefaultPath.Text
            ' The text box is copied to both the default project path and DialogPath, even when it
            ' is empty.
            Common.Application.DialogPath = Me.txtDefaultPath.Text
            ' This reads back the enum value that AddFileType stored with the selected item.
            .DefaultFileType = Me.ddDefaultFileType.SelectedInt32Item.Value
        End With

        ' FirstStart is cleared before Save so that the cleared flag is saved with the other
        ' settings.
        Common.Application.Options.FirstStart = False
        Common.Application.Options.Save()

        Me.Close()
    End Sub

    Private Sub AddFileType(ByVal eft As LORDATIX.Profiles.FileType.eFileType)
        ' The caption joins the type's name and extensions with one space, and the enum value is
        ' kept as the item's data.
        Me.ddDefaultFileType.AddItem(LORDATIX.Profiles.FileType.Name(eft) & " " & LORDATIX.Profiles.FileType.Extensions(eft), eft)
    End Sub
End Class
End Namespace
