Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports ZaldaTix.Reports
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win

''' <summary>
''' The joints view of the editor: the joints of one profile of the editor's file in a grid, the
''' detection settings, and a chart of the joint spacings, all driven by EditorJointsVM.
''' </summary>
Friend NotInheritable Class ucEditorJoints

    Private moEditor As Editor
    Private moViewModel As EditorJointsVM

    Friend Sub New()
        ' This call is required by the windows form designer.
        InitializeComponent()
    End Sub

#Region "Control Event Handlers"
    Private Sub cboProfile_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboProfile.SelectedIndexChanged
        If Not Ready Then Exit Sub
        moViewModel.SelectedProfile = CType(cboProfile.SelectedItem, ListItem(Of String))
        LoadJoints()
    End Sub

    Private Sub cboMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboMethod.SelectedIndexChanged
        If Ready Then moViewModel.SelectedMethod = CType(cboMethod.SelectedItem, ListItem(Of eJointIDMethod))
    End Sub

    Private Sub txtNominalSpacing_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtNominalSpacing.TextChanged
        If Not Ready Then Exit Sub
        moViewModel.NominalJointSpacing = txtNominalSpacing.Text
        DrawChart()
    End Sub

    Private Sub chkSkewedJoints_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSkewedJoints.CheckedChanged
        If Ready Then moViewModel.UseSkewedJoints = chkSkewedJoints.Checked
    End Sub

    Private Sub btnFindJoints_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFindJoints.Click
        moViewModel.FindJointsCommand.Execute(Nothing)
        LoadJoints()
    End Sub

    Private Sub mnuGridAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuGridAdd.Click
        moViewModel.AddLocationCommand.Execute(Nothing)
        LoadJoints()
    End Sub

    Private Sub mnuGridRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuGridRemove.Click
        For Each loRow As DataGridViewRow In grdJoints.SelectedRows
            moViewModel.RemoveLocationCommand.Execute(loRow.Tag)
        Next
        LoadJoints()
    End Sub

    Private Sub mnuGridClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuGridClear.Click
        moViewModel.RemoveProfileJointsCommand.Execute(Nothing)
        LoadJoints()
    End Sub

    Private Sub mnuGridCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuGridCopy.Click
        moViewModel.CopyJointsToClipboardCommand.Execute(True)
    End Sub

    Private Sub mnuGridPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuGridPaste.Click
        moViewModel.PasteJointsCommand.Execute(Clipboard.GetText())
        LoadJoints()
    End Sub

    Private Sub mnuGrid_Opening(ByVal sender As Object, ByVal e As EventArgs) Handles mnuGrid.Opening
        ' Rows are added to and removed from the selected profile, so the items need one.
        Dim lbProfile As Boolean = moViewModel IsNot Nothing AndAlso moViewModel.SelectedProfile IsNot Nothing
        mnuGridAdd.Enabled = lbProfile
        mnuGridRemove.Enabled = lbProfile AndAlso grdJoints.SelectedRows.Count > 0
        mnuGridClear.Enabled = lbProfile
        mnuGridCopy.Enabled = lbProfile
        mnuGridPaste.Enabled = lbProfile
    End Sub

    ''' <summary>
    ''' A typed location or a picked type goes to the row's joint; the view model then works out
    ''' the spacings again, which the grid and chart show.
    ''' </summary>
    Private Sub grdJoints_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdJoints.CellValueChanged
        If Not Ready OrElse e.RowIndex < 0 Then Exit Sub
        Dim loRow As DataGridViewRow = grdJoints.Rows(e.RowIndex)
        Dim loJoint As JointVM = CType(loRow.Tag, JointVM)
        Dim ldLocation As Double
        If e.ColumnIndex = colLocation.Index Then
            If Double.TryParse(CStr(loRow.Cells(e.ColumnIndex).Value), ldLocation) Then loJoint.Location = ldLocation
        ElseIf e.ColumnIndex = colType.Index Then
            loJoint.Type = moViewModel.JointTypes.FirstOrDefault(Function(item) item.Text = CStr(loRow.Cells(e.ColumnIndex).Value))
        End If
        BeginInvoke(New Action(AddressOf LoadJoints))
    End Sub
