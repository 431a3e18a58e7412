' Presents the application options in a modal dialog: Initialize copies values from
' ZaldaTix.Common.Application.Options into the controls, change handlers enable OK through
' MakeDirty, and SaveOptions writes the controls back and calls Save only when OK is clicked.
' While Initialize fills the controls, _FormLoaded is still False, so the change events those
' assignments raise are neither traced nor allowed to enable OK. The default-analysis dropdown is
' rebuilt from the checked analyses whenever a check changes, which keeps the two controls in
' step. ShowDialog lays a semi-transparent dimmer window over the owner and centers the dialog on
' it.
Option Strict Off

Imports LORDATIX
Imports ZaldaTix.Common
Imports System.Collections.ObjectModel
Imports DevExpress.XtraEditors

Namespace ZaldaTix.WinForms
Friend NotInheritable Class frmOptions

#Region " Private Variables "

    ''' <summary>
    ''' Set only after Initialize returns; handlers test it so that filling controls from stored
    ''' options is not mistaken for a user edit.
    ''' </summary>
    Private _FormLoaded As Boolean
    ''' <summary>
    ''' Created by ShowDialog and disposed by HideDialog.
    ''' </summary>
    Private _dimmer As LORDATIX.UI.Win.DimmerWindow

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Initialize must finish before the flag is raised, or every value it loads would call
    ''' MakeDirty.
    ''' </summary>
    Private Sub frmOptions_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Initialize()
        _FormLoaded = True
    End Sub

    ''' <summary>
    ''' The form is closed and pending messages are pumped before SaveOptions reads the controls. A
    ''' form shown with ShowDialog is hidden rather than disposed on Close, so the controls still
    ''' hold their values.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        AddTrace(Me.Name, btnOK.Name)
        Me.Close()
        System.Windows.Forms.Application.DoEvents()
        SaveOptions()
    End Sub

    ''' <summary>
    ''' Closes without calling SaveOptions, so the stored options keep their earlier values.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        AddTrace(Me.Name, btnCancel.Name)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Browses for the spreadsheet program and starts in the folder of the stored path. Picking a
    ''' file sets the text box, whose TextChanged handler then marks the form dirty.
    ''' </summary>
    Private Sub btnSpreadsheetPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSpreadsheetPath.Click
        Dim dlg As New OpenFileDialog
        Try
            ' GetDirectoryName throws on a path with invalid characters; the catch then falls back
            ' to the Program Files folder.
            dlg.InitialDirectory = System.IO.Path.GetDirectoryName(ZaldaTix.Common.Application.Options.SpreadsheetPath)
        Catch ex As Exception
            dlg.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        End Try
        ' The filter pairs a localized label with the *.exe pattern, so only executables are
        ' listed.
        dlg.Filter = My.Resources.Strings.SpreadsheetProgram & "|*.exe"
        Dim result As DialogResult = dlg.ShowDialog()
        If result = DialogResult.OK Then
            System.Windows.Forms.Application.DoEvents()
            AddTrace(Me.Name, btnSpreadsheetPath.Name, dlg.FileName)
            txtSpreadsheetPath.Text = dlg.FileName
        End If
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' Each check box handler below follows the same pattern: once loaded, it traces the control
    ''' name with its new state and calls MakeDirty.
    ''' </summary>
    Private Sub chkMetric_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMetric.CheckedChanged
        If _FormLoaded Then
            AddTrace(Me.Name, chkMetric.Name, chkMetric.Checked.ToString)
            MakeDirty()
        End If
    End Sub

    Private Sub chkRecordingLog_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRecordingLog.CheckedChanged
        If _FormLoaded Then
            AddTrace(Me.Name, chkRecordingLog.Name, chkRecordingLog.Checked.ToString)
            MakeDirty()
        End If
    End Sub

    Private Sub chkLeftRightWarning_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLeftRightWarning.CheckedChanged
        If _FormLoaded Then
            AddTrace(Me.Name, chkLeftRightWarning.Name, chkLeftRightWarning.Checked.ToString)
            MakeDirty()
        End If
    End Sub

    Private Sub chkShowOnline_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowOnline.CheckedChanged
        If _FormLoaded Then
            AddTrace(Me.Name, chkShowOnline.Name, chkShowOnline.Checked.ToString)
            MakeDirty()
        End If
    End Sub

    Private Sub chkAltChartTemplateForPrinting_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAltChartTemplateForPrinting.CheckedChanged
        If _FormLoaded Then
            AddTrace(Me.Name, chkAltChartTemplateForPrinting.Name, chkAltChartTemplateForPrinting.Checked.ToString)
            MakeDirty()
        End If
    End Sub

    Private Sub ddDefaultFileType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddDefaultFileType.SelectedIndexChanged
        If _FormLoaded Then
            AddTrace(Me.Name, ddDefaultFileType.Name)
            MakeDirty()
        End If
    End Sub

    ''' <summary>
    ''' The dropdown is rebuilt on every check change, even during load, so it only ever offers
    ''' checked analyses. After a rebuild, the dropdown selection goes back to the stored default
    ''' rather than the user's last pick.
    ''' </summary>
    Private Sub lboxSelectedAnalyses_ItemCheck(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs) Handles lboxSelectedAnalyses.ItemCheck
        LoadSelectedAnalyses()
        If _FormLoaded Then
            AddTrace(Me.Name, lboxSelectedAnalyses.Name)
            MakeDirty()
        End If
    End Sub

    Private Sub txtProjectPath_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectPath.EditValueChanged
        If _FormLoaded Then
            AddTrace(Me.Name, "txtProjectPath")
            MakeDirty()
        End If
    End Sub

    ''' <summary>
    ''' The folder browser starts at the stored default project path, not at the text box value.
    ''' Setting the text box raises EditValueChanged, which marks the form dirty.
    ''' </summary>
    Private Sub btnProjectPathBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProjectPathBrowse.Click
        Using fbdProjectPath As New FolderBrowserDialog
            fbdProjectPath.SelectedPath = ZaldaTix.Common.Application.Options.DefaultProjectPath
            Dim result As DialogResult = fbdProjectPath.ShowDialog()
            If result = DialogResult.OK Then
                System.Windows.Forms.Application.DoEvents()
                AddTrace(Me.Name, "btnProjectPathBrowse")
                txtProjectPath.Text = fbdProjectPath.SelectedPath
            End If
        End Using
    End Sub

    ''' <summary>
    ''' No trace is written here, unlike the other handlers.
    ''' </summary>
    Private Sub ddDefaultAnalysis_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddDefaultAnalysis.SelectedIndexChanged
        If _FormLoaded Then
            MakeDirty()
        End If
    End Sub

    Private Sub txtSpreadsheetPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSpreadsheetPath.TextChanged
        If _FormLoaded Then
            AddTrace(Me.Name, "txtSpreadsheetPath")
            MakeDirty()
        End If
    End Sub

    Private Sub txtMapBingLicense_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMapBingLicense.EditValueChanged
        If _FormLoaded Then
            AddTrace(Me.Name, "txtMapBingLicense")
            MakeDirty()
        End If
    End Sub

    ''' <summary>
    ''' Not gated by _FormLoaded, so any Changed event from the color control reaches MakeDirty,
    ''' including one raised while a template loads.
    ''' </summary>
    Private Sub ucAltChartColors_Changed() Handles ucAltChartColors.Changed
        MakeDirty()
    End Sub

    Private Sub ucDefaultChartColors_Changed() Handles ucDefaultChartColors.Changed
        MakeDirty()
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Disposes the dimmer window along with closing the dialog.
    ''' </summary>
    Public Sub HideDialog()
        _dimmer.Dispose()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shadows Form.ShowDialog so that every modal show first covers the owner with a dimmer window
    ''' sized to the owner's desktop bounds at 20% opacity.
    ''' </summary>
    Public Shadows Sub ShowDialog(ByVal owner As Form)
        _dimmer = New LORDATIX.UI.Win.DimmerWindow
        With _dimmer
            .DesktopBounds = owner.DesktopBounds
            .Enabled = True
            .Opacity = 0.2
            .Show(owner)
            .Visible = True
        End With
        MyBase.Owner = owner
        Try
            ' Centers on the owner with integer division: for an owner at Left 100 and Width 800
            ' and a dialog Width 400, Left = 100 + (800 - 400) \ 2 = 300.
            Me.Left = owner.Left + (owner.Width - Me.Width) \ 2
            Me.Top = owner.Top + (owner.Height - Me.Height) \ 2
            Me.StartPosition = FormStartPosition.Manual
        Catch ex As Exception
            ' If the owner-relative position can't be computed, the dialog is centered on the
            ' screen instead.
            Me.StartPosition = FormStartPosition.CenterScreen
        End Try
        MyBase.ShowDialog(owner)
    End Sub

