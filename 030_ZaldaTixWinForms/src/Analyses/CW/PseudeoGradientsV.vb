' Shows a profile chart and a pseudo-gradient chart, plus a table of pseudo-gradient values, for
' the result chosen in a drop-down, all read from a GradientsVM. Assigning ViewModel fills the
' drop-down. A change of selection stores the chosen item back in the view model, redraws both
' charts and rebinds the table. The pseudo-gradient chart is the chart hosted by ResultsSwitcher,
' which also holds the table. While sync is on, scrolling, zooming and zoom-to-extent on either
' chart are copied to the other, and the shared IsZooming flag stops each copied change from
' bouncing back.
Imports C1.Win.C1Chart
Imports ZaldaTix.Common
Imports ZaldaTix.Reports
Imports ZaldaTix.Reports.Analyses.CW
Imports LORDATIX.UI.Win

Namespace Analyses.CW
Friend NotInheritable Class PseudeoGradientsV
    ''' <summary>
    ''' True only while one chart is being updated from the other, so the events that update raises
    ''' on the second chart are ignored instead of echoing back endlessly.
    ''' </summary>
    Private Property IsZooming As Boolean
    ''' <summary>
    ''' Assigned once in the constructor through its backing field, so it must be set there before
    ''' anything reads it.
    ''' </summary>
    Private ReadOnly Property PsgChart As ucChart
    Private _ViewModel As GradientsVM

    Private Sub ddFile_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' The selection is stored first, so the drawing and table loading that follow read the
        ' view model with the new result recorded.
        ViewModel.SelectedResult = CType(ddFile.SelectedItem, ListItem(Of Integer))
        DrawCharts()
        LoadTable()
    End Sub

    Private Sub PsgChart_ScrollXChanged(value As Integer)
        If PsgChart.SyncEnabled AndAlso Not IsZooming Then
            IsZooming = True
            ProfileChart.SetScrollX(value)
            IsZooming = False
        End If
    End Sub

    ''' <summary>
    ''' When sync is switched on, the pseudo-gradient chart takes the profile chart's current X
    ''' range and keeps its own Y range; IsZooming keeps its resulting ViewChanged from zooming the
    ''' profile chart back.
    ''' </summary>
    Private Sub PsgChart_SyncChanged()
        If PsgChart.SyncEnabled Then
            IsZooming = True
            PsgChart.AddZoomLevel(ProfileChart.Chart.ChartArea.AxisX.Min,
                                  ProfileChart.Chart.ChartArea.AxisX.Max,
                                  PsgChart.Chart.ChartArea.AxisY.Min,
                                  PsgChart.Chart.ChartArea.AxisY.Max)
            IsZooming = False
        End If
    End Sub

    Private Sub PsgChart_ViewChanged(afMinX As Double, afMaxX As Double)
        If PsgChart.SyncEnabled AndAlso Not IsZooming Then
            IsZooming = True
            ' Only the X range is shared; each chart keeps its own Y range.
            ProfileChart.AddZoomLevel(afMinX, afMaxX, ProfileChart.Chart.ChartArea.AxisY.Min, ProfileChart.Chart.ChartArea.AxisY.Max)
            IsZooming = False
        End If
    End Sub

    Private Sub PsgChart_ZoomedToExtent(sender As Object, e As EventArgs)
        If PsgChart.SyncEnabled AndAlso Not IsZooming Then
            IsZooming = True
            ProfileChart.ZoomToExtent()
            IsZooming = False
        End If
    End Sub

    Private Sub ProfileChart_ScrollXChanged(value As Integer)
        If PsgChart.SyncEnabled AndAlso Not IsZooming Then
            IsZooming = True
            PsgChart.SetScrollX(value)
            IsZooming = False
        End If
    End Sub

    Private Sub ProfileChart_ViewChanged(afMinX As Double, afMaxX As Double)
        If PsgChart.SyncEnabled AndAlso Not IsZooming Then
            IsZooming = True
            PsgChart.Chart.SuspendPainting()
            PsgChart.AddZoomLevel(afMinX, afMaxX, PsgChart.Chart.ChartArea.AxisY.Min, PsgChart.Chart.ChartArea.AxisY.Max)
            PsgChart.Chart.ResumePainting()
            IsZooming = False
        End If
    End Sub

    Private Sub ProfileChart_ZoomedToExtent(sender As Object, e As EventArgs)
        If PsgChart.SyncEnabled AndAlso Not IsZooming Then
            IsZooming = True
            PsgChart.ZoomToExtent()
            IsZooming = False
        End If
    End Sub

    Private Sub Table_CopyToClipboardRequested(sender As Object, e As CopyToClipboardEventArgs)
        ' Marks the request handled and lets the view model do the copy, passing on whether column
        ' headers are wanted.
        e.Handled = True
        ViewModel.CopyTabularResultsToClipboard(e.IncludeColumnHeaders)
    End Sub

    Public Sub New()
        InitializeComponent() ' This call is required by the Windows Form Designer.

        ' Add any initialization after the InitializeComponent() call.
        ResultsSwitcher.Initialize(True, False, True)
        ResultsSwitcher.TableView.OptionsBehavior.Editable = False
        ResultsSwitcher.TableView.OptionsView.ColumnAutoWidth = False

        ProfileChart.InteractionEnabled = True
        ' Must come before the lines below, which set PsgChart's options and subscribe to its
        ' events through this reference.
        _PsgChart = ResultsSwitcher.Chart
        PsgChart.InteractionEnabled = True
        PsgChart.ShowSync = True
        PsgChart.SyncEnabled = True

        AddHandler ddFile.SelectedIndexChanged, AddressOf ddFile_SelectedIndexChanged
        AddHandler ProfileChart.ScrollXChanged, AddressOf ProfileChart_ScrollXChanged
        AddHandler ProfileChart.ViewChanged, AddressOf ProfileChart_ViewChanged
        AddHandler ProfileChart.ZoomedToExtent, AddressOf ProfileChart_ZoomedToExtent
        AddHandler PsgChart.ScrollXChanged, AddressOf PsgChart_ScrollXChanged
        AddHandler PsgChart.SyncChanged, AddressOf PsgChart_SyncChanged
        AddHandler PsgChart.ViewChanged, AddressOf PsgChart_ViewChanged
        AddHandler PsgChart.ZoomedToExtent, AddressOf PsgChart_ZoomedToExtent
        AddHandler ResultsSwitcher.Table.CopyToClipboardRequested, AddressOf Table_CopyToClipboardRequested
    End Sub

#Region " Properties "

    Friend Property ViewModel() As GradientsVM
        Get
            Return _ViewModel
        End Get
        Set(ByVal value As GradientsVM)
            _ViewModel = value
            ' Every assignment repopulates the controls; assigning Nothing leaves the previous
            ' content on screen.
            UpdateContent()
        End Set
    End Property

#End Region

#Region " Methods "

    Private Sub UpdateContent()
        If ViewModel IsNot Nothing Then
            lblFile.Text = ViewModel.ResultLabel

            ddFile.Items.Clear()
            For Each rItem As ListItem(Of Integer) In ViewModel.ResultsVM
                ddFile.Items.Add(rItem)
            Next
            ' DrawCharts and LoadTable are reached only through the drop-down's
            ' SelectedIndexChanged handler, so charts and table refresh only when this selection
            ' raises that event.
            ddFile.SelectedItem = ViewModel.SelectedResult

            ProfileChart.UpdateStrings()
            ResultsSwitcher.UpdateStrings()
        End If
    End Sub

    Private Sub DrawCharts()
        ' One template is used for both charts.
        Dim cht As ChartTemplate = Reports.Utils.GetChartTemplate(False)
        Chart.DrawProfile(ProfileChart.Chart, cht, ViewModel.ProfileChartVM)
        ' The X range is read after the profile is drawn, so both zoom histories start at the
        ' profile's extent; for example, a profile spanning 0 to 1200 gives the pseudo-gradient
        ' chart a base zoom of 0 to 1200 as well.
        Dim xMax As Double = ProfileChart.Chart.ChartArea.AxisX.Max
        Dim xMin As Double = ProfileChart.Chart.ChartArea.AxisX.Min
        ProfileChart.ResetZoomHistory(xMin, xMax)

        Chart.DrawPseudoGradient(PsgChart.Chart, cht, ViewModel.PsgResult)
        PsgChart.ResetZoomHistory(xMin, xMax)
    End Sub

    Private Sub LoadTable()
        ' PopulateColumns rebuilds the columns from the bound items, so the "Location" and "Psg"
        ' lookups below depend on those property names; a missing column returns Nothing and the
        ' next line throws.
        ResultsSwitcher.Table.DataSource = ViewModel.PsgResult.Items
        ResultsSwitcher.TableView.PopulateColumns()

        Dim oColL As DevExpress.XtraGrid.Columns.GridColumn = ResultsSwitcher.TableView.Columns("Location")
        oColL.Caption = ViewModel.PsgResult.LocationTitle
        oColL.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        oColL.DisplayFormat.FormatString = ViewModel.PsgResult.LocationFormat
        ' BestFit runs after the format is set, so the width fits the formatted values.
        oColL.BestFit()

        Dim oColP As DevExpress.XtraGrid.Columns.GridColumn = ResultsSwitcher.TableView.Columns("Psg")
        oColP.Caption = ViewModel.PsgResult.PsgTitle
        oColP.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        oColP.DisplayFormat.FormatString = ViewModel.PsgResult.PsgFormat
        oColP.BestFit()
    End Sub

#End Region

End Class
End Namespace