#End Region

    Public Overrides Sub Hide()
        MyBase.Visible = False
    End Sub

    Public Overrides Sub Show(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        'this page has its commands in the view
        aoRibbon.Pages(0).Groups("editor").Visible = False
        MyBase.Visible = True
    End Sub

    Public Overrides Sub ClearData()
        moEditor = Nothing
        moViewModel = Nothing
        grdJoints.Rows.Clear()
        chartSpacing.Clear()
    End Sub

    Public Overrides Sub UpdateData()
        moEditor = Workspace.Project.Editor
        ' An empty FileKey means no file is open in the editor, so there are no joints to show.
        If moEditor.FileKey.Length = 0 Then
            moViewModel = Nothing
            grdJoints.Rows.Clear()
            chartSpacing.Clear()
            Exit Sub
        End If

        moViewModel = New EditorJointsVM(moEditor, Workspace.Project.Files(moEditor.FileKey.GetValue), Workspace.Project.CreateUnitInfo())

        ' The lists are filled while Ready is False, so their change events write nothing back.
        Ready = False
        cboProfile.Items.Clear()
        cboProfile.Items.AddRange(moViewModel.Profiles.ToArray())
        cboProfile.SelectedItem = moViewModel.SelectedProfile
        cboMethod.Items.Clear()
        cboMethod.Items.AddRange(moViewModel.MethodTypes.ToArray())
        cboMethod.SelectedItem = moViewModel.SelectedMethod
        colType.Items.Clear()
        colType.Items.AddRange(moViewModel.JointTypes.Select(Function(item) item.Text).ToArray())
        txtNominalSpacing.Text = moViewModel.NominalJointSpacing
        chkSkewedJoints.Checked = moViewModel.UseSkewedJoints
        Ready = True

        UpdateLanguage()
        LoadJoints()
    End Sub

    Public Overrides Sub UpdateLanguage()
        btnFindJoints.Text = Strings.FindJoints
        lblProfile.Text = Strings.Profile
        lblMethod.Text = Strings.JointIDMethod
        chkSkewedJoints.Text = Strings.SkewedJoints
        colType.HeaderText = Strings.Type
        mnuGridAdd.Text = Strings.Add
        mnuGridRemove.Text = Strings.Delete
        mnuGridClear.Text = Strings.Clear
        mnuGridCopy.Text = Strings.GridCopyToClipboard
        mnuGridPaste.Text = Strings.Paste
        ' The labels that name units come from the view model, which exists only with a file.
        If moViewModel IsNot Nothing Then
            lblNominalSpacing.Text = moViewModel.NominalSpacingLabel
            colLocation.HeaderText = moViewModel.LocationsLabel
            colSpacing.HeaderText = moViewModel.SpacingLabel
        End If
        chartSpacing.UpdateStrings()
    End Sub

    ''' <summary>
    ''' Fills the grid from the view model's rows, each row keeping its JointVM in Tag, and redraws
    ''' the chart.
    ''' </summary>
    Private Sub LoadJoints()
        If moViewModel Is Nothing Then Exit Sub
        Ready = False
        grdJoints.Rows.Clear()
        For Each loJoint As JointVM In moViewModel.Joints
            Dim liRow As Integer = grdJoints.Rows.Add(loJoint.Location.ToString(moViewModel.LocationFormat),
                                                      If(loJoint.Type Is Nothing, Nothing, loJoint.Type.Text),
                                                      loJoint.Spacing.ToString(moViewModel.SpacingFormat))
            grdJoints.Rows(liRow).Tag = loJoint
        Next
        Ready = True
        DrawChart()
    End Sub

    Private Sub DrawChart()
        If moViewModel Is Nothing OrElse moViewModel.SelectedProfile Is Nothing Then
            chartSpacing.Clear()
            Exit Sub
        End If
        JointSpacingChart.DrawSpacing(chartSpacing.Chart, moViewModel.CurrentFile, moViewModel.GetSelectedProfile().Joints, moViewModel.Units, False)
        JointSpacingChart.DrawNominalSpacing(chartSpacing.Chart, moEditor.NominalJointSpacing, moViewModel.MinimumLocation, moViewModel.MaximumLocation)
        chartSpacing.UpdateDefaultAxisRanges(True)
    End Sub

End Class
