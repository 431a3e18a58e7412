' Shows a wizard that collects text-reading settings for each file in a batch, adds the files to
' the project on a background worker, and then reports which files failed. Each file is held in a
' FileParams entry with its path, a parameter object and up to its first 100 lines. The file
' drop-down's selected index picks the entry that every input handler writes to. _Status.Ready
' stays false while controls are filled from code, so change events raised then don't write back
' into the parameters. Changing the decimal symbol or the start row recounts columns with
' CountColumns and rebuilds the column-type grid with LoadColumns. SetInputsState decides whether
' the Next button is enabled.
Imports LORDATIX
Imports LORDATIX.Common.Graphics
Imports LORDATIX.UI.Win
Imports ZaldaTix.Common
Imports LORDATIX.Profiles
Imports System.IO
Imports ZaldaTix.Common.Translations.Translator
Imports My.Resources
Imports ZaldaTix.Win.Managers
Imports ZaldaTix.Win

Namespace ZaldaTix.WinForms
    Friend NotInheritable Class frmImportFiles

        ''' <summary>
        ''' One file's path, its reader parameters and a preview of its leading lines, read once
        ''' when the entry is built.
        ''' </summary>
        Private Structure FileParams
            Public Filename As String
            Public Params As GenericTextReaderParams
            Public Lines As String()
            Sub New(Filename As String)
                Me.Filename = Filename
                Params = New GenericTextReaderParams
                Dim ln As String
                Dim lineList As New List(Of String)
                Dim sr As StreamReader
                Try
                    sr = New StreamReader(Filename)
                    ' Reads at most 100 lines, indices 0 to 99. A shorter file stops at the first
                    ' Nothing returned by ReadLine.
                    For i As Integer = 0 To 99
                        ln = sr.ReadLine()
                        If ln Is Nothing Then Exit For
                        lineList.Add(ln)
                    Next
                Catch ex As Exception
                    ' A failure while opening or reading only shows the message. The entry is
                    ' still built from whatever lines were read before the failure, which may be
                    ' none.
                    System.Windows.Forms.MessageBox.Show(ex.Message)
                Finally
                    If sr IsNot Nothing Then sr.Close()
                End Try
                ' Lines is assigned even after an exception, so CountColumns can test Length
                ' rather than Nothing.
                Me.Lines = lineList.ToArray()
            End Sub
        End Structure

#Region "Form Members"

        ''' <summary>
        ''' Entries are added to ddFile in list order by UpdateFileList, so the drop-down's
        ''' SelectedIndex indexes this list directly.
        ''' </summary>
        Private _FileParams As New List(Of FileParams)
        Private _Status As New Status
        ''' <summary>
        ''' Uses the drop-down's current index without checking it, so ChangeFile and LoadColumns
        ''' test for -1 before relying on it.
        ''' </summary>
        Private ReadOnly Property _SelectedFileParams As FileParams
            Get
                Return _FileParams(ddFile.SelectedIndex)
            End Get
        End Property

#End Region

