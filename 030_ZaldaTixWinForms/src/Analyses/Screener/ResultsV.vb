' Shows screener analysis results as a tree of files and their results, next to a panel that holds
' either a read-only summary text box or a chart-and-table switcher. After a caller sets
' DataContext and calls UpdateData, the tree is rebuilt and the stored selected result is shown.
' Selecting a node writes that result back to DataContext.SelectedResult and loads it. Both panel
' controls are created once in the constructor and swapped into pnlResult, so only one of them is
' hosted at a time.
Imports System.ComponentModel
Imports DevExpress.XtraGrid
Imports ZaldaTix.Languages
Imports ZaldaTix.Reports
Imports ZaldaTix.Reports.Analyses.Screener
Imports LORDATIX.UI.Win

Namespace Analyses.Screener
''' <summary>
''' View for results of the <see cref="Analysis">Analysis</see>.
''' </summary>
''' <remarks>
''' Once data context is set, the view is populated with the <see cref="ResultsViewModel"/>, the later is showing
''' only the required <see cref="ResultViewModel"/>(s) according to the options selected in
''' <see cref="Screener.Settings.SettingsV"/>.
''' </remarks>
Public Class ResultsV

    ''' <summary>
    ''' WPF analysis results view model.
    ''' </summary>
    Public Property DataContext() As ResultsViewModel
        Get
            Return _DataContext
        End Get
        Set(ByVal value As ResultsViewModel)
            ' Only stores the reference and redraws nothing, so UpdateData must follow for the
            ' view to change.
            If _DataContext IsNot value Then
                _DataContext = value
            End If
        End Set
    End Property
    Dim _DataContext As ResultsViewModel


    Private Sub tvResults_AfterSelect(sender As Object, e As TreeViewEventArgs)
        ' File nodes carry no Tag, so selecting one gives Nothing and LoadResult empties the
        ' panel.
        Dim result = CType(e.Node.Tag, ResultViewModel)
        If DataContext Is Nothing Then Exit Sub
        ' The summary branch of LoadResult reads DataContext.SelectedResult.FileKey rather than
        ' its argument, so the selection is stored first.
        DataContext.SelectedResult = result
        LoadResult(result)
    End Sub

    Private ReadOnly ResultsSwitcher As ucResultsSwitcher
    Private ReadOnly SummaryTextBox As TextBox
    Public Sub New()
        InitializeComponent()

        SummaryTextBox = New TextBox()
        With SummaryTextBox
            .Dock = DockStyle.Fill
            .Multiline = True
            .ReadOnly = True
            .ScrollBars = ScrollBars.Both
        End With

        ResultsSwitcher = New ucResultsSwitcher()
        ResultsSwitcher.Dock = DockStyle.Fill
        ResultsSwitcher.Initialize(True, False, True)
        ResultsSwitcher.Clear()
        ' The selection handler is attached here in code, after both panel controls exist.
        AddHandler tvResults.AfterSelect, AddressOf tvResults_AfterSelect
    End Sub

    Friend Sub ClearData()
        ' Only the reference and the switcher are reset; the tree nodes and the hosted panel
        ' control stay until the next UpdateData.
        DataContext = Nothing
        ResultsSwitcher.Clear()
    End Sub

    Private Sub LoadChart()
        Dim chartViewModel As DefectChartVM = DataContext.ChartViewModel
        ' With no chart data, the chart is emptied and interaction is turned off until a chart is
        ' drawn again.
        If chartViewModel Is Nothing Then
            ResultsSwitcher.Chart.Clear()
            ResultsSwitcher.Chart.InteractionEnabled = False
        Else
            Dim template As ChartTemplate = ZaldaTix.Reports.Utils.GetChartTemplate(False)
            DefectChart.DrawChart(ResultsSwitcher.Chart.Chart, chartViewModel, template)
            ' The zoom history starts from the chart's own X range, XMin to XMax.
            ResultsSwitcher.Chart.ResetZoomHistory(chartViewModel.XMin, chartViewModel.XMax)
            ResultsSwitcher.Chart.InteractionEnabled = True
        End If
    End Sub

    Private Sub LoadResult(aResult As ResultViewModel)
        If (aResult Is Nothing) Then
            Me.pnlResult.Controls.Clear()
        Else
            If aResult.ResultId = Screener.ResultId.Summary Then
                SummaryTextBox.Text = Me.DataContext.CreateSummary(Me.DataContext.SelectedResult.FileKey)

                ' The controls are swapped only when the summary box is not already hosted, so
                ' moving between summary results just replaces the text.
                If Me.pnlResult.Controls.Contains(Me.SummaryTextBox) = False Then
                    Me.pnlResult.Controls.Clear()
                    ResultsSwitcher.Clear()
                    Me.pnlResult.Controls.Add(Me.SummaryTextBox)
                End If
            Else
                ' Chart and table are rebuilt for every non-summary result, even when the switcher
                ' is already shown.
                LoadChart()
                LoadTable()

                If Me.pnlResult.Controls.Contains(Me.ResultsSwitcher) = False Then
                    Me.pnlResult.Controls.Clear()
                    SummaryTextBox.Clear()
                    Me.pnlResult.Controls.Add(Me.ResultsSwitcher)
                End If
            End If
        End If
    End Sub

    Private Sub LoadTable()

        ' With no chart data, the grid is unbound and its columns are rebuilt from the empty
        ' source.
        If Me.DataContext.ChartViewModel Is Nothing Then
            Me.ResultsSwitcher.Table.DataSource = Nothing
            Me.ResultsSwitcher.TableView.PopulateColumns()
            Exit Sub
        End If

        Me.ResultsSwitcher.Table.DataSource = Me.DataContext.ChartViewModel.Defects

        ' Auto width is off so that BestFit below sizes the location columns to their content.
        ResultsSwitcher.TableView.OptionsView.ColumnAutoWidth = False

        Me.ResultsSwitcher.TableView.PopulateColumns()

        'Start Location Properties
        Dim startLocationColumn = Me.ResultsSwitcher.TableView.Columns("StartLocation")
        ' This assumes the defect items expose a StartLocation property; otherwise the column
        ' lookup returns Nothing.
        startLocationColumn.Caption = Me.DataContext.ChartViewModel.LocationStartText
        startLocationColumn.DisplayFormat.Format = Me.DataContext.ChartViewModel.LocationFormat
        startLocationColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        startLocationColumn.DisplayFormat.FormatString = "n"
        startLocationColumn.BestFit()

        'Stop Location Properties
        Dim endLocationColumn = Me.ResultsSwitcher.TableView.Columns("StopLocation")
        endLocationColumn.Caption = Me.DataContext.ChartViewModel.LocationStopText
        endLocationColumn.DisplayFormat.Format = Me.DataContext.ChartViewModel.LocationFormat
        endLocationColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        endLocationColumn.DisplayFormat.FormatString = "n"
        endLocationColumn.BestFit()

    End Sub

    Public Sub UpdateData()
        ResultsSwitcher.UpdateStrings()
        ' Switcher strings are refreshed even when there is no data to load.
        If DataContext Is Nothing Then Exit Sub
        LoadTreeView()
        LoadResult(DataContext.SelectedResult)
    End Sub

    Private Sub LoadTreeView()
        ' The tree is cleared before the null check, so a missing DataContext leaves an empty
        ' tree.
        tvResults.Nodes.Clear()
        If DataContext Is Nothing Then Exit Sub
        tvResults.BeginUpdate()
        ' Files are sorted by Text, and each lists the results whose FileKey equals its Value, in
        ' ResultList order. Results matching no file are not shown.
        For Each fileItem In DataContext.FileList.OrderBy(Function(item) item.Text)
            Dim fileNode = New TreeNode(fileItem.Text)
            fileNode.Expand()
            For Each result In DataContext.ResultList.Where(Function(item) item.FileKey = fileItem.Value)
                Dim resultNode = New TreeNode(result.Name)
                resultNode.Tag = result
                fileNode.Nodes.Add(resultNode)
            Next
            tvResults.Nodes.Add(fileNode)
        Next
        tvResults.EndUpdate()
    End Sub
End Class
End Namespace
