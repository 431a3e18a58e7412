' A user control that shows results as a chart, a map or a read-only grid, each on its own tab
' page with hidden headers, and switches between them with toolbar buttons. Initialize decides
' which views exist: it creates each control once, reuses it on later calls and drops it when that
' view is turned off. Switch buttons appear only when more than one view exists. SetView then
' checks the button for the current view, removes tagged toolbars from the results panel, joins
' the active view's toolbar and selects its tab page. Map events either update application
' settings or are passed on to the host.
#Region "Imports"

Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTab
Imports ZaldaTix.Common
Imports LORDATIX.UI.Win

#End Region

Namespace ZaldaTix.WinForms
''' <summary>
'''   Control able to switch between chart and table view of results
''' </summary>
Friend NotInheritable Class ucResultsSwitcher

#Region "Declarations"

    ''' <summary>
    ''' Backing flags for HasTable and HasChart; the setters also show the buttons and create the
    ''' controls.
    ''' </summary>
    Private mbHasTable As Boolean
    Private mbHasChart As Boolean
    ''' <summary>
    ''' Declared WithEvents, so the map handlers below follow whatever control this field holds and
    ''' stop firing once it is set to Nothing.
    ''' </summary>
    Private WithEvents moMap As MapControl
    ''' <summary>
    ''' Until Load sets the chart view, this holds 0, which matches no case in SetView, so no button
    ''' is checked and no tab is selected.
    ''' </summary>
    Private mdsView As eView
    Private moGrid As DXGridEx
    Private moGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Private moChart As ucChart

#End Region

#Region "Enums"

    Private Enum eView
        chart = 1
        table = 2
        Map = 3
    End Enum

#End Region

#Region "Constructors"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised when the map asks for a file name; because the argument is ByRef, the host can fill
    ''' in the name.
    ''' </summary>
    Event FileNameRequested(ByRef strFileName As String)

#End Region

#Region "Properties"

    Private Property CView As eView
        Get
            Return Me.mdsView
        End Get
        Set(ByVal value As eView)
            Me.mdsView = value
        End Set
    End Property

    ''' <summary>
    ''' Setting True creates and docks the chart only if none exists. Setting False clears the
    ''' field, so Chart returns Nothing and Clear and UpdateStrings skip it.
    ''' </summary>
    Private Property HasChart As Boolean
        Get
            Return Me.mbHasChart
        End Get
        Set(ByVal value As Boolean)
            Me.mbHasChart = value

            Me.tsbChart.Visible = value

            If value Then
                If Me.moChart Is Nothing Then
                    Me.moChart = New ucChart
                    Me.InitializeChart()
                End If
            Else
                Me.moChart = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' There is no backing flag; this is derived only from whether a map control is held.
    ''' </summary>
    Friend ReadOnly Property HasMap As Boolean
        Get
            Return Me.Map IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The grid and its view are created together and only once; the find panel is turned off
    ''' before InitializeTable wires them.
    ''' </summary>
    Private Property HasTable As Boolean
        Get
            Return Me.mbHasTable
        End Get
        Set(ByVal value As Boolean)
            Me.mbHasTable = value

            Me.tsbTable.Visible = value

            If value Then
                If Me.moGrid Is Nothing Then
                    Me.moGrid = New DXGridEx
                    Me.moGridView = New DevExpress.XtraGrid.Views.Grid.GridView
                    Me.moGridView.OptionsFind.AllowFindPanel = False

                    Me.InitializeTable()
                End If
            Else
                Me.moGrid = Nothing
            End If
        End Set
    End Property

    Friend ReadOnly Property Chart() As ucChart
        Get
            Return Me.moChart
        End Get
    End Property

    Friend ReadOnly Property Grid As DXGridEx
        Get
            Return Me.moGrid
        End Get
    End Property

    Friend ReadOnly Property GridView As DevExpress.XtraGrid.Views.Grid.GridView
        Get
            Return Me.moGridView
        End Get
    End Property

    Friend Property Map As MapControl
        Get
            Return Me.moMap
        End Get
        Private Set(ByVal value As MapControl)
            Me.moMap = value
        End Set
    End Property

