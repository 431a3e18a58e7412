' Shows ride quality comparison results as both a chart and a table inside ResultsSwitcher, read
' from a RideQualityVM. Assigning ViewModel is the only trigger: it redraws the chart and rebinds
' the table with its columns captioned and formatted.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTix.Reports
Imports ZaldaTix.Reports.Analyses.CW
Imports LORDATIX.UI.Win

Namespace Analyses.CW
Public Class RideQualityComparisonV
    Private _ViewModel As RideQualityVM

#Region " Constructor "

    Public Sub New()
        InitializeComponent() ' This call is required by the Windows Form Designer.

        ' Add any initialization after the InitializeComponent() call.
        ResultsSwitcher.Initialize(True, False, True)
        ' Navigation controls are hidden, and this view adds no zoom syncing.
        ResultsSwitcher.Chart.ShowNavControls = False
        ResultsSwitcher.TableView.OptionsBehavior.Editable = False
        ResultsSwitcher.TableView.OptionsView.ColumnAutoWidth = False
    End Sub

#End Region

#Region " Properties "

    Friend Property ViewModel() As RideQualityVM
        Get
            Return _ViewModel
        End Get
        Set(ByVal value As RideQualityVM)
            _ViewModel = value
            ' Each assignment redraws everything; assigning Nothing leaves the old chart and table
            ' in place.
            UpdateContent()
        End Set
    End Property

#End Region

#Region " Methods "

    Private Sub UpdateContent()
        If ViewModel IsNot Nothing Then
            'Update the results chart
            ResultsSwitcher.UpdateStrings()
            Dim cht As ChartTemplate = Reports.Utils.GetChartTemplate(False)
            Chart.DrawRideQuality(ResultsSwitcher.Chart.Chart, cht, ViewModel.RideQualityResults)

            '' Update the table.
            ResultsSwitcher.Table.DataSource = ViewModel.RideQualityResults.Items
            ' Columns are regenerated from the bound items' properties, so the four lookups below
            ' rely on those names. File and profile columns take fixed language strings, while Psg
            ' and RideQuality take their titles from the results object.
            ResultsSwitcher.TableView.PopulateColumns()
            Dim col As GridColumn = ResultsSwitcher.TableView.Columns("FileTitle")
            col.Caption = Languages.Strings.File
            col.BestFit()

            col = ResultsSwitcher.TableView.Columns("ProfileTitle")
            col.Caption = Languages.Strings.Profile
            col.BestFit()

            col = ResultsSwitcher.TableView.Columns("Psg")
            col.Caption = ViewModel.RideQualityResults.PsgTitle
            col.DisplayFormat.FormatType = FormatType.Numeric
            ' Number formats come from the view model itself, not from the results object that
            ' supplies the titles.
            col.DisplayFormat.FormatString = ViewModel.PsgFormat
            col.BestFit()

            col = ResultsSwitcher.TableView.Columns("RideQuality")
            col.Caption = ViewModel.RideQualityResults.RideQualityTitle
            col.DisplayFormat.FormatType = FormatType.Numeric
            col.DisplayFormat.FormatString = ViewModel.RideQualityFormat
            col.BestFit()
        End If
    End Sub

#End Region

End Class
End Namespace