#Region "Form Events"

        Public Sub New(ByVal Filenames As System.Collections.ObjectModel.ReadOnlyCollection(Of String))
            ' Kept false until construction ends, so handlers raised during designer
            ' initialisation return without touching any FileParams.
            _Status.Ready = False
            ' This call is required by the designer.
            Me.InitializeComponent()

            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog

            ' Add any initialization after the InitializeComponent() call.
            For Each Filename As String In Filenames
                ' Each FileParams constructor reads its preview lines here, before the form loads.
                _FileParams.Add(New FileParams(Filename))
            Next

            ' Sizes the row-indicator column to the measured width of a translated text in the
            ' message box font. The indicator shows row numbers (see
            ' gvFilePreview_CustomDrawRowIndicator).
            Me.gvFilePreview.IndicatorWidth = TextRenderer.MeasureText(TranslationTools.ToTranslation(eTranslation.Extended_StartsWithCharacter), System.Drawing.SystemFonts.MessageBoxFont).Width
            ' Lifts the start-row limit for now. ChangeFile later caps it at 100 to match the
            ' preview line limit.
            Me.udDataStartRow.Properties.MaxValue = Decimal.MaxValue
            _Status.Ready = True
        End Sub

        Private Sub frmImportFiles_Load(sender As Object, e As EventArgs) Handles Me.Load
            ' Each drop-down item pairs display text with its enum value, so SetCurrentItem and
            ' SelectedInt32Item can map between items and parameters.
            Me.ddDecimalSymbol.AddItem(Strings.Period.ToString, GenericTextReaderParams.eDecimalSymbol.Period)
            Me.ddDecimalSymbol.AddItem(Strings.Comma.ToString, GenericTextReaderParams.eDecimalSymbol.Comma)

            Me.ddSampleIntervalUnit.AddItem(UnitConversion.Unit(eUnit.Millimeters).ToString(), eUnit.Millimeters)
            Me.ddSampleIntervalUnit.AddItem(UnitConversion.Unit(eUnit.Inches).ToString(), eUnit.Inches)
            Me.ddSampleIntervalUnit.AddItem(UnitConversion.Unit(eUnit.Feet).ToString(), eUnit.Feet)
            Me.ddSampleIntervalUnit.AddItem(UnitConversion.Unit(eUnit.Meters).ToString(), eUnit.Meters)

            Me.ddElevationUnit.AddItem(UnitConversion.Unit(eUnit.Mils).ToString(), eUnit.Mils)
            Me.ddElevationUnit.AddItem(UnitConversion.Unit(eUnit.Inches).ToString(), eUnit.Inches)
            Me.ddElevationUnit.AddItem(UnitConversion.Unit(eUnit.Feet).ToString(), eUnit.Feet)
            Me.ddElevationUnit.AddItem(UnitConversion.Unit(eUnit.Millimeters).ToString(), eUnit.Millimeters)
            Me.ddElevationUnit.AddItem(UnitConversion.Unit(eUnit.Centimeters).ToString(), eUnit.Centimeters)
            Me.ddElevationUnit.AddItem(UnitConversion.Unit(eUnit.Meters).ToString(), eUnit.Meters)

            Me.ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.Left), eImportColumnType.Left))
            Me.ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.Center), eImportColumnType.Center))
            Me.ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.Right), eImportColumnType.Right))
            Me.ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.EventMarker), eImportColumnType.EventMarker))
            Me.ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.Latitude), eImportColumnType.Latitude))
            Me.ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.Longitude), eImportColumnType.Longitude))
            Me.ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.UnknownLocation), eImportColumnType.UnknownLocation))
            Me.ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.NotAProfile), eImportColumnType.NotAProfile))

            ' Sizes every file's ColumnLocations to its current split before the list is shown, so
            ' LoadColumns finds matching counts.
            For Each p As FileParams In _FileParams
                CountColumns(p)
            Next
            ' UpdateFileList sets SelectedIndex to 0, which raises SelectedIndexChanged and loads
            ' the first file through ChangeFile.
            UpdateFileList()
            Me.lblFile.Text = Strings.File
            Me.lblSampleInterval.Text = Strings.SampleInterval
            Me.lblSampleIntervalUnit.Text = Strings.SampleInterval & " " & Strings.Unit
            Me.lblElevationUnit.Text = Strings.Elevation & " " & Strings.Unit
            Me.gvColumnTypes.GroupPanelText = Strings.ProfileImportColumnType
            Me.lblDataStartRow.Text = Strings.DataStartingRow
            Me.lblDecimalSymbol.Text = Strings.DecimalSymbol
            Me.pgInputs.Text = Strings.FileImportWizard
            Me.pgProgress.Text = Strings.FileImportWizard
            Me.pgResults.Text = Strings.FileImportWizard
            Me.pgInputs.DescriptionText = Strings.Inputs
            Me.pgProgress.DescriptionText = Strings.ImportingFiles
            Me.pgResults.DescriptionText = Strings.Results

            ' Copies the label text set just above, so these lines must follow the label
            ' assignments.
            Me.ddFile.AccessibilityObject.Name = lblFile.Text
            Me.txtSampleInterval.AccessibilityObject.Name = lblSampleInterval.Text
            Me.ddSampleIntervalUnit.AccessibilityObject.Name = lblSampleIntervalUnit.Text
            Me.ddElevationUnit.AccessibilityObject.Name = lblElevationUnit.Text
            Me.ddDecimalSymbol.AccessibilityObject.Name = lblDecimalSymbol.Text
            Me.udDataStartRow.AccessibilityObject.Name = lblDataStartRow.Text

            SetInputsState()
        End Sub

        Private Sub bwImport_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwImport.DoWork
            ' DoWork runs off the UI thread, so the progress label is updated through Invoke with
            ' this delegate.
            Dim a As New Action(Of String)(AddressOf UpdateProgress)
            ' Stays set for the whole batch and is cleared in bwImport_RunWorkerCompleted.
            Application.Project.AddingMultipleFiles = True
            ' Walks the list from last to first with ListReverseEnumerator while successful
            ' entries are removed from it.
            For Each p As FileParams In New ListReverseEnumerator(_FileParams)
                Invoke(a, p.Filename)
                System.Windows.Forms.Application.DoEvents()
                ' A non-Nothing result from AddFile counts as success and drops the entry.
                ' Whatever remains in _FileParams afterwards is the set of failed files.
                If Application.Project.AddFile(p.Filename, p.Params) IsNot Nothing Then
                    _FileParams.Remove(p)
                End If
            Next
            e.Result = True
        End Sub

        Private Sub bwImport_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwImport.RunWorkerCompleted
            Application.Project.AddingMultipleFiles = False
            ' An empty list means every file was added. Back and Cancel are then disabled on the
            ' results page.
            If _FileParams.Count = 0 Then
                Me.pgResults.AllowBack = False
                Me.pgResults.AllowCancel = False
                Me.lblResults.Text = Strings.FileImportSuccess
            Else
                ' Otherwise the error text is followed by each failed file name on its own line.
                Me.lblResults.Text = Strings.FileImportError & ControlChars.CrLf
                For Each p As FileParams In _FileParams
                    Me.lblResults.Text &= Path.GetFileName(p.Filename) & ControlChars.CrLf
                Next
                ' Fills the file drop-down from the remaining entries and selects the first, so
                ' going Back shows a failed file.
                UpdateFileList()
            End If
            Me.wzImport.SetNextPage()
        End Sub

        Private Sub ddFile_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddFile.SelectedIndexChanged
            Trace.WriteLine("ddFile_SelectedIndexChanged")
            ChangeFile()
        End Sub

        Private Sub txtSampleInterval_TextChanged(sender As Object, e As EventArgs) Handles txtSampleInterval.TextChanged
            Trace.WriteLine("txtSampleInterval_TextChanged")
            If _Status.Ready Then
                Dim v As Single
                ' Only numeric text updates the stored interval. Other text leaves the old value
                ' in place, and SetInputsState then disables Next.
                If Math.IsNumeric(Me.txtSampleInterval.Text, v) Then _SelectedFileParams.Params.SampleInterval = v
                SetInputsState()
            End If
        End Sub

        Private Sub ddElevationUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddElevationUnit.SelectedIndexChanged
            Trace.WriteLine("ddElevationUnit_SelectedIndexChanged")
            If _Status.Ready Then
                ' The item value is stored as Int32 and is cast back to eUnit here.
                _SelectedFileParams.Params.ElevationUnit = CType(Me.ddElevationUnit.SelectedInt32Item().Value, eUnit)
                SetInputsState()
            End If
        End Sub

        Private Sub ddSampleIntervalUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddSampleIntervalUnit.SelectedIndexChanged
            Trace.WriteLine("ddSampleIntervalUnit_SelectedIndexChanged")
            If _Status.Ready Then
                _SelectedFileParams.Params.SampleIntervalUnit = CType(Me.ddSampleIntervalUnit.SelectedInt32Item().Value, eUnit)
                SetInputsState()
            End If
        End Sub

        Private Sub udDataStartRow_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles udDataStartRow.ValueChanged
            If Not _Status.Ready Then Exit Sub
            Trace.WriteLine("udDataStartRow_ValueChanged")
            ' The control shows 1-based rows, while DataStartLine is 0-based. For example, row 3
            ' becomes DataStartLine 2.
            _SelectedFileParams.Params.DataStartLine = Convert.ToInt32(Me.udDataStartRow.Value) - 1
            ' The start row changes which lines get split, so the column count may change. The
            ' columns are recounted before the grid is rebuilt.
            CountColumns(_SelectedFileParams)
            LoadColumns()
            ' Scrolls the preview so the chosen first data line is in view.
            Me.gvFilePreview.MakeRowVisible(_SelectedFileParams.Params.DataStartLine)
            SetInputsState()
        End Sub

        Private Sub ddDecimalSymbol_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddDecimalSymbol.SelectedIndexChanged
            If Not _Status.Ready Then Exit Sub
            Trace.WriteLine("ddDecimalSymbol_SelectedIndexChanged")
            ' The decimal symbol is passed to SplitToColumns, so it can change the column split.
            ' That is why the columns are recounted and reloaded here.
            _SelectedFileParams.Params.DecimalSymbol = CType(Me.ddDecimalSymbol.SelectedInt32Item().Value, GenericTextReaderParams.eDecimalSymbol)
            CountColumns(_SelectedFileParams)
            LoadColumns()
            SetInputsState()
        End Sub

        Private Sub ddColumnType_EditValueChanged(sender As Object, e As EventArgs) Handles ddColumnType.EditValueChanged
            Trace.WriteLine("ddColumnType_EditValueChanged")
            ' PostEditor pushes the chosen type into the grid cell right away, which raises
            ' CellValueChanged without waiting for focus to leave.
            Me.gvColumnTypes.PostEditor()
        End Sub

        Private Sub gvColumnTypes_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles gvColumnTypes.CellValueChanged
            If Not _Status.Ready Then Exit Sub
            ' Rebuilds ColumnLocations from every grid row in order, so grid row i sets the type
            ' of split column i. Each cell holds a ListItem whose Value is the enum.
            _SelectedFileParams.Params.ColumnLocations.Clear()
            Dim ct As eImportColumnType
            For i As Integer = 0 To Me.gvColumnTypes.RowCount - 1
                ct = DirectCast(Me.gvColumnTypes.GetRowCellValue(i, Me.gvColumnTypes.Columns(0)), ListItem(Of eImportColumnType)).Value
                _SelectedFileParams.Params.ColumnLocations.Add(ct)
            Next
            SetInputsState()
        End Sub

        Private Sub gvFilePreview_CustomDrawRowIndicator(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowIndicatorCustomDrawEventArgs) Handles gvFilePreview.CustomDrawRowIndicator
            If e.Info.IsRowIndicator Then
                ' RowHandle is 0-based. Adding 1 makes the preview numbers match the 1-based
                ' udDataStartRow value.
                e.Info.DisplayText = (e.RowHandle + 1).ToString(Globalization.CultureInfo.CurrentCulture)
                e.Info.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
                ' Clears the indicator image so only the row number is drawn.
                e.Info.ImageIndex = -1
            End If
        End Sub

        Private Sub pgInputs_PageCommit(ByVal sender As Object, ByVal e As System.EventArgs) Handles pgInputs.PageCommit
            ' Runs when the inputs page is committed. The import then runs in the background, and
            ' bwImport_RunWorkerCompleted moves the wizard to the results page.
            Me.bwImport.RunWorkerAsync()
        End Sub

        Private Sub wzImport_CancelClick(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles wzImport.CancelClick
            Trace.WriteLine("wzImport_CancelClick")
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        Private Sub wzImport_PrevClick(sender As Object, e As DevExpress.XtraWizard.WizardCommandButtonClickEventArgs) Handles wzImport.PrevClick
            Trace.WriteLine("wzImport_PrevClick")
            ' Back on the results page jumps straight to the inputs page, skipping the progress
            ' page. Setting Handled stops the wizard's own navigation.
            If e.Page.Name = Me.pgResults.Name Then
                Me.wzImport.SelectedPage = Me.pgInputs
                e.Handled = True
            End If
        End Sub

#End Region

#Region "Form Routines"

        ''' <summary>
        ''' Covers the parent with a 20%-opacity window owned by the parent and shows this dialog
        ''' modally over it. The Using block disposes the dimmer once the dialog closes.
        ''' </summary>
        Public Function ShowDialogWithDimmer(ByVal Parent As System.Windows.Forms.Form) As DialogResult
            Dim dr As DialogResult
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            Using dimmer As New DimmerWindow
                dimmer.DesktopBounds = Parent.DesktopBounds
                dimmer.Opacity = 0.2
                dimmer.Owner = Parent
                dimmer.Visible = True
                dr = Me.ShowDialog(dimmer)
            End Using
            Return dr
        End Function

        ''' <summary>
        ''' Next is enabled only when the interval parses to a nonzero number, both unit drop-downs
        ''' have a selection, and the selected file's parameters report ContainsProfiles. For
        ''' example, "0" or "abc" in the interval box disables Next.
        ''' </summary>
        Private Sub SetInputsState()
            Dim v As Single
            Dim state As Boolean = True
            If state Then
                If Math.IsNumeric(Me.txtSampleInterval.Text, v) Then
                    state = v <> 0
                Else
                    state = False
                End If
            End If
            If state Then state = Me.ddSampleIntervalUnit.SelectedIndex <> -1
            If state Then state = Me.ddElevationUnit.SelectedIndex <> -1
            If state Then state = _SelectedFileParams.Params.ContainsProfiles
            Me.pgInputs.AllowNext = state
        End Sub

#End Region

#Region "File Tab"

        Private Sub UpdateFileList()
            For Each p As FileParams In _FileParams
                Me.ddFile.AddItem(IO.Path.GetFileName(p.Filename), p.Filename)
            Next
            Me.ddFile.SelectedIndex = 0
        End Sub

#End Region

#Region "Input Tab"

        Private Sub ChangeFile()
            If Me.ddFile.SelectedIndex <> -1 Then
                Dim fp As FileParams = _SelectedFileParams
                ' Ready is cleared while the controls are loaded from fp, so their change events
                ' don't write the same values back or recount columns.
                _Status.Ready = False
                Me.txtSampleInterval.Text = fp.Params.SampleInterval.ToString(Globalization.CultureInfo.CurrentCulture)
                Me.ddDecimalSymbol.SetCurrentItem(fp.Params.DecimalSymbol)
                Me.ddElevationUnit.SetCurrentItem(fp.Params.ElevationUnit)
                Me.ddSampleIntervalUnit.SetCurrentItem(fp.Params.SampleIntervalUnit)
                Me.grdFilePreview.DataSource = fp.Lines
                ' Converts the 0-based DataStartLine to the control's 1-based value. For example,
                ' 0 shows as 1.
                Me.udDataStartRow.Value = 1 + fp.Params.DataStartLine
                ' 100 matches the number of lines FileParams reads for the preview.
                Me.udDataStartRow.Properties.MaxValue = 100
                _Status.Ready = True
                fp = Nothing
            End If
            ' Runs even with no selection, in which case LoadColumns clears the column-type grid.
            LoadColumns()
        End Sub

#End Region

#Region "Progress Tab"

        Private Sub UpdateProgress(ByVal s As String)
            Me.lblProgress.Text = Strings.Importing & " " & Path.GetFileName(s)
        End Sub

#End Region

#Region "Results Tab"

        ''' <summary>
        ''' Keeps ColumnLocations at one entry per split column. If the count already matches, the
        ''' user's choices are kept. Otherwise every entry is reset to UnknownLocation: two stored
        ''' types against three split columns become three UnknownLocation entries. No lines or no
        ''' columns empties the list.
        ''' </summary>
        Private Shared Sub CountColumns(ByVal fp As FileParams)
            Dim allCols As IList(Of String())
            ' Skipped for a file with no lines, which leaves allCols Nothing and so takes the
            ' clearing branch below.
            If fp.Lines.Length > 0 Then allCols = Utility.SplitToColumns(fp.Lines, fp.Params.DecimalSymbolToString, fp.Params.DataStartLine)
            If allCols Is Nothing OrElse allCols.Count = 0 Then
                fp.Params.ColumnLocations.Clear()
            ElseIf allCols.Count <> fp.Params.ColumnLocations.Count Then
                fp.Params.ColumnLocations.Clear()
                For i As Integer = 0 To allCols.Count - 1
                    fp.Params.ColumnLocations.Add(eImportColumnType.UnknownLocation)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds a two-column table: the editable type of each column, and sample text taken from
        ''' the first split value of that column.
        ''' </summary>
        Private Sub LoadColumns()
            Dim row As DataRow
            Dim dt As DataTable
            Dim ct As eImportColumnType
            Me.gvColumnTypes.Columns.Clear()
            ' With no selection or no columns, the grid is unbound and left empty.
            If Me.ddFile.SelectedIndex = -1 OrElse _SelectedFileParams.Params.ColumnLocations.Count = 0 Then
                Me.grdColumnTypes.DataSource = Nothing
                Exit Sub
            End If

            Dim allCols As IList(Of String()) = Utility.SplitToColumns(_SelectedFileParams.Lines, _SelectedFileParams.Params.DecimalSymbolToString, _SelectedFileParams.Params.DataStartLine)

            'Load column types
            dt = New DataTable()
            dt.Locale = Globalization.CultureInfo.CurrentCulture
            dt.Columns.Add(Strings.Type, GetType(ListItem(Of eImportColumnType)))
            dt.Columns.Add(Strings.Text, GetType(String))
            For i As Integer = 0 To _SelectedFileParams.Params.ColumnLocations.Count - 1
                ct = _SelectedFileParams.Params.ColumnLocations(i)
                row = dt.Rows.Add()
                row(0) = New ListItem(Of eImportColumnType)(ImportColumnType.ToString(ct), ct)
                ' Indexing allCols by i relies on CountColumns having sized ColumnLocations from
                ' the same split. The sample text is trimmed and left blank when the value is
                ' Nothing.
                If allCols(i)(0) IsNot Nothing Then row(1) = allCols(i)(0).Trim()
            Next

            ' Brackets the source swap and column setup so the view refreshes once, at
            ' EndDataUpdate.
            Me.gvColumnTypes.BeginDataUpdate()
            Me.grdColumnTypes.DataSource = dt
            Me.gvColumnTypes.PopulateColumns()
            ' The type column uses the ddColumnType drop-down as its editor. The sample text
            ' column is made read-only.
            Me.gvColumnTypes.Columns(0).ColumnEdit = Me.ddColumnType
            Me.gvColumnTypes.Columns(1).OptionsColumn.AllowEdit = False
            Me.gvColumnTypes.Columns(1).OptionsColumn.ReadOnly = True
            Me.gvColumnTypes.EndDataUpdate()
            ' BestFit runs after EndDataUpdate, so the width is measured from the loaded rows.
            Me.gvColumnTypes.Columns(0).BestFit()
        End Sub

#End Region


    End Class
End Namespace
