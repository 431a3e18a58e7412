' Shows a first-run welcome dialog for choosing the unit system, analytics permission, default
' file type and default project folder. On load it fills the file-type dropdown, sets localized
' captions, then copies the current Options into the controls. Browsing only changes the path text
' box, and nothing is written back until OK, which stores the control values in Options, clears
' the first-start flag, saves and closes the form.
Imports LORDATIX.Profiles
Imports ZaldaTix.Common.Workspace
Friend NotInheritable Class frmWelcome
    Private Sub frmWelcome_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The order of these calls sets the dropdown order, and each item carries the enum's
        ' integer value, which SetCurrentItem matches later in this handler.
        AddFileType(FileType.eFileType.Ames)
        AddFileType(FileType.eFileType.Dipstick)
        AddFileType(FileType.eFileType.Dynatest)
        AddFileType(FileType.eFileType.ERD)
        AddFileType(FileType.eFileType.KJLaw)
        AddFileType(FileType.eFileType.PavementProfile)
        AddFileType(FileType.eFileType.Texas)

        Text = Languages.Strings.WelcomeTitle

        lblIntroduction.Text = Languages.Strings.WelcomeIntro
        chkMetric.Text = Languages.Strings.OptionMetric
        chkAnalytics.Text = Languages.Strings.OptionAllowAnalytics
        lblDefaultFileType.Text = Languages.Strings.OptionsDefaultFileType
        ' Accessible names copy the label captions, so they must be set after the labels are
        ' localized.
        ddDefaultFileType.AccessibilityObject.Name = lblDefaultFileType.Text
        lblDefaultPath.Text = Languages.Strings.OptionDefaultProjectPath
        txtDefaultPath.AccessibilityObject.Name = lblDefaultPath.Text
        btnDefaultPath.Text = Languages.Strings.Browse
        btnOK.Text = Languages.Strings.OK

        chkAnalytics.Checked = Options.AllowAnalytics
        chkMetric.Checked = Options.UseMetric
        txtDefaultPath.Text = Options.DefaultProjectPath
        ddDefaultFileType.SetCurrentItem(CInt(Options.DefaultFileType))
    End Sub

    Private Sub frmWelcome_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Draws a separator along the intro label's bottom edge, inset 4 pixels at each end, so a
        ' label spanning x 10 to 300 gets a line from 14 to 296.
        e.Graphics.DrawLine(SystemPens.ControlDark, lblIntroduction.Left + 4, lblIntroduction.Bottom, lblIntroduction.Right - 4, lblIntroduction.Bottom)
    End Sub

    Private Sub btnDefaultPath_Click(sender As Object, e As EventArgs) Handles btnDefaultPath.Click
        Using oDlg = New System.Windows.Forms.FolderBrowserDialog
            ' The dialog opens at the saved default path, not at whatever is currently typed in
            ' the text box.
            oDlg.SelectedPath = Options.DefaultProjectPath
            If oDlg.ShowDialog = DialogResult.OK Then
                txtDefaultPath.Text = oDlg.SelectedPath
            End If
        End Using
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        DialogPath = txtDefaultPath.Text

        Options.UseMetric = chkMetric.Checked
        Options.AllowAnalytics = chkAnalytics.Checked
        Options.DefaultProjectPath = txtDefaultPath.Text
        ' The integer stored with the selected item is cast back to the enum.
        Options.DefaultFileType = CType(ddDefaultFileType.SelectedInt32Item().Value, FileType.eFileType)
        Options.FirstStart = False
        Options.Save()

        Close()
    End Sub

    Private Sub AddFileType(aiFileType As FileType.eFileType)
        ' The item caption is the type's name and its extensions, joined by one space.
        ddDefaultFileType.AddItem(FileType.Name(aiFileType) & " " & FileType.Extensions(aiFileType), CInt(aiFileType))
    End Sub
End Class
