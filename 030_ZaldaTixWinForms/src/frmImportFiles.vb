' A wizard dialog previews text data files, lets the user set how each one is read, and then
' imports them into the workspace project. The constructor reads up to 100 lines of each file into
' a FileParams and sizes its column list from the data start line. It sets the shared
' _Status.Ready flag last, and every input handler checks that flag so that filling controls from
' code does not write back into the settings. Choosing a file goes through the SelectedFile
' setter, which shows that file's preview, loads its settings into the controls and rebuilds the
' column-type grid. Each edit updates SelectedParams and calls SetInputsState to decide whether
' Next is enabled. Committing the inputs page reads every file on a worker thread and keeps only
' the failed files in the list.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraWizard
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Workspace
Imports ZaldaTix.Languages
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports LORDATIX.UI.Win

Friend NotInheritable Class frmImportFiles

    ''' <summary>
    ''' Holds one file's path, its own reader settings and a preview of at most MaxLines lines, read
    ''' once at construction. Column counting and both grids work from this preview only, never from
    ''' the rest of the file.
    ''' </summary>
    Private NotInheritable Class FileParams

        Friend Const MaxLines As Integer = 100

        Public ReadOnly Property Filename As String
        Public ReadOnly Property TextReaderParams As GenericTextReaderParams
        Public ReadOnly Lines As ReadOnlyCollection(Of String)

        Public Sub New(asFilename As String)
            Dim loFileLines As New List(Of String)(MaxLines)
            _Filename = asFilename
            _TextReaderParams = New GenericTextReaderParams()
            ' If opening or reading fails, the error is logged and shown, and the object is still
            ' built with whatever lines were read before the failure, possibly none. The file
            ' therefore stays in the list with a short or empty preview.
            Try
                Dim loStream = New StreamReader(asFilename)
                Using loStream

                    Dim lnLineCount As Integer = 1
                    Dim lsCurrentLineText As String

                    ' lnLineCount starts at 1 and is incremented after each stored line, so the
                    ' loop stops after exactly MaxLines lines: after the 100th line it becomes 101
                    ' and the condition fails. End of file, when ReadLine returns Nothing, ends it
                    ' sooner.
                    Do
                        lsCurrentLineText = loStream.ReadLine()
                        If lsCurrentLineText Is Nothing Then Exit Do
                        loFileLines.Add(lsCurrentLineText)
                        lnLineCount += 1
                    Loop While lnLineCount <= MaxLines
                End Using
            Catch ex As Exception
                Instrumentation.AddException(ex, GetType(frmImportFiles))
                MessageBox.Show(ex.Message, Strings.ZaldaTix, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            Lines = New ReadOnlyCollection(Of String)(loFileLines)
        End Sub
    End Class

    Private ReadOnly _DataFileProcessor As DataFileProcessor
    Private ReadOnly _Files As New List(Of FileParams)
    ''' <summary>
    ''' Ready starts False so that control events raised while the constructor fills the controls
    ''' are ignored. LoadParams clears and sets it again for the same reason.
    ''' </summary>
    Private ReadOnly _Status As New Status() With {.Ready = False}
    ''' <summary>
    ''' Computed once in the constructor and reapplied to the type column every time LoadColumns
    ''' rebuilds the grid.
    ''' </summary>
    Private ReadOnly _MaxColumnTypeWidth As Integer

    ''' <summary>
    ''' Refers to the same object as the selected file's TextReaderParams, so handlers that write to
    ''' it change that file's settings directly.
    ''' </summary>
    Private Property SelectedParams As GenericTextReaderParams
    Private Property UseSameSettings As Boolean

    Private _SelectedFile As FileParams
    Private Property SelectedFile() As FileParams
        Get
            Return _SelectedFile
        End Get
        Set(value As FileParams)
            If _SelectedFile IsNot value Then
                ' SelectedParams still refers to the outgoing file's settings at this point. With
                ' shared settings on, they are copied into the incoming file before it is shown,
                ' so the user's current choices carry over. No copy happens when either side is
                ' Nothing.
                If UseSameSettings AndAlso SelectedFile IsNot Nothing AndAlso value IsNot Nothing Then CopyParams(SelectedParams, value.TextReaderParams)

                _SelectedFile = value

                ' When value is Nothing, the preview source and SelectedParams keep their previous
                ' values. LoadColumns then clears the column grid because SelectedFile is Nothing.
                If SelectedFile IsNot Nothing Then
                    grdFilePreview.DataSource = SelectedFile.Lines
                    SelectedParams = SelectedFile.TextReaderParams
                    LoadParams()
                End If
                LoadColumns()
            End If
        End Set
    End Property

    Private Sub frmImportFiles_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UpdateFileList()
    End Sub

    Private Sub chkUseSameSettings_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseSameSettings.CheckedChanged
        UseSameSettings = chkUseSameSettings.Checked
        ' Only revalidates. Turning the option on copies no settings until the user switches files
        ' or commits the page.
        If _Status.Ready Then SetInputsState()
    End Sub

    Private Sub ddFile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddFile.SelectedIndexChanged
        If ddFile.SelectedIndex = -1 Then
            SelectedFile = Nothing
        Else
            SelectedFile = _Files(ddFile.SelectedIndex)
        End If
    End Sub

    Private Sub txtSampleInterval_TextChanged(sender As Object, e As EventArgs) Handles txtSampleInterval.TextChanged
        If _Status.Ready Then
            Dim lnSampleInterval As Single
            ' Text that does not parse leaves the stored interval unchanged. SetInputsState parses
            ' the text again and disables Next, so an unparsable entry cannot be committed.
            If Single.TryParse(txtSampleInterval.Text, lnSampleInterval) Then
                SelectedParams.SampleInterval = lnSampleInterval
            End If

            SetInputsState()
        End If
    End Sub

    Private Sub ddElevationUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddElevationUnit.SelectedIndexChanged
        If _Status.Ready Then
            SelectedParams.ElevationUnit = CType(ddElevationUnit.SelectedInt32Item().Value, Units.eUnit)
            SetInputsState()
        End If
    End Sub

    Private Sub ddSampleIntervalUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddSampleIntervalUnit.SelectedIndexChanged
        If _Status.Ready Then
            SelectedParams.SampleIntervalUnit = CType(ddSampleIntervalUnit.SelectedInt32Item().Value, Units.eUnit)
            SetInputsState()
        End If
    End Sub

    Private Sub udDataStartRow_ValueChanged(sender As Object, e As EventArgs) Handles udDataStartRow.ValueChanged
        If _Status.Ready Then
            ' The spinner shows 1-based row numbers, while DataStartLine is 0-based. For example,
            ' row 5 stores 4.
            Dim lnDataStartLine As Integer = Convert.ToInt32(udDataStartRow.Value) - 1
            SelectedParams.DataStartLine = lnDataStartLine
            ' A different start row can split into a different number of columns, so the column
            ' list is recounted before the grid is rebuilt. The preview is then scrolled to the
            ' chosen row.
            InitializeColumns(SelectedFile.Lines, SelectedParams)
            LoadColumns()
            gvFilePreview.MakeRowVisible(lnDataStartLine)
            SetInputsState()
        End If
    End Sub

    Private Sub ddDecimalSymbol_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddDecimalSymbol.SelectedIndexChanged
        If _Status.Ready Then
            SelectedParams.DecimalSymbol = CType(ddDecimalSymbol.SelectedInt32Item().Value, GenericTextReaderParams.eDecimalSymbol)
            ' The decimal symbol is passed to the column counter, so the same row may yield a
            ' different column count. The column list is therefore recomputed.
            InitializeColumns(SelectedFile.Lines, SelectedParams)
            LoadColumns()
            SetInputsState()
        End If
    End Sub

    Private Sub ddColumnType_EditValueChanged(sender As Object, e As EventArgs) Handles ddColumnType.EditValueChanged
        ' Posting the editor commits the drop-down choice to the cell at once, so CellValueChanged
        ' fires on selection rather than when the cell loses focus.
        gvColumnTypes.PostEditor()
    End Sub

    Private Sub gvColumnTypes_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles gvColumnTypes.CellValueChanged
        If _Status.Ready Then
            ' The whole list is rebuilt from the grid rows in order, because grid row n describes
            ' column n of the data line.
            SelectedParams.ColumnLocations.Clear()
            For lnRow As Integer = 0 To gvColumnTypes.RowCount - 1
                Dim loColumnType As eImportColumnType = CType(gvColumnTypes.GetRowCellValue(lnRow, gvColumnTypes.Columns(0)), ListItem(Of eImportColumnType)).Value
                SelectedParams.ColumnLocations.Add(loColumnType)
            Next
            SetInputsState()
        End If
    End Sub

    Private Sub gvFilePreview_CustomDrawRowIndicator(sender As Object, e As RowIndicatorCustomDrawEventArgs) Handles gvFilePreview.CustomDrawRowIndicator
        If e.Info.IsRowIndicator Then
            ' Shows 1-based line numbers that match the data start row spinner; row handle 0 shows
            ' 1.
            e.Info.DisplayText = (e.RowHandle + 1).ToString(CultureInfo.CurrentCulture)
            e.Info.Appearance.TextOptions.HAlignment = HorzAlignment.Far
            e.Info.ImageIndex = -1
        End If
    End Sub

    Private Sub wzImport_CancelClick(sender As Object, e As CancelEventArgs) Handles wzImport.CancelClick
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub wzImport_PrevClick(sender As Object, e As WizardCommandButtonClickEventArgs) Handles wzImport.PrevClick
        ' Going back from the results page jumps straight to the inputs page and skips the
        ' progress page. Setting Handled stops the wizard's own navigation.
        If e.Page.Name = pgResults.Name Then
            wzImport.SelectedPage = pgInputs
            e.Handled = True
        End If
    End Sub

    Public Sub New(aoFiles As IEnumerable(Of String), aDataFileProcessor As DataFileProcessor)
        InitializeComponent()

        Font = SystemFonts.MessageBoxFont
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        ' The indicator is sized to the rendered width of four digits, which covers every preview
        ' line number up to MaxLines.
        gvFilePreview.IndicatorWidth = TextRenderer.MeasureText("8888", SystemFonts.MessageBoxFont).Width

        ' The start row can never point past the preview lines.
        udDataStartRow.Properties.MaxValue = FileParams.MaxLines

        ddDecimalSymbol.AddItem(Strings.Period, GenericTextReaderParams.eDecimalSymbol.Period)
        ddDecimalSymbol.AddItem(Strings.Comma, GenericTextReaderParams.eDecimalSymbol.Comma)


        ddSampleIntervalUnit.AddItem(Units.UnitConversion.Units(Units.eUnit.Feet).ToString, Units.eUnit.Feet)
        ddSampleIntervalUnit.AddItem(Units.UnitConversion.Units(Units.eUnit.Meters).ToString, Units.eUnit.Meters)
        ddSampleIntervalUnit.AddItem(Units.UnitConversion.Units(Units.eUnit.Millimeters).ToString, Units.eUnit.Millimeters)
        ddSampleIntervalUnit.AddItem(Units.UnitConversion.Units(Units.eUnit.Yards).ToString, Units.eUnit.Yards)

        ddElevationUnit.AddItem(Units.UnitConversion.Units(Units.eUnit.Inches).ToString, Units.eUnit.Inches)
        ddElevationUnit.AddItem(Units.UnitConversion.Units(Units.eUnit.Feet).ToString, Units.eUnit.Feet)
        ddElevationUnit.AddItem(Units.UnitConversion.Units(Units.eUnit.Meters).ToString, Units.eUnit.Meters)
        ddElevationUnit.AddItem(Units.UnitConversion.Units(Units.eUnit.Millimeters).ToString, Units.eUnit.Millimeters)
        ddElevationUnit.AddItem(Units.UnitConversion.Units(Units.eUnit.Centimeters).ToString, Units.eUnit.Centimeters)
        ddElevationUnit.AddItem(Units.UnitConversion.Units(Units.eUnit.Yards).ToString, Units.eUnit.Yards)


        ' Must run before the width calculation, which measures the items this call adds to
        ' ddColumnType.
        LoadColumnTypes()
        _MaxColumnTypeWidth = CalculateMaxColumnTypeWidth()

        _DataFileProcessor = aDataFileProcessor

        ' Each file's column list is sized from its own preview at its default start line before
        ' any file is selected.
        For Each lsFile As String In aoFiles
            Dim loFile As New FileParams(lsFile)
            InitializeColumns(loFile.Lines, loFile.TextReaderParams)
            _Files.Add(loFile)
        Next
        UseSameSettings = False
        chkUseSameSettings.Checked = UseSameSettings

        SetInputsState()

        lblFile.Text = Strings.File
        lblSampleInterval.Text = Strings.SampleInterval
        lblSampleIntervalUnit.Text = Strings.SampleInterval + " " + Strings.Unit
        lblElevationUnit.Text = Strings.Elevation + " " + Strings.Unit
        gvColumnTypes.GroupPanelText = Strings.ProfileImportColumnType
        lblDataStartRow.Text = Strings.DataStartingRow
        lblDecimalSymbol.Text = Strings.DecimalSymbol

        pgInputs.Text = Strings.FileImportWizard
        pgProgress.Text = Strings.FileImportWizard
        pgResults.Text = Strings.FileImportWizard

        pgInputs.DescriptionText = Strings.Inputs
        pgProgress.DescriptionText = Strings.ImportingFiles
        pgResults.DescriptionText = Strings.Results

        chkUseSameSettings.Text = "Use same setting for all files"

        ddFile.AccessibilityObject.Name = lblFile.Text
        txtSampleInterval.AccessibilityObject.Name = lblSampleInterval.Text
        ddSampleIntervalUnit.AccessibilityObject.Name = lblSampleIntervalUnit.Text
        ddElevationUnit.AccessibilityObject.Name = lblElevationUnit.Text
        ddDecimalSymbol.AccessibilityObject.Name = lblDecimalSymbol.Text
        udDataStartRow.AccessibilityObject.Name = lblDataStartRow.Text

        ' Set only after every control is filled. The first file is selected later, in Load, where
        ' LoadParams manages the flag itself.
        _Status.Ready = True
    End Sub

    ''' <summary>
    ''' Returns the widest item text, rendered in the grid's font, plus 32 pixels. For example, a
    ''' widest text of 90 pixels gives 122.
    ''' </summary>
    Private Function CalculateMaxColumnTypeWidth() As Integer
        Dim lnWidth As Integer
        For Each loType As ListItem(Of eImportColumnType) In ddColumnType.Items
            lnWidth = Math.Max(lnWidth, TextRenderer.MeasureText(loType.Text, grdColumnTypes.Font).Width)
        Next
        Return lnWidth + 32
    End Function

    ''' <summary>
    ''' The selected file's own params are skipped by reference. Copying an object onto itself would
    ''' clear its ColumnLocations before they were read back, leaving the list empty.
    ''' </summary>
    Private Sub CopyCurrentParamsToAll()
        For Each loTarget As FileParams In _Files
            If SelectedParams IsNot loTarget.TextReaderParams Then
                CopyParams(SelectedParams, loTarget.TextReaderParams)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies each value and refills the target's own column list rather than sharing the source
    ''' list. Later edits to one file's columns therefore do not change another's.
    ''' </summary>
    Private Shared Sub CopyParams(source As GenericTextReaderParams, target As GenericTextReaderParams)
        target.DataStartLine = source.DataStartLine
        target.DecimalSymbol = source.DecimalSymbol
        target.ElevationUnit = source.ElevationUnit
        target.SampleInterval = source.SampleInterval
        target.SampleIntervalUnit = source.SampleIntervalUnit

        target.ColumnLocations.Clear()
        For Each loColumnType As eImportColumnType In source.ColumnLocations
            target.ColumnLocations.Add(loColumnType)
        Next
    End Sub

    ''' <summary>
    ''' The column count comes from the line at DataStartLine, and a start line outside the preview
    ''' gives 0 and clears the list. If the count matches the existing list, the user's column
    ''' choices are kept. Otherwise the list is reset, for example from 3 entries to 4
    ''' UnknownLocation entries when the line now splits into 4 fields.
    ''' </summary>
    Private Shared Sub InitializeColumns(aLines As ReadOnlyCollection(Of String), aParams As GenericTextReaderParams)
        Dim lnColumnCount As Integer
        If aParams.DataStartLine >= 0 AndAlso aParams.DataStartLine < aLines.Count Then
            lnColumnCount = DelimitedTextParser.CountColumns(aLines(aParams.DataStartLine), aParams.DecimalSymbolToString)
        End If

        If lnColumnCount = 0 Then
            aParams.ColumnLocations.Clear()
        ElseIf lnColumnCount <> aParams.ColumnLocations.Count Then
            aParams.ColumnLocations.Clear()
            For lnIndex As Integer = 1 To lnColumnCount
                aParams.ColumnLocations.Add(eImportColumnType.UnknownLocation)
            Next
        End If
    End Sub

    Private Sub LoadColumns()
        gvColumnTypes.Columns.Clear()
        ' No grid is shown when no file is selected or no columns were found.
        If SelectedFile Is Nothing OrElse SelectedParams.ColumnLocations.Count = 0 Then
            grdColumnTypes.DataSource = Nothing
            Return
        End If

        ' The table has one row per data column: its chosen type, and the text of that field on
        ' the data start line as a sample.
        If SelectedParams.DataStartLine >= 0 AndAlso SelectedParams.DataStartLine < SelectedFile.Lines.Count Then
            Dim loTable As New DataTable()
            loTable.Locale = CultureInfo.CurrentCulture
            loTable.Columns.Add(Strings.Type, GetType(ListItem(Of eImportColumnType)))
            loTable.Columns.Add(Strings.Text, GetType(String))

            Try
                Dim loLine As IReadOnlyList(Of String) = New DelimitedTextParser(SelectedParams.DecimalSymbolToString).Read(SelectedFile.Lines(SelectedParams.DataStartLine).Trim())
                For lnCol As Integer = 0 To SelectedParams.ColumnLocations.Count - 1
                    Dim loType As eImportColumnType = SelectedParams.ColumnLocations(lnCol)
                    Dim loDataRow As DataRow = loTable.Rows.Add()
                    loDataRow(0) = New ListItem(Of eImportColumnType)(ImportColumnType.ToString(loType), loType)
                    ' A field the parser did not return leaves the text cell empty instead of
                    ' indexing past the parsed list.
                    If lnCol < loLine.Count AndAlso loLine(lnCol) IsNot Nothing Then
                        loDataRow(1) = loLine(lnCol).Trim()
                    End If
                Next
            Catch ex As Exception
                ' On a parse failure the grid gets the table with headers but no rows, and the
                ' error is logged rather than shown.
                loTable.Rows.Clear()
                Instrumentation.AddException(ex, GetType(frmImportFiles))
            End Try

            ' PopulateColumns recreates the grid columns from the table. The type column gets the
            ' drop-down editor and the sample column is made read-only. The width is set after
            ' EndDataUpdate so the rebuilt column keeps it.
            gvColumnTypes.BeginDataUpdate()
            grdColumnTypes.DataSource = loTable
            gvColumnTypes.PopulateColumns()
            gvColumnTypes.Columns(0).ColumnEdit = ddColumnType
            gvColumnTypes.Columns(0).OptionsColumn.AllowSize = False

            gvColumnTypes.Columns(1).OptionsColumn.AllowEdit = False
            gvColumnTypes.Columns(1).OptionsColumn.AllowSize = False
            gvColumnTypes.Columns(1).OptionsColumn.[ReadOnly] = True
            gvColumnTypes.EndDataUpdate()
            gvColumnTypes.Columns(0).Width = _MaxColumnTypeWidth
        End If
    End Sub

    ''' <summary>
    ''' The order of these items is the order shown in the type drop-down. It also sets which texts
    ''' CalculateMaxColumnTypeWidth measures.
    ''' </summary>
    Private Sub LoadColumnTypes()
        ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.Left), eImportColumnType.Left))
        ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.Center), eImportColumnType.Center))
        ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.Right), eImportColumnType.Right))
        ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.Longitude), eImportColumnType.Longitude))
        ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.Latitude), eImportColumnType.Latitude))
        ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.EventMarker), eImportColumnType.EventMarker))
        ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.NotAProfile), eImportColumnType.NotAProfile))
        ddColumnType.Items.Add(New ListItem(Of eImportColumnType)(ImportColumnType.ToString(eImportColumnType.UnknownLocation), eImportColumnType.UnknownLocation))
    End Sub

    ''' <summary>
    ''' Ready is cleared while the controls are filled, so their change handlers neither write back
    ''' into SelectedParams nor recount columns partway through loading.
    ''' </summary>
    Private Sub LoadParams()
        _Status.Ready = False
        txtSampleInterval.Text = SelectedParams.SampleInterval.ToString(CultureInfo.CurrentCulture)
        ddDecimalSymbol.SetCurrentItem(SelectedParams.DecimalSymbol)
        ddElevationUnit.SetCurrentItem(SelectedParams.ElevationUnit)
        ddSampleIntervalUnit.SetCurrentItem(SelectedParams.SampleIntervalUnit)
        udDataStartRow.Value = 1 + SelectedParams.DataStartLine
        _Status.Ready = True
    End Sub

    ''' <summary>
    ''' Next is enabled only when the interval parses to a nonzero number, both units are chosen and
    ''' the selected file's settings contain profiles. With shared settings only the selected
    ''' settings must be valid, since they will be copied to all files. Otherwise every file whose
    ''' settings contain profiles must be valid, and files without profiles are not checked.
    ''' </summary>
    Private Sub SetInputsState()
        Dim lnSampleInterval As Single
        Dim lbInputsValid As Boolean = True

        If lbInputsValid Then lbInputsValid = Single.TryParse(txtSampleInterval.Text, lnSampleInterval) AndAlso lnSampleInterval <> 0.0
        If lbInputsValid Then lbInputsValid = ddSampleIntervalUnit.SelectedIndex <> -1
        If lbInputsValid Then lbInputsValid = ddElevationUnit.SelectedIndex <> -1
        If lbInputsValid Then lbInputsValid = SelectedParams.ContainsProfiles()

        If lbInputsValid Then
            If UseSameSettings Then
                lbInputsValid = SelectedParams.IsValid()
            Else
                lbInputsValid = _Files.Where(Function(item As FileParams) item.TextReaderParams.ContainsProfiles()).All(Function(item As FileParams) item.TextReaderParams.IsValid)
            End If
        End If

        pgInputs.AllowNext = lbInputsValid
    End Sub

    Private Sub UpdateFileList()
        ddFile.Clear()
        For Each aoParams As FileParams In _Files
            ddFile.AddItem(Path.GetFileName(aoParams.Filename), aoParams.Filename)
        Next
        ' Selecting index 0 raises SelectedIndexChanged, which loads the first file through the
        ' SelectedFile setter.
        ddFile.SelectedIndex = 0
    End Sub
    Private Sub UpdateProgress(asFile As String)
        lblProgress.Text = Strings.Importing + " " + Path.GetFileName(asFile)
    End Sub

    Private Async Sub pgInputs_PageCommit(sender As Object, e As EventArgs) Handles pgInputs.PageCommit
        ' Shared settings are copied to every file once here, so each file is read with them.
        If UseSameSettings Then CopyCurrentParamsToAll()


        Workspace.Project.AddingMultipleFiles = True
        ' Runs backward so that removing an imported file from _Files does not shift the indices
        ' of files not yet visited.
        For lnFileIndex As Integer = _Files.Count - 1 To 0 Step -1
            Dim loParams As FileParams = _Files(lnFileIndex)
            UpdateProgress(loParams.Filename)

            Dim loDataFile As New DataFile()
            Dim lnResult As Integer = Nothing
            Try
                ' Each file is read on a worker thread, so the form stays responsive and keeps
                ' showing progress. Any exception leaves lnResult at 0, which counts the file as
                ' failed.
                lnResult = Await Task.Run(Function() GenericTextReader.Read(loDataFile, loParams.Filename, loParams.TextReaderParams, _DataFileProcessor))
            Catch
            End Try
            ' Only a result of 1 counts as success. The file is then added to the project, back on
            ' the form's thread after the await, and removed from the pending list.
            If lnResult = 1 Then
                Workspace.Project.AddFile(loDataFile)
                _Files.Remove(loParams)
            End If
        Next
        Workspace.Project.AddingMultipleFiles = False

        ' When every file was imported, Back and Cancel are disabled on the results page.
        ' Otherwise the failed names are listed and the drop-down is refilled with only those
        ' files, so going back lets the user adjust their settings and commit again.
        If _Files.Count = 0 Then
            pgResults.AllowBack = False
            pgResults.AllowCancel = False
            lblResults.Text = Strings.FileImportSuccess
        Else
            lblResults.Text = Strings.FileImportError + ControlChars.CrLf
            For Each loFile As FileParams In _Files
                lblResults.Text += Path.GetFileName(loFile.Filename) + ControlChars.CrLf
            Next
            UpdateFileList()
        End If
        ' Moves to the results page after every file has been processed.
        wzImport.SetNextPage()
    End Sub

End Class
