' Handles ribbon commands on the main form that change the project's unit settings and save or
' close the project. Each unit handler checks mbReady, picks a distance and elevation unit pair
' depending on whether the project uses metric, then awaits ChangeUnits. Close and Save As run
' WriteProject on a background task while a WPF status window is shown, then hide the window and
' show a message box if the write failed. Close uses the user's save, discard or cancel choice to
' decide whether CloseProject runs, and clears the view once no project remains.
Imports System.Threading.Tasks
Imports DevExpress.XtraBars
Imports ZaldaTix.Common
Imports ZaldaTix.Reports
Imports ZaldaTix.WinForms.Controls
Imports ZaldaTix.WinForms.Utils
Imports ZaldaTix.Wpf
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports LORDATIX.Profiles.IO.Carsdk
Imports LORDATIX.Profiles.IO.Dfwtcp
Imports LORDATIX.Profiles.IO.Wp7
Imports LORDATIX.UI.Win
Imports LORDATIX.Utils
Imports LORDATIX.Utils.Units

Partial Public NotInheritable Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Async Sub chkMileposts_EditValueChanged(sender As Object, e As EventArgs)
        ' Returns early while mbReady is false, so changes raised in that state neither touch the
        ' project nor trigger ChangeUnits.
        If Not mbReady Then Return

        ' The sender is cast to CheckEdit, so wiring this handler to another control type would
        ' throw here.
        Project.UsingMileposts.SetValue(CType(sender, DevExpress.XtraEditors.CheckEdit).Checked)
        Await ChangeUnits()
    End Sub

    ''' <summary>
    ''' The four unit handlers differ only in the pair they set: metric long-long gives kilometers
    ''' and centimeters, and imperial gives miles and feet.
    ''' </summary>
    Private Async Sub mnuUnitsLongLong_DownChanged(sender As Object, e As ItemClickEventArgs)
        If Not mbReady Then Return

        If Project.UsingMetric.GetValue Then
            Project.DistanceUnit = LORDATIX.Units.eUnit.Kilometers
            Project.ElevationUnit = LORDATIX.Units.eUnit.Centimeters
        Else
            Project.DistanceUnit = LORDATIX.Units.eUnit.Miles
            Project.ElevationUnit = LORDATIX.Units.eUnit.Feet
        End If

        Await ChangeUnits()
    End Sub

    Private Async Sub mnuUnitsLongShort_DownChanged(sender As Object, e As ItemClickEventArgs)
        If Not mbReady Then Return

        If Project.UsingMetric.GetValue Then
            Project.DistanceUnit = LORDATIX.Units.eUnit.Kilometers
            Project.ElevationUnit = LORDATIX.Units.eUnit.Millimeters
        Else
            Project.DistanceUnit = LORDATIX.Units.eUnit.Miles
            Project.ElevationUnit = LORDATIX.Units.eUnit.Inches
        End If

        Await ChangeUnits()
    End Sub

    Private Async Sub mnuUnitsShortLong_DownChanged(sender As Object, e As ItemClickEventArgs)
        If Not mbReady Then Return

        If Project.UsingMetric.GetValue Then
            Project.DistanceUnit = LORDATIX.Units.eUnit.Meters
            Project.ElevationUnit = LORDATIX.Units.eUnit.Centimeters
        Else
            ' Imperial short-long uses feet for both distance and elevation.
            Project.DistanceUnit = LORDATIX.Units.eUnit.Feet
            Project.ElevationUnit = LORDATIX.Units.eUnit.Feet
        End If

        Await ChangeUnits()
    End Sub

    Private Async Sub mnuUnitsShortShort_DownChanged(sender As Object, e As ItemClickEventArgs)
        If Not mbReady Then Return

        If Project.UsingMetric.GetValue Then
            Project.DistanceUnit = LORDATIX.Units.eUnit.Meters
            Project.ElevationUnit = LORDATIX.Units.eUnit.Millimeters
        Else
            Project.DistanceUnit = LORDATIX.Units.eUnit.Feet
            Project.ElevationUnit = LORDATIX.Units.eUnit.Inches
        End If

        Await ChangeUnits()
    End Sub

    Private Async Sub tbbCloseProject_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' bOK decides whether the project is closed, and writeOK decides whether the error box
        ' appears. result starts as No, so a clean project closes without a prompt.
        Dim bOK As Boolean = False, writeOK As Boolean
        Dim result As DialogResult = DialogResult.No
        ' With no project, the null-conditional yields Nothing, which If treats as false. No
        ' prompt is shown and result stays No.
        If Project?.IsDirty Then
            Using dlg As New MessageBoxEx
                dlg.Text = Languages.Strings.CloseProject
                dlg.IconType = MessageBoxIcon.Exclamation
                dlg.Message = Languages.Strings.CloseProjectMessage
                dlg.AddButton(Languages.Strings.Save, DialogResult.Yes)
                dlg.AddButton(Languages.Strings.Discard, DialogResult.No)
                dlg.AddButton(Languages.Strings.Cancel, DialogResult.Cancel)
                result = dlg.ShowDialog()
            End Using
        End If

        ' The status window is created on every path but shown only before a write. The later Hide
        ' call runs whether or not it was shown.
        Dim statusWindow = ZaldaTix.Wpf.WpfHost.CreateStatusWindow(New ZaldaTix.Wpf.StatusVM() With {.Message = Languages.Strings.SavingProject}, Me)

        Select Case result
            Case DialogResult.Cancel
                ' Cancel keeps the project open, and writeOK is True so no error message appears.
                bOK = False
                writeOK = True

            Case DialogResult.No
                bOK = True
                writeOK = True

            Case DialogResult.Yes
                If String.IsNullOrEmpty(Project.Filename) Then
                    ' Get new filename.
                    Dim filename As String = AskFileSaveName(Me, ".pvp", "ZaldaTix Project (*.pvp)|*.pvp", "")
                    ' An empty name means the save dialog was dismissed. writeOK stays True, and
                    ' bOK follows IsDirty below, which leaves a dirty project open.
                    If filename.Length = 0 Then
                        writeOK = True
                    Else
                        ' Stores the chosen file's folder in Workspace.DialogPath.
                        Workspace.DialogPath = System.IO.Path.GetDirectoryName(filename)

                        ' Show "Saving project" status window.
                        statusWindow.Show()

                        ' WriteProject runs on the thread pool so the UI stays responsive; the
                        ' Await resumes on the UI thread before bOK is set.
                        writeOK = Await Task.Run(
                            Function()
                                Return WriteProject(filename)
                            End Function)
                    End If
                Else
                    writeOK = Await Task.Run(
                        Function()
                            Return WriteProject()
                        End Function)
                End If

                ' Closing depends on the dirty flag after the save attempt, not on writeOK, so the
                ' project closes only if IsDirty is now false.
                bOK = Not Project.IsDirty

        End Select

        ' CloseProject runs only on Discard, or on Save when the project is no longer dirty.
        If bOK Then
            Await CloseProject()
        End If

        statusWindow.Hide()
        ' The error box follows the status window being hidden, so the two are never on screen
        ' together.
        If Not writeOK Then
            WindowsUtils.ShowMessageBox(Me,
                                        Languages.Strings.ErrorSavingProject,
                                        Languages.Strings.ZaldaTix,
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ' Set new project view.
        If Project Is Nothing Then SetView(eProjectView.None, False)
    End Sub

    Private Async Sub tbbSave_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' Saving to the current file is left entirely to SaveProject.
        Await SaveProject()
    End Sub

    Private Async Sub tbbSaveAs_ItemClick(sender As Object, e As ItemClickEventArgs) _
    Handles tbbSaveAs.ItemClick
        Dim statusWindow As Object
        ' The project title is offered as the default file name; an empty result means the dialog
        ' was dismissed and nothing happens.
        Dim filename As String = AskFileSaveName(Me, ".pvp", "ZaldaTix Project (*.pvp)|*.pvp", Project.Title)
        If filename.Length > 0 Then
            ' Show "Saving project" status window.
            statusWindow = WpfHost.CreateStatusWindow(New StatusVM With {.Message = "Saving project..."}, Me)
            statusWindow.Show()

            Dim writeOK As Boolean
            ' The activity is named from csName and this method's name. It may be Nothing, hence
            ' the null-conditional below.
            Using activity = TelemetryUtils.Instrumentation.StartActivity($"{csName}.{NameOf(tbbSaveAs_ItemClick)}")
                writeOK = Await Task.Run(
                Function()
                    Return WriteProject(filename)
                End Function)
                ' A failed write marks the telemetry activity with Error status before it is
                ' disposed.
                If Not writeOK Then activity?.SetStatus(Diagnostics.ActivityStatusCode.Error)
            End Using
            ' Hide status window.
            statusWindow.Hide()
            If writeOK Then
                ' The window title is refreshed only after a successful write.
                SetTitle()
            Else
                WindowsUtils.ShowMessageBox(Me,
                                            Languages.Strings.ErrorSavingProject,
                                            Languages.Strings.ZaldaTix,
                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub
End Class