#End Region

#Region "Methods"

    Private Sub InitializeChart()

        Me.moChart.Dock = DockStyle.Fill
        Me.tbpChart.Controls.Add(Me.moChart)

    End Sub

    ''' <summary>
    ''' Links the grid and its view in both directions, makes the view the grid's main view, and
    ''' locks the view into read-only display with no sorting, filtering, grouping, column moving or
    ''' column menu.
    ''' </summary>
    Private Sub InitializeTable()

        Me.Grid.AllowCopy = True
        Me.Grid.Dock = DockStyle.Fill
        Me.Grid.MainView = Me.GridView
        Me.Grid.ViewCollection.AddRange(New BaseView() {Me.moGridView})

        Me.GridView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.GridView.GridControl = Me.Grid
        Me.GridView.OptionsView.AllowHtmlDrawHeaders = True
        Me.GridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ' Columns are not built from the DataSource, so callers must add the columns they want
        ' shown.
        Me.GridView.OptionsBehavior.AutoPopulateColumns = False
        Me.GridView.OptionsBehavior.Editable = False
        Me.GridView.OptionsCustomization.AllowColumnMoving = False
        Me.GridView.OptionsCustomization.AllowFilter = False
        Me.GridView.OptionsCustomization.AllowGroup = False
        Me.GridView.OptionsCustomization.AllowQuickHideColumns = False
        Me.GridView.OptionsCustomization.AllowSort = False
        Me.GridView.OptionsMenu.EnableColumnMenu = False
        Me.GridView.OptionsNavigation.UseTabKey = False
        Me.GridView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.GridView.OptionsView.AllowHtmlDrawHeaders = True
        Me.GridView.OptionsView.ShowGroupPanel = False
        Me.GridView.OptionsView.ShowIndicator = False

        Me.tbpTable.Controls.Add(Me.Grid)

    End Sub

    ''' <summary>
    ''' Empties the data but keeps the controls; each view is checked for Nothing because any of
    ''' them may be absent.
    ''' </summary>
    Friend Sub Clear()

        If Me.Map IsNot Nothing Then
            Me.Map.ClearOverlays()
        End If

        If Me.Grid IsNot Nothing Then
            Me.Grid.DataSource = Nothing
        End If

        If Me.Chart IsNot Nothing Then
            Me.Chart.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Safe to call again; existing controls are reused and disabled views are released before the
    ''' buttons and the view are refreshed.
    ''' </summary>
    Friend Sub Initialize(ByVal zbHasChart As Boolean, ByVal zbHasMap As Boolean, ByVal zbHasTable As Boolean)

        Dim i As Integer
        Dim zoMap As MapControl

        Me.HasChart = zbHasChart
        Me.HasTable = zbHasTable

        ' The map is created and docked only on the first enabled call, but its metric setting is
        ' refreshed from the options on every call.
        If zbHasMap Then

            If Not Me.HasMap Then
                zoMap = MapUtils.CreateMapControl
                Me.Map = zoMap
                Me.Map.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                Me.Map.Dock = DockStyle.Fill
                Me.tbpMap.Controls.Add(Me.Map)
            End If

            Me.Map.UseMetric = Application.Options.UseMetric

        Else
            ' Releasing the map makes HasMap False and detaches its WithEvents handlers.
            Me.Map = Nothing
        End If

        ' Counts the enabled views. For example, chart and table give i = 2, so those two buttons
        ' and the separator show. Chart alone gives i = 1, so every switch button is hidden,
        ' overriding the visibility the HasChart setter just set.
        If Me.HasChart Then
            i += 1
        End If

        If Me.HasMap Then
            i += 1
        End If

        If Me.HasTable Then
            i += 1
        End If

        If i > 1 Then
            Me.tsbChart.Visible = Me.HasChart
            Me.tsbTable.Visible = Me.HasTable
            Me.tsbMap.Visible = Me.HasMap
            Me.tsbSepViewSwitcher.Visible = True
        Else
            Me.tsbChart.Visible = False
            Me.tsbTable.Visible = False
            Me.tsbMap.Visible = False
            Me.tsbSepViewSwitcher.Visible = False
        End If

        Me.SetView()

    End Sub

    Friend Sub UpdateStrings()

        Me.tsbChart.Text = My.Resources.Strings.Chart
        Me.tsbMap.Text = My.Resources.Strings.Map
        Me.tsbTable.Text = My.Resources.Strings.Table

        If Me.Chart IsNot Nothing Then
            Me.Chart.UpdateStrings()
        End If

    End Sub

    ''' <summary>
    ''' Takes the map off its tab page and releases it, so HasMap becomes False and its events are
    ''' no longer handled here.
    ''' </summary>
    Public Sub DetachMap()
        If Me.HasMap Then
            tbpMap.Controls.Remove(Me.Map)
            Me.Map = Nothing
        End If
    End Sub

    Private Sub SetView()

        Me.tspResults.SuspendLayout()

        ' The switcher toolbar stays in the panel only when the chart exists alongside a map or a
        ' table; in every other case it is removed.
        If Me.HasChart Then
            If Me.HasMap OrElse Me.HasTable Then
                If Not Me.tspResults.Controls.Contains(Me.tsSwitcher) Then
                    Me.tspResults.Join(Me.tsSwitcher)
                End If
            Else
                Me.tspResults.Controls.Remove(tsSwitcher)
            End If
        Else
            Me.tspResults.Controls.Remove(tsSwitcher)
        End If

        ' Falls back to the chart view when the map view is selected but no map exists.
        If Me.CView = eView.Map AndAlso Not Me.HasMap Then
            Me.CView = eView.chart
        End If

        Dim zsKey As String

        Select Case Me.CView
            Case eView.chart

                Me.tsbChart.Checked = True
                Me.tsbTable.Checked = False
                Me.tsbMap.Checked = False

                ' Iterates backwards so RemoveAt does not shift the items still to be visited. In
                ' chart view it removes the toolbars tagged with the Table resource.
                For i As Integer = Me.tspResults.Controls.Count - 1 To 0 Step -1
                    zsKey = CType(Me.tspResults.Controls(i).Tag, String)
                    If zsKey = My.Resources.Table Then
                        Me.tspResults.Controls.RemoveAt(i)
                    End If
                Next

                If Me.moChart IsNot Nothing Then

                    If Me.tspResults.Controls.Contains(Me.tsSwitcher) Then
                        ' The chart toolbar goes just right of the switcher when the switcher is
                        ' in the panel, otherwise at the default join position.
                        Me.tspResults.Join(Me.moChart.Toolstrip, tsSwitcher.Right, 0)
                    Else
                        Me.tspResults.Join(Me.moChart.Toolstrip)
                    End If

                    Me.tabResults.SelectedTabPage = Me.tbpChart
                End If

            Case eView.Map

                Me.tsbChart.Checked = False
                Me.tsbTable.Checked = False
                Me.tsbMap.Checked = True

                ' In map view it removes the toolbars tagged with the TopOfStack resource.
                For i As Integer = Me.tspResults.Controls.Count - 1 To 0 Step -1
                    zsKey = CType(Me.tspResults.Controls(i).Tag, String)
                    If zsKey = My.Resources.TopOfStack Then
                        Me.tspResults.Controls.RemoveAt(i)
                    End If
                Next

                If Me.HasMap Then
                    ' The map toolbar is positioned using the switcher's Right edge.
                    Me.tspResults.Join(Me.Map.Toolstrip, tsSwitcher.Right, 0)
                    Me.tabResults.SelectedTabPage = Me.tbpMap
                End If

            Case eView.table

                Me.tsbChart.Checked = False
                Me.tsbTable.Checked = True
                Me.tsbMap.Checked = False

                ' In table view it removes toolbars with either tag and joins no toolbar of its
                ' own.
                For i As Integer = Me.tspResults.Controls.Count - 1 To 0 Step -1
                    zsKey = CType(Me.tspResults.Controls(i).Tag, String)
                    If zsKey = My.Resources.TopOfStack OrElse zsKey = My.Resources.Table Then
                        Me.tspResults.Controls.RemoveAt(i)
                    End If
                Next

                If Me.Grid IsNot Nothing Then
                    Me.tabResults.SelectedTabPage = Me.tbpTable
                End If

        End Select

        ' Pairs with SuspendLayout above, so the panel is laid out once after all the joins and
        ' removals.
        Me.tspResults.ResumeLayout()

    End Sub

#End Region

#Region "Event handlers"

    ''' <summary>
    ''' Stores the map's new file directory as the application-wide dialog path.
    ''' </summary>
    Private Sub moMap_FileDirectoryChanged(ByVal strDirectory As String) Handles moMap.FileDirectoryChanged

        Application.DialogPath = strDirectory

    End Sub

    ''' <summary>
    ''' Gives the map the shared dialog path as its starting directory.
    ''' </summary>
    Private Sub moMap_FileDirectoryRequested(ByRef strDirectory As String) Handles moMap.FileDirectoryRequested

        strDirectory = Application.DialogPath

    End Sub

    Private Sub moMap_FileNameRequested(ByRef strFileName As String) Handles moMap.FileNameRequested

        RaiseEvent FileNameRequested(strFileName)

    End Sub

    ''' <summary>
    ''' Note the argument order: longitude is passed before latitude when the location is formatted
    ''' for display.
    ''' </summary>
    Private Sub moMap_MapMouseMove(ByVal dblLatitude As Double, ByVal dblLongitude As Double, ByRef strDisplay As String) Handles moMap.MapMouseMove
        strDisplay = MapUtils.ConvertLocationToString(dblLongitude, dblLatitude)
    End Sub

    ''' <summary>
    ''' Saves the chosen map provider to the options at once.
    ''' </summary>
    Private Sub moMap_SelectedProviderChanged(ByVal strTag As String) Handles moMap.SelectedProviderChanged
        Application.Options.SelectedMapProvider = strTag
        Application.Options.Save()
    End Sub

    ''' <summary>
    ''' Marks Left and Right as handled so the tab control does not act on them, leaving page
    ''' changes to the toolbar buttons.
    ''' </summary>
    Private Sub tabResults_KeyDown(sender As Object, e As Windows.Forms.KeyEventArgs) Handles tabResults.KeyDown

        If e.KeyCode = Windows.Forms.Keys.Left OrElse e.KeyCode = Windows.Forms.Keys.Right Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Acts only when the view actually changes; pending messages are processed and a trace is
    ''' logged before SetView rebuilds the toolbar.
    ''' </summary>
    Private Sub tsbChart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbChart.Click

        If Me.CView <> eView.chart Then

            Windows.Forms.Application.DoEvents()
            Utils.AddTrace(Me.Name, My.Resources.Charts)
            Me.CView = eView.chart
            Me.SetView()

        End If

    End Sub

    Private Sub tsbTable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbTable.Click

        If Me.CView <> eView.table Then

            Windows.Forms.Application.DoEvents()
            Utils.AddTrace(Me.Name, My.Resources.Tables)
            Me.CView = eView.table
            Me.SetView()

        End If

    End Sub

    Private Sub tsbMap_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbMap.Click

        If Me.CView <> eView.Map Then

            Windows.Forms.Application.DoEvents()
            Utils.AddTrace(Me.Name, My.Resources.Map)
            Me.CView = eView.Map
            Me.SetView()

        End If

    End Sub

    ''' <summary>
    ''' Starts on the chart view and hides the tab headers, so the toolbar buttons are the only way
    ''' to switch views.
    ''' </summary>
    Private Sub ucResultsSwitcher_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.CView = eView.chart
        Me.SetView()

        tabResults.ShowTabHeader = DevExpress.Utils.DefaultBoolean.False

    End Sub

#End Region

End Class
End Namespace
