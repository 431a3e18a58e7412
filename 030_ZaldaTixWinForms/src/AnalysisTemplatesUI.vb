' A WinForms dialog that shows the user's analysis templates in a tree grouped by analysis type,
' and lets the user import templates from a zip file or from previous templates, save them to a
' file, or reset them. The constructor binds the form to the view model, sets the localized
' captions, then builds the tree. Each import and each confirmed reset rebuilds the tree through
' LoadTemplates, which reads the workspace's template collection directly. Import outcomes go
' through ProcessImportResults, which reports how many templates were added and whether an error
' occurred.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports LORDATIX.UI.Win

Namespace Global.ZaldaTix.WinForms
    Partial Friend NotInheritable Class AnalysisTemplatesUI

        Friend Sub New(ByVal vm As AnalysisTemplatesVM)

            ' This call is required by the designer.
            Me.InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ViewModel = vm
            Me.AnalysisTemplatesVMBindingSource.DataSource = Me.ViewModel
            Utils.FollowPropertyChanged(Me.AnalysisTemplatesVMBindingSource, Me.ViewModel)
            Me.Text = Strings.AnalysisTemplates
            Me.btnAddFromFile.Text = Strings.ImportFromFileToolStripMenuItem
            Me.btnAddPrevious.Text = Strings.ImportPreviousTemplates
            Me.ttController.SetToolTip(Me.btnAddPrevious, Strings.ImportPreviousTemplatesHelp)
            Me.btnOK.Text = Strings.OK
            Me.btnReset.Text = Strings.Reset
            Me.btnSaveToFile.Text = Strings.SaveToFile

            ' The tree is built last, once the binding and captions are in place.
            Me.LoadTemplates()
        End Sub

#Region " Properties "

        Private Property ViewModel As AnalysisTemplatesVM

#End Region

#Region " Methods "

        Private Sub btnAddFromFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddFromFile.Click

            Using fd As New OpenFileDialog
                fd.InitialDirectory = Workspace.DialogPath
                fd.Filter = "Files (*.zip)|*.zip"
                fd.Title = String.Empty
                If fd.ShowDialog = DialogResult.OK Then
                    ' Remembers the folder of the chosen file so the next dialog opens there.
                    Workspace.DialogPath = Path.GetDirectoryName(fd.FileName)
                    ProcessImportResults(Me.ViewModel.AddFromFile(fd.FileName))
                End If
            End Using
        End Sub

        Private Sub btnAddPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddPrevious.Click
            ProcessImportResults(Me.ViewModel.AddPrevious())
        End Sub

        Private Sub btnSaveToFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveToFile.Click
            AnalysisTemplatesVM.SaveToFile(Utils.AskFileSaveName(Me, Strings.SaveToFile, Strings.AnalysisTemplates, String.Empty))
        End Sub

        Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click

            Using msgResult As New LORDATIX.UI.Win.MessageBoxEx
                msgResult.IconType = MessageBoxIcon.Exclamation
                msgResult.Message = Strings.ResetTemplates
                msgResult.AddButton(Strings.Yes, DialogResult.OK)
                msgResult.AddButton(Strings.Cancel, DialogResult.Cancel)
                ' The templates are reset and the tree rebuilt only when the user confirms; Cancel
                ' leaves both unchanged.
                If msgResult.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Me.ViewModel.Reset()
                    Me.LoadTemplates()
                End If
            End Using
        End Sub

        Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
            Me.Close()
        End Sub

        Private Sub LoadTemplates()

            ' BeginUpdate and EndUpdate suppress redrawing while every node is cleared and
            ' re-added.
            Me.tvTemplates.BeginUpdate()
            Me.tvTemplates.Nodes.Clear()

            Dim thisAnalNode As TreeNode
            ' Each selected analysis type gets one root node. Only templates of that type that are
            ' not originals are added beneath it, so templates of unselected types never appear.
            ' For example, with two selected types and three non-original templates of the first,
            ' the tree has two roots with three children under the first.
            For Each actType As eAnalysisType In Workspace.Options.SelectedAnalyses
                thisAnalNode = Me.tvTemplates.Nodes.Add(AnalysisType.ToString(actType))
                For Each thisTemplate As AnalysisTemplate In Workspace.AnalysisTemplates.Values
                    If thisTemplate.AnalysisType.GetValue = actType AndAlso Not thisTemplate.IsOriginal.GetValue Then
                        thisAnalNode.Nodes.Add(thisTemplate.Name.GetValue)
                    End If
                Next
            Next

            ' Sorts the root nodes and their children alphabetically by text.
            Me.tvTemplates.Sort()
            Me.tvTemplates.EndUpdate()
        End Sub

        Private Sub ProcessImportResults(ByVal results As AnalysisTemplateCollection.TemplateImportResults)

            ' Any nonzero count converts to True, so the tree is rebuilt only when something was
            ' imported.
            If results.ImportedCount Then
                Me.LoadTemplates()
            End If

            ' The message starts with the number imported, for example "3" followed by the
            ' localized success text.
            Dim msg As String = results.ImportedCount.ToString(CultureInfo.CurrentCulture) & Strings.SUCCESSFULLY_IMPORTED_COLON
            If results.Result = AnalysisTemplateCollection.eImportResult.Success Then
                LORDATIX.UI.Win.WindowsUtils.ShowMessageBox(Me, msg, Strings.AnalysisTemplates, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' Any result other than Success appends the error text on a new line and uses a
                ' warning icon. This happens even when some templates were imported, so "2" plus
                ' the error can be shown.
                msg &= LORDATIX.ControlChars.CrLf & Strings.AddTemplatesError
                LORDATIX.UI.Win.WindowsUtils.ShowMessageBox(Me, msg, Strings.AnalysisTemplates, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Sub

#End Region

    End Class
End Namespace