#End Region

#Region " Private Methods "

    Private Sub AddAnalysisType(ByVal Type As AnalysisType.eAnalysisType)
        ' The item's value is the enum's integer, which LoadSelectedAnalyses and SaveOptions
        ' convert back to eAnalysisType.
        ddDefaultAnalysis.AddItem(AnalysisType.ToString(Type), CInt(Type))
    End Sub


    Private Sub AddFileType(ByVal Type As LORDATIX.Profiles.FileType.eFileType)
        ' Display text is the file type name, ". ", then its extensions; the value is the enum's
        ' integer, which SetCurrentItem and SaveOptions use.
        ddDefaultFileType.AddItem(LORDATIX.Profiles.FileType.Name(Type) & ". " & LORDATIX.Profiles.FileType.Extensions(Type), CInt(Type))
    End Sub


    ''' <summary>
    ''' Localizes captions and accessible names, fills the lists, checks the stored analyses, then
    ''' loads the stored option values into the controls.
    ''' </summary>
    Private Sub Initialize()
        AddTrace(Me.Name, "Enter Initialize")
        Me.Text = My.Resources.Strings.Options
        btnOK.Text = My.Resources.Strings.OK
        btnCancel.Text = My.Resources.Strings.Cancel

        tbpGeneral.Text = My.Resources.Strings.OptionsGeneral
        chkMetric.Text = My.Resources.Strings.OptionMetric
        chkRecordingLog.Text = My.Resources.Strings.OptionRecordingLog
        chkLeftRightWarning.Text = My.Resources.Strings.OptionsLeftRightWarning
        chkShowOnline.Text = My.Resources.Strings.OptionsShowOnline
        btnProjectPathBrowse.Text = My.Resources.Strings.Browse
        btnSpreadsheetPath.Text = My.Resources.Strings.Browse

        lblMapBingLicense.Text = My.Resources.Strings.BingMapsKey
        txtMapBingLicense.AccessibilityObject.Name = lblMapBingLicense.Text
        txtMapBingLicense.ToolTip = My.Resources.Strings.BingMapsKeyHelp

        tbpAnalysis.Text = My.Resources.Strings.Analysis

        tbpDefaultChartColors.Text = My.Resources.Strings.ChartStyle
        tbpAltChartColors.Text = My.Resources.Strings.AlternateChartColors

        lblDefaultAnalysis.Text = My.Resources.Strings.DefaultAnalysis
        lblSelectedAnalyses.Text = My.Resources.Strings.SelectedAnalyses
        lblDefaultFileType.Text = My.Resources.Strings.OptionsDefaultFileType
        lblProjectPath.Text = My.Resources.Strings.OptionDefaultProjectPath
        lblSpreadsheetPath.Text = My.Resources.Strings.OptionSpreadsheetPath
        ddDefaultFileType.AccessibilityObject.Name = lblDefaultFileType.Text
        txtSpreadsheetPath.AccessibilityObject.Name = lblSpreadsheetPath.Text
        txtProjectPath.AccessibilityObject.Name = lblProjectPath.Text
        lboxSelectedAnalyses.AccessibleName = lblSelectedAnalyses.Text
        ddDefaultAnalysis.AccessibilityObject.Name = lblDefaultAnalysis.Text
        chkAltChartTemplateForPrinting.Text = My.Resources.Strings.OptionAlternateChartTemplate

        AddFileType(LORDATIX.Profiles.FileType.eFileType.None)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.Ames)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.Dipstick)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.Dynatest)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.ERD)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.KJLaw)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.PavementProfile)
        AddFileType(LORDATIX.Profiles.FileType.eFileType.Texas)

        ' Each item's value is the analysis enum, so FindIndex can locate a stored analysis by its
        ' integer value.
        With lboxSelectedAnalyses
            .AddItem(My.Resources.Strings.AnalysisFaulting, AnalysisType.eAnalysisType.Faulting)
            .AddItem(My.Resources.Strings.AnalysisAPS, AnalysisType.eAnalysisType.AutomatedPotholeSearch)
            .AddItem(My.Resources.Strings.AnalysisCertification, AnalysisType.eAnalysisType.Certification)
            .AddItem(My.Resources.Strings.AnalysisOWL, AnalysisType.eAnalysisType.OnboardWarningLight)
            .AddItem(My.Resources.Strings.AnalysisPB, AnalysisType.eAnalysisType.PotholeBump)
            .AddItem(My.Resources.Strings.AnalysisProfilograph, AnalysisType.eAnalysisType.Profilograph)
            .AddItem(My.Resources.Strings.AnalysisPSD, AnalysisType.eAnalysisType.PSD)
            .AddItem(My.Resources.Strings.AnalysisRideQuality, AnalysisType.eAnalysisType.RideQuality)
            .AddItem(My.Resources.Strings.AnalysisStraightedge, AnalysisType.eAnalysisType.Straightedge)
            .AddItem(My.Resources.Strings.AnalysisSA, AnalysisType.eAnalysisType.SurfaceAnalyzer)
            For Each availableAnalysis As AnalysisType.eAnalysisType In ZaldaTix.Common.Application.Options.SelectedAnalyses
                .SetItemChecked(.FindIndex(CInt(availableAnalysis)), True)
            Next
        End With

        ' Run again after the loop so the dropdown reflects the final set of checked items.
        LoadSelectedAnalyses()

        With ZaldaTix.Common.Application.Options
            chkMetric.Checked = .UseMetric
            chkRecordingLog.Checked = .UseRecordingLog
            chkLeftRightWarning.Checked = .LeftRightWarningEnabled
            txtProjectPath.Text = .DefaultProjectPath
            txtSpreadsheetPath.Text = .SpreadsheetPath
            ' Selects by value, so the order of the AddFileType calls above doesn't matter.
            ddDefaultFileType.SetCurrentItem(CInt(.DefaultFileType))
            chkShowOnline.Checked = .ShowOnlineOnStartPage
            chkAltChartTemplateForPrinting.Checked = .UseAltChartTemplateForPrinting
            txtMapBingLicense.Text = .BingMapsKey
        End With

        ' Template 0 feeds the default chart colors and template 1 the alternate colors.
        ucDefaultChartColors.LoadTemplate(ZaldaTix.Common.Application.Options.ChartColorTemplates.Item(0))
        ucAltChartColors.LoadTemplate(ZaldaTix.Common.Application.Options.ChartColorTemplates.Item(1))
    End Sub

    ''' <summary>
    ''' Refills the default-analysis dropdown with the checked analyses, in list order, and selects
    ''' the stored default if it is among them. If it isn't, the first entry is chosen. For example,
    ''' with PSD and RideQuality checked and Faulting stored as default, PSD is selected. With
    ''' nothing checked, the dropdown stays empty.
    ''' </summary>
    Private Sub LoadSelectedAnalyses()
        ddDefaultAnalysis.Properties.Items.Clear()
        For Each i As Integer In lboxSelectedAnalyses.CheckedIndices
            AddAnalysisType(CType(lboxSelectedAnalyses.GetListItem(i).Value, AnalysisType.eAnalysisType))
        Next
        ddDefaultAnalysis.SetCurrentItem(CInt(ZaldaTix.Common.Application.Options.DefaultAnalysis))
        If ddDefaultAnalysis.Properties.Items.Count > 0 AndAlso ddDefaultAnalysis.SelectedIndex = -1 Then ddDefaultAnalysis.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' This turns OK on at the first edit, and off again only when no analysis is checked, because
    ''' saving reads the selected default analysis.
    ''' </summary>
    Private Sub MakeDirty()
        ' Once OK is enabled and the dropdown has items, nothing here changes it, so later edits
        ' leave it enabled.
        If btnOK.Enabled = False OrElse ddDefaultAnalysis.Properties.Items.Count = 0 Then
            If ddDefaultAnalysis.Properties.Items.Count = 0 Then
                btnOK.Enabled = False
            Else
                btnOK.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies every control back into the shared options object and persists it with Save at the
    ''' end.
    ''' </summary>
    Private Sub SaveOptions()
        Dim siblist As New Collection(Of AnalysisType.eAnalysisType)
        With ZaldaTix.Common.Application.Options
            .UseMetric = chkMetric.Checked
            .UseRecordingLog = chkRecordingLog.Checked
            .BingMapsKey = txtMapBingLicense.Text
            ' Runs after the new map key is assigned, so the refresh sees the new key.
            MapUtils.RefreshProviders()
            .LeftRightWarningEnabled = chkLeftRightWarning.Checked
            .ShowOnlineOnStartPage = chkShowOnline.Checked
            .DefaultFileType = CType(ddDefaultFileType.SelectedInt32Item.Value, LORDATIX.Profiles.FileType.eFileType)
            ' DialogPath is reset to the new project path only when that path actually changed.
            If .DefaultProjectPath <> txtProjectPath.Text Then
                .DefaultProjectPath = txtProjectPath.Text
                ZaldaTix.Common.Application.DialogPath = .DefaultProjectPath
            End If
            ' Reads the dropdown's selected item; OK is disabled while the dropdown is empty, so
            ' this runs with a selection.
            .DefaultAnalysis = CType(ddDefaultAnalysis.SelectedInt32Item.Value, AnalysisType.eAnalysisType)
            .SpreadsheetPath = txtSpreadsheetPath.Text
            ' Analyses are gathered in list order, not in the order they were checked.
            For Each i As Integer In lboxSelectedAnalyses.CheckedIndices
                siblist.Add(CType(lboxSelectedAnalyses.GetListItem(i).Value, AnalysisType.eAnalysisType))
            Next
            .SetAvailableAnalyses(siblist)
            ' Both color controls save their templates before Save writes the options.
            ucDefaultChartColors.SaveTemplate()
            ucAltChartColors.SaveTemplate()
            .UseAltChartTemplateForPrinting = chkAltChartTemplateForPrinting.Checked
            .Save()
        End With
    End Sub

#End Region

End Class
End Namespace
