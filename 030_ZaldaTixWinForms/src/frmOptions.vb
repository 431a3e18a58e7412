' Options dialog that copies Workspace.Options into its controls, keeps the OK button's enabled
' state in step with the user's edits, and writes every value back and saves only when OK is
' pressed. Initialize fills the lists and sets each control from the stored options, and the Ready
' flag keeps those programmatic changes from running the change handlers' checks. The checked
' analyses list drives the default analysis dropdown through LoadSelectedAnalyses. MakeDirty does
' not record any dirty state; it only enables or disables OK. SaveOptions then pushes control
' values, chart templates and grinders into Workspace.Options before calling Save.
Imports ZaldaTix.Common
Imports LORDATIX

Friend NotInheritable Class frmOptions

    ''' <summary>
    ''' False until Load has run Initialize, so handlers that test it ignore the changes Initialize
    ''' makes while filling the controls; the chart color and grinder handlers do not test it.
    ''' </summary>
    Private Property Ready As Boolean
    ''' <summary>
    ''' Built in Initialize from Workspace.Options.CustomGrinders; MakeDirty reads its IsValid to
    ''' gate OK, and SaveOptions rebuilds the grinder list from its ViewModels.
    ''' </summary>
    Private Property GrindersVM As OptionsGrindersVM

    Private Sub frmOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Initialize()

        ' Every tab page gets the same flat background painter; tbpGeneral is also wired by its
        ' Handles clause.
        For Each tab As DevExpress.XtraTab.XtraTabPage In tabOptions.TabPages
            AddHandler tab.Paint, AddressOf TabPage_Paint
        Next

        ' Set last so that only edits made after the dialog is shown reach MakeDirty.
        Ready = True
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' A form shown modally is hidden rather than disposed by Close, so SaveOptions can still
        ' read the control values afterwards.
        Me.Close()
        SaveOptions()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Nothing reaches Workspace.Options until SaveOptions, so closing here leaves the stored
        ' options as they were.
        Me.Close()
    End Sub

    Private Sub chkMetric_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMetric.CheckedChanged
        If Ready Then
            MakeDirty()
        End If
    End Sub

    Private Sub chkAllowAnalytics_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAllowAnalytics.CheckedChanged
        If Ready Then
            MakeDirty()
        End If
    End Sub

    Private Sub chkShowOnline_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowOnline.CheckedChanged
        If Ready Then
            MakeDirty()
        End If
    End Sub

    Private Sub chkAltChartTemplateForPrinting_CheckedChanged(sender As Object, e As EventArgs) Handles chkAltChartTemplateForPrinting.CheckedChanged
        If Ready Then
            MakeDirty()
        End If
    End Sub

    Private Sub ddDefaultFileType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddDefaultFileType.SelectedIndexChanged
        If Ready Then
            MakeDirty()
        End If
    End Sub

    ''' <summary>
    ''' ItemCheck is raised before the checked state changes, so CheckedIndices does not yet show
    ''' the new state; BeginInvoke defers the rebuild until it has been applied. While Ready is
    ''' False the call is immediate, and Initialize calls LoadSelectedAnalyses once more after all
    ''' items are checked.
    ''' </summary>
    Private Sub lboxSelectedAnalyses_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        If Ready Then
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 LoadSelectedAnalyses()
                                                 MakeDirty()
                                             End Sub))
        Else
            LoadSelectedAnalyses()
        End If
    End Sub

    Private Sub txtProjectPath_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectPath.EditValueChanged
        If Ready Then
            MakeDirty()
        End If
    End Sub

    Private Sub btnProjectPathBrowse_Click(sender As Object, e As EventArgs) Handles btnProjectPathBrowse.Click
        ' The dialog starts at the saved DefaultProjectPath, not the text box value; setting Text
        ' raises EditValueChanged, which leads to MakeDirty.
        Using dialog As New FolderBrowserDialog()
            dialog.SelectedPath = Workspace.Options.DefaultProjectPath

            If dialog.ShowDialog() = DialogResult.OK Then
                txtProjectPath.Text = dialog.SelectedPath
            End If
        End Using
    End Sub

    Private Sub ddDefaultAnalysis_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Ready Then
            MakeDirty()
        End If
    End Sub

    Private Sub ucAltChartColors_Changed() Handles ucAltChartColors.Changed
        MakeDirty()
    End Sub

    Private Sub ucDefaultChartColors_Changed() Handles ucDefaultChartColors.Changed
        MakeDirty()
    End Sub

    Private Sub TabPage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles tbpGeneral.Paint
        ' Fills only the invalidated region with the system control colour.
        e.Graphics.FillRectangle(System.Drawing.SystemBrushes.Control, e.ClipRectangle)
    End Sub

    Private Sub GrindersVM_Changed(sender As Object, e As EventArgs)
        MakeDirty()
    End Sub

    Public Sub New()

        InitializeComponent()
        ddDefaultAnalysis.Properties.DropDownRows = 12 'Extend the default analysis dropdown to show all analysis types
        ' Wired here instead of with Handles, so these handlers are live before Load and depend on
        ' the Ready check.
        AddHandler ddDefaultAnalysis.EditValueChanged, AddressOf ddDefaultAnalysis_EditValueChanged
        AddHandler lboxSelectedAnalyses.ItemCheck, AddressOf lboxSelectedAnalyses_ItemCheck
    End Sub

    Public Sub HideDialog()
        Me.Close()
    End Sub

    Public Overloads Sub ShowDialog(ByVal aoParent As Form)
        Me.Owner = aoParent

        Try
            ' Centres the dialog over the parent using integer division; for a parent at Left 100
            ' and Width 800 with a 400 wide dialog, Left becomes 100 + 400 \ 2 = 300.
            Me.Left = aoParent.Left + (aoParent.Width - Me.Width) \ 2
            Me.Top = aoParent.Top + (aoParent.Height - Me.Height) \ 2
            Me.StartPosition = Windows.Forms.FormStartPosition.Manual
        Catch e As Exception
            ' Any failure reading the parent's bounds, such as a Nothing parent, falls back to
            ' centring on the screen.
            Me.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
        End Try

        MyBase.ShowDialog(aoParent)
    End Sub

    Private Sub AddAnalysisType(ByVal aiValue As eAnalysisType)
        ' The enum is stored as its Integer value so that SetCurrentItem and SelectedInt32Item can
        ' round-trip it.
        ddDefaultAnalysis.AddItem(AnalysisType.ToString(aiValue), CInt(aiValue))
    End Sub

    Private Sub AddFileType(ByVal aiFileType As Profiles.FileType.eFileType)
        ' Display text is the file type name, a space, then its extensions.
        ddDefaultFileType.AddItem(Profiles.FileType.Name(aiFileType) & " " & Profiles.FileType.Extensions(aiFileType), CInt(aiFileType))
    End Sub

    Private Sub Initialize()
        Me.Text = Languages.Strings.Options
        btnOK.Text = Languages.Strings.OK
        btnCancel.Text = Languages.Strings.Cancel
        tbpGeneral.Text = Languages.Strings.OptionsGeneral
        tbpGrinders.Text = Languages.Strings.Grinders
        chkAllowAnalytics.Text = Languages.Strings.OptionAllowAnalytics
        chkMetric.Text = Languages.Strings.OptionMetric
        chkShowOnline.Text = Languages.Strings.OptionsShowOnline
        btnProjectPathBrowse.Text = Languages.Strings.Browse
        tbpAnalysis.Text = Languages.Strings.Analysis
        tbpDefaultChartColors.Text = Languages.Strings.ChartStyle
        tbpAltChartColors.Text = Languages.Strings.AlternateChartColors

        lblDefaultAnalysis.Text = Languages.Strings.DefaultAnalysis
        lblSelectedAnalyses.Text = Languages.Strings.SelectedAnalyses
        lblDefaultFileType.Text = Languages.Strings.OptionsDefaultFileType
        lblProjectPath.Text = Languages.Strings.OptionDefaultProjectPath
        ddDefaultFileType.AccessibilityObject.Name = lblDefaultFileType.Text
        txtProjectPath.AccessibilityObject.Name = lblProjectPath.Text
        lboxSelectedAnalyses.AccessibleName = lblSelectedAnalyses.Text
        ddDefaultAnalysis.AccessibilityObject.Name = lblDefaultAnalysis.Text
        chkAltChartTemplateForPrinting.Text = Languages.Strings.OptionAlternateChartTemplate

        AddFileType(Profiles.FileType.eFileType.Ames)
        AddFileType(Profiles.FileType.eFileType.Dipstick)
        AddFileType(Profiles.FileType.eFileType.Dynatest)
        AddFileType(Profiles.FileType.eFileType.ERD)
        AddFileType(Profiles.FileType.eFileType.KJLaw)
        AddFileType(Profiles.FileType.eFileType.Texas)
        AddFileType(Profiles.FileType.eFileType.PavementProfile)

        AddAnalysisCheckedListItem(Languages.Strings.AnalysisFaulting, eAnalysisType.AutomatedFaulting)
        AddAnalysisCheckedListItem(Languages.Strings.AnalysisAPS, eAnalysisType.APS)
        AddAnalysisCheckedListItem(Languages.Strings.AnalysisCW, eAnalysisType.CurlAndWarp)
        AddAnalysisCheckedListItem(Languages.Strings.AnalysisCertification, eAnalysisType.ProfilerCertification)
        AddAnalysisCheckedListItem(Languages.Strings.AnalysisOWL, eAnalysisType.OWL)
        AddAnalysisCheckedListItem(Languages.Strings.AnalysisPB, eAnalysisType.PrecisionBias)
        AddAnalysisCheckedListItem(Languages.Strings.AnalysisScreener, eAnalysisType.Screener)
        AddAnalysisCheckedListItem(Languages.Strings.AnalysisProfilograph, eAnalysisType.Profilograph)
        AddAnalysisCheckedListItem(Languages.Strings.AnalysisPSD, eAnalysisType.PowerSpectralDensity)
        AddAnalysisCheckedListItem(Languages.Strings.AnalysisRideQuality, eAnalysisType.RideQuality)
        AddAnalysisCheckedListItem(Languages.Strings.AnalysisStraightedge, eAnalysisType.RollingStraightedge)
        AddAnalysisCheckedListItem(Languages.Strings.AnalysisSA, eAnalysisType.SmoothnessAssurance)
        ' Both lists sort by display text; GetAnalysisCheckedListItemValue reads the item object
        ' rather than relying on position, so ordering does not affect the mapping to analysis
        ' types.
        lboxSelectedAnalyses.Sorted = True
        ddDefaultAnalysis.Properties.Sorted = True

        LoadSelectedAnalyses()

        ' If the stored default is not among the checked analyses, the first available item is
        ' selected instead.
        ddDefaultAnalysis.SetCurrentItem(CInt(Workspace.Options.DefaultAnalysis))
        If ddDefaultAnalysis.SelectedIndex = -1 AndAlso ddDefaultAnalysis.Properties.Items.Count > 0 Then
            ddDefaultAnalysis.SelectedIndex = 0
        End If

        With Workspace.Options
            chkAllowAnalytics.Checked = .AllowAnalytics
            chkMetric.Checked = .UseMetric
            txtProjectPath.Text = .DefaultProjectPath
            ddDefaultFileType.SetCurrentItem(CInt(.DefaultFileType))
            chkShowOnline.Checked = .ShowOnlineOnStartPage
            chkAltChartTemplateForPrinting.Checked = .UseAltChartTemplateForPrinting
        End With

        ' Index 0 holds the default chart template and index 1 the alternate one.
        ucDefaultChartColors.LoadTemplate(Workspace.Options.ChartColorTemplates(0))
        ucAltChartColors.LoadTemplate(Workspace.Options.ChartColorTemplates(1))

        GrindersVM = New OptionsGrindersVM(Workspace.Options.CustomGrinders)
        ucGrinders.ViewModel = GrindersVM
        AddHandler GrindersVM.Changed, AddressOf GrindersVM_Changed
    End Sub

    ''' <summary>
    ''' Rebuilds the default analysis dropdown from the checked analyses and keeps the previous
    ''' choice if it is still listed, otherwise the first item. For example, unchecking the
    ''' currently selected default moves the selection to the first remaining analysis; unchecking
    ''' all of them leaves the list empty with SelectedIndex -1.
    ''' </summary>
    Private Sub LoadSelectedAnalyses()
        Dim currentItem = ddDefaultAnalysis.SelectedInt32Item()
        ddDefaultAnalysis.Properties.Items.Clear()

        For Each index As Integer In lboxSelectedAnalyses.CheckedIndices
            AddAnalysisType(GetAnalysisCheckedListItemValue(index))
        Next

        If currentItem IsNot Nothing Then ddDefaultAnalysis.SetCurrentItem(currentItem.Value)
        If ddDefaultAnalysis.SelectedIndex = -1 AndAlso ddDefaultAnalysis.Properties.Items.Count > 0 Then
            ddDefaultAnalysis.SelectedIndex = 0
        End If
    End Sub

    Private Sub MakeDirty()
        ' OK is disabled when no analysis is checked, no default is selected, or the grinder list
        ' is invalid, which is what lets SaveOptions read SelectedInt32Item().Value for the
        ' default analysis without a check.
        If ddDefaultAnalysis.Properties.Items.Count = 0 OrElse Not GrindersVM.IsValid OrElse ddDefaultAnalysis.SelectedIndex = -1 Then
            btnOK.Enabled = False
        Else
            btnOK.Enabled = True
        End If
    End Sub

    Private Sub SaveOptions()
        With Workspace.Options
            Dim selected As New System.Collections.ObjectModel.Collection(Of eAnalysisType)

            .AllowAnalytics = chkAllowAnalytics.Checked
            .UseMetric = chkMetric.Checked
            .ShowOnlineOnStartPage = chkShowOnline.Checked
            .DefaultFileType = CType(ddDefaultFileType.SelectedInt32Item().Value, Profiles.FileType.eFileType)

            ' DialogPath is updated only when the project path actually changed, so an unchanged
            ' path leaves it alone.
            If .DefaultProjectPath <> txtProjectPath.Text Then
                .DefaultProjectPath = txtProjectPath.Text
                Workspace.DialogPath = .DefaultProjectPath
            End If

            .DefaultAnalysis = CType(ddDefaultAnalysis.SelectedInt32Item().Value, eAnalysisType)
            ' The available analyses are taken from the checked indices, the same source the
            ' dropdown was built from.
            For Each index As Integer In lboxSelectedAnalyses.CheckedIndices
                selected.Add(GetAnalysisCheckedListItemValue(index))
            Next

            .SetAvailableAnalyses(selected)
            ucDefaultChartColors.SaveTemplate()
            ucAltChartColors.SaveTemplate()
            .UseAltChartTemplateForPrinting = chkAltChartTemplateForPrinting.Checked
            ' The stored list is cleared and refilled from the view models, so grinders removed in
            ' the dialog are removed from the options too.
            .CustomGrinders.Clear()

            For Each grinder As GrinderVM In GrindersVM.ViewModels
                .CustomGrinders.Add(grinder.Model)
            Next

            ' Called only after every field above has been assigned.
            .Save()
        End With
    End Sub

    Private Sub AddAnalysisCheckedListItem(ByVal aName As String, ByVal aValue As eAnalysisType)
        Dim index As Integer
        index = lboxSelectedAnalyses.Items.Add(New UI.Win.ListItem(Of eAnalysisType)(aName, aValue))

        ' SetItemChecked raises ItemCheck, but Ready is still False during Initialize, so the
        ' dropdown is only rebuilt synchronously.
        If Workspace.Options.SelectedAnalyses.Contains(aValue) Then
            lboxSelectedAnalyses.SetItemChecked(index, True)
        End If
    End Sub

    Private Function GetAnalysisCheckedListItemValue(ByVal aIndex As Integer) As eAnalysisType
        ' Every item is added through AddAnalysisCheckedListItem, so the cast matches each entry
        ' in the list.
        Return CType(lboxSelectedAnalyses.Items(aIndex), UI.Win.ListItem(Of eAnalysisType)).Value
    End Function

End Class
