' A user control that hosts a chart, a table and a map in pnlContent, along with a toolbar for
' switching between them. Initialize decides which of the three exist; the map is the shared
' MapUtils.MapInstance rather than a new control. Setting View records the choice and calls
' LoadView, which swaps the toolbar strips tagged "chart" or "map" and shows only the chosen
' content control. The map's events are answered from Workspace: the dialog folder, the coordinate
' tooltip text and the saved provider. File-name requests are passed up through FileNameRequested.
' Initialize has to run before the Load handler picks the chart view.
Imports ZaldaTix.Common

''' <summary>
''' Designer for the results including impoved chart, table, and map.
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class ucResultsSwitcher
    Friend Enum eView
        Undefined = 0
        Chart = 1
        Table = 2
        Map = 3
    End Enum

    ''' <summary>
    ''' The name is passed ByRef so that a handler can fill it in for the map.
    ''' </summary>
    Public Delegate Sub FileNameRequestedEventHandler(ByRef asFileName As String)
    Public Event FileNameRequested As FileNameRequestedEventHandler

    Private WithEvents moMap As MapControl

#Region " Initializer "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Call InitializeComponent()

        pnlToolbars.BackColor = Drawing.SystemColors.Control
        Dim dpi As SizeF
        Using g = CreateGraphics()
            dpi = New SizeF(g.DpiX, g.DpiY)
        End Using
        ' Toolbar icons scale with the screen DPI relative to 96. For example, at 144 DPI the
        ' factor is 1.5 and the icons become 24x24.
        Dim rfx = dpi.Width / 96
        Dim rfy = dpi.Height / 96
        tsSwitcher.ImageScalingSize = New Size(CInt(16 * rfx),
                                               CInt(16 * rfy))
    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Retrieve/set which view is active.  Switches the tab automattically.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend Property View As eView
        Get
            Return m_eView
        End Get
        Set(ByVal aeView As eView)
            ' Asking for Map when no map is attached falls back to Chart.
            If ((aeView = eView.Map) AndAlso (HasMap = False)) Then
                aeView = eView.Chart
            End If
            ' Setting the current view again does nothing. Initialize calls LoadView itself so the
            ' layout is refreshed even when View is unchanged.
            If (m_eView = aeView) Then Exit Property
            m_eView = aeView
            LoadView()
        End Set
    End Property

    ''' <summary>
    ''' Map instance is public read only
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property Map As MapControl
        Get
            Return moMap
        End Get
        Private Set(value As MapControl)
            moMap = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether or not a map control is included
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property HasMap() As Boolean
        Get
            Return (Map IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Public access to the chart object.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend ReadOnly Property Chart() As ucChart
        Get
            Return moChart
        End Get
    End Property

    ''' <summary>
    ''' Public access to the table object.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend ReadOnly Property Table() As DXGridEx
        Get
            Return moTable
        End Get
    End Property

    ''' <summary>
    ''' Public access to the table view object.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend ReadOnly Property TableView() As DevExpress.XtraGrid.Views.Grid.GridView
        Get
            Return moTableView
        End Get
    End Property

#End Region

#Region " Private Properties "

    Private Property AllowChart() As Boolean
        Get
            Return mbAllowChart
        End Get
        Set(ByVal value As Boolean)
            mbAllowChart = value
            Me.tsbChart.Visible = value
            ' An existing chart is reused when the chart is allowed again. A new one is created
            ' and added to pnlContent only when none is held.
            If (value = True) Then
                'this is necessary because the charts are being used by subforces, disposing messes that up
                If (Me.moChart Is Nothing) Then
                    moChart = New ucChart()
                    Me.InitializeChart()
                End If
            Else
                moChart = Nothing
            End If
        End Set
    End Property

    Private Property AllowTable() As Boolean
        Get
            Return mbAllowTable
        End Get
        Set(ByVal value As Boolean)
            mbAllowTable = value
            tsbTable.Visible = value
            If (value = True) Then
                ' The table and its grid view are created together, with the find panel turned off
                ' before InitializeTable wires them up.
                If (moTable Is Nothing) Then
                    moTable = New DXGridEx()
                    moTableView = New DevExpress.XtraGrid.Views.Grid.GridView()
                    moTableView.OptionsFind.AllowFindPanel = False
                    Me.InitializeTable()
                End If
            Else
                Me.moTable = Nothing
            End If
        End Set
    End Property

#End Region

#Region " Event Handlers "

    ' When the dialog directory is changed on the map,
    ' save the directory.
    Private Shared Sub moMap_FileDirectoryChanged(asPath As String) Handles moMap.FileDirectoryChanged
        ' This handler and the other Shared map handlers only read or write Workspace state, so
        ' they need no instance data.
        Workspace.DialogPath = asPath
    End Sub

    Private Shared Sub moMap_FileDirectoryRequested(ByRef asPath As String) Handles moMap.FileDirectoryRequested
        asPath = Common.Workspace.DialogPath
    End Sub

    ' Pass the file name request up to the project
    Private Sub moMap_FileNameRequested(ByRef asFileName As String) Handles moMap.FileNameRequested
        RaiseEvent FileNameRequested(asFileName)
    End Sub

    ' When the cursor position has moved on the map,
    ' update our tooltip text with coordinates
    Private Shared Sub moMap_MapMouseMove(ByVal afLongitude As Double, ByVal afLatitude As Double, ByRef asText As String) Handles moMap.MapMouseMove
        ' The map reports longitude first, but the conversion takes latitude first.
        asText = MapUtils.ConvertLocationToString(afLatitude, afLongitude)
    End Sub

    ' When the selected map provider is changed,
    ' save the selection.
    Private Shared Sub moMap_SelectedProviderChanged(asProviderKey As String) Handles moMap.SelectedProviderChanged
        Workspace.Options.SelectedMapProvider = asProviderKey
        ' The options are saved at once, so the chosen provider is kept even if the application
        ' later closes without saving.
        Workspace.Options.Save()
    End Sub

    Private Sub tsbChart_Click(sender As Object, e As EventArgs) Handles tsbChart.Click
        If (Me.View = eView.Chart) Then Return

        Me.View = eView.Chart
    End Sub

    Private Sub tsbTable_Click(sender As Object, e As EventArgs) Handles tsbTable.Click
        If (Me.View = eView.Table) Then Return

        Me.View = eView.Table
    End Sub

    Private Sub tsbMap_Click(sender As Object, e As EventArgs) Handles tsbMap.Click
        If (Me.View = eView.Map) Then Return

        Me.View = eView.Map
    End Sub

#End Region

    Private Sub ucResultsSwitcher_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' m_eView starts as Undefined, so this assignment always goes through the setter and runs
        ' LoadView.
        Me.View = eView.Chart
    End Sub

    Friend Sub Clear()

        ' Any of the three may be Nothing, depending on the flags given to Initialize, so each one
        ' is checked.
        If (Me.Map IsNot Nothing) Then Me.Map.ClearOverlays()

        If (Me.Table IsNot Nothing) Then Me.Table.DataSource = Nothing

        If (Me.Chart IsNot Nothing) Then Me.Chart.Clear()
    End Sub

    Friend Sub Initialize(abAllowChart As Boolean,
                          abAllowMap As Boolean,
                          abAllowTable As Boolean)

        Me.AllowChart = abAllowChart
        Me.AllowTable = abAllowTable

        ' The map is attached only when it is requested and a shared instance exists. A second
        ' call keeps the already attached map but updates its unit setting.
        If (abAllowMap = True) AndAlso MapUtils.MapInstance IsNot Nothing Then
            If (Me.HasMap = False) Then
                Me.Map = MapUtils.MapInstance
                Me.Map.BorderStyle = BorderStyle.FixedSingle
                Me.Map.Dock = DockStyle.Fill
                pnlContent.Controls.Add(Me.Map)
            End If
            Me.Map.Metric = Workspace.Options.UseMetric
        Else
            Me.Map = Nothing
        End If

        Dim iViews = 0

        If (AllowChart = True) Then iViews += 1
        If (HasMap = True) Then iViews += 1
        If (AllowTable = True) Then iViews += 1

        ' The switch buttons appear only when at least two views are available; with a single view
        ' there is nothing to switch.
        If (iViews > 1) Then
            Me.tsbChart.Visible = Me.AllowChart
            Me.tsbTable.Visible = Me.AllowTable
            Me.tsbMap.Visible = Me.HasMap
            Me.tsbSepViewSwitcher.Visible = True
        Else
            Me.tsbChart.Visible = False
            Me.tsbTable.Visible = False
            Me.tsbMap.Visible = False
            Me.tsbSepViewSwitcher.Visible = False
        End If

        ' The fallbacks are worked out from the current View. A table view that is no longer
        ' allowed becomes Map, and the setter then turns that into Chart if no map is attached. A
        ' chart view that is no longer allowed becomes Undefined. When View is Undefined, eNewView
        ' stays at its default, Undefined.
        Dim eNewView As eView

        If (View = eView.Table) Then eNewView = If(AllowTable, eView.Table, eView.Map)

        If (View = eView.Map) Then eNewView = If(HasMap = True, eView.Map, eView.Chart)

        If (View = eView.Chart) Then eNewView = If(AllowChart, eView.Chart, eView.Undefined)

        If (View <> eNewView) Then View = eNewView

        Call Me.LoadView()

    End Sub

    ''' <summary>
    ''' The chart fills the content panel. All three views stay in pnlContent, and LoadView shows
    ''' one and hides the others.
    ''' </summary>
    Private Sub InitializeChart()
        Me.moChart.BorderStyle = BorderStyle.None
        moChart.Dock = DockStyle.Fill
        pnlContent.Controls.Add(moChart)
    End Sub

    Private Sub InitializeTable()

        Me.Table.AllowCopy = True
        Me.moTable.Dock = DockStyle.Fill
        Me.moTable.MainView = Me.moTableView
        Me.moTable.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.moTableView})

        ' The header text is aligned to the top and drawn as HTML so that header captions can
        ' carry markup.
        Me.moTableView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.moTableView.GridControl = moTable
        Me.moTableView.OptionsView.AllowHtmlDrawHeaders = True

        Me.moTableView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ' The table is read-only and fixed. Columns are not generated from the data, and sorting,
        ' filtering, grouping, moving and editing are all turned off, so the view shows exactly
        ' the columns the code defines.
        Me.moTableView.OptionsBehavior.AutoPopulateColumns = False
        Me.moTableView.OptionsBehavior.Editable = False
        Me.moTableView.OptionsCustomization.AllowColumnMoving = False
        Me.moTableView.OptionsCustomization.AllowFilter = False
        Me.moTableView.OptionsCustomization.AllowGroup = False
        Me.moTableView.OptionsCustomization.AllowQuickHideColumns = False
        Me.moTableView.OptionsCustomization.AllowSort = False
        Me.moTableView.OptionsMenu.EnableColumnMenu = False
        Me.moTableView.OptionsNavigation.UseTabKey = False
        Me.moTableView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.moTableView.OptionsView.AllowHtmlDrawHeaders = True
        Me.moTableView.OptionsView.ShowGroupPanel = False
        Me.moTableView.OptionsView.ShowIndicator = False
        pnlContent.Controls.Add(Me.Table)
    End Sub

    ''' <summary>
    ''' This removes the map from this control's panel and drops the reference, so HasMap becomes
    ''' false. A later switch to Map then lands on Chart.
    ''' </summary>
    Public Sub DetachMap()
        If (HasMap = False) Then Return
        pnlContent.Controls.Remove(Map)
        Map = Nothing
    End Sub

    Private Sub LoadView()

        'hide the switcher if the chart is the only displayed thing.
        If (AllowChart = False OrElse (HasMap = False AndAlso AllowTable = False)) Then
            pnlToolbars.Controls.Remove(tsSwitcher)
        ElseIf Not pnlToolbars.Controls.Contains(tsSwitcher) Then
            pnlToolbars.Controls.Add(tsSwitcher)
        End If

        Select Case View
            Case eView.Chart
                Me.tsbChart.Checked = True
                Me.tsbTable.Checked = False
                Me.tsbMap.Checked = False
                ' The loop walks backwards so that RemoveAt does not shift the controls that have
                ' not been checked yet.
                For i As Integer = pnlToolbars.Controls.Count - 1 To 0 Step -1
                    If CType(pnlToolbars.Controls(i).Tag, String) = "map" Then
                        pnlToolbars.Controls.RemoveAt(i)
                    End If
                Next

                If (moChart IsNot Nothing) Then
                    ' The chart's own toolbar is put back while the chart is shown, and the map's
                    ' strip was removed above.
                    Me.pnlToolbars.Controls.Add(Me.moChart.tsChart)
                    Table?.Hide()
                    Map?.Hide()
                    Chart.Show()
                End If

            Case eView.Map
                Me.tsbChart.Checked = False
                Me.tsbTable.Checked = False
                Me.tsbMap.Checked = True
                For i As Integer = pnlToolbars.Controls.Count - 1 To 0 Step -1
                    If CType(pnlToolbars.Controls(i).Tag, String) = "chart" Then
                        pnlToolbars.Controls.RemoveAt(i)
                    End If
                Next

                If (HasMap = True) Then
                    ' The map's own toolbar replaces the chart-tagged strips while the map is
                    ' shown.
                    pnlToolbars.Controls.Add(Map.tsMap)
                    Table?.Hide()
                    Chart?.Hide()
                    Map.Show()
                End If

            Case eView.Table
                Me.tsbChart.Checked = False
                Me.tsbTable.Checked = True
                Me.tsbMap.Checked = False
                ' The table has no toolbar of its own, so both chart-tagged and map-tagged strips
                ' are removed.
                For i As Integer = pnlToolbars.Controls.Count - 1 To 0 Step -1
                    If CType(pnlToolbars.Controls(i).Tag,
                             String) = "chart" OrElse
                       CType(pnlToolbars.Controls(i).Tag,
                             String) = "map" Then
                        pnlToolbars.Controls.RemoveAt(i)
                    End If
                Next

                If (Me.Table IsNot Nothing) Then
                    Chart?.Hide()
                    Map?.Hide()
                    Me.Table.Show()
                End If
        End Select
    End Sub

    Friend Sub UpdateStrings()
        ' The button captions come from Languages.Strings, and the chart then updates its own
        ' texts.
        Me.tsbChart.Text = Languages.Strings.Chart
        Me.tsbMap.Text = Languages.Strings.Map
        Me.tsbTable.Text = Languages.Strings.Table

        Me.Chart?.UpdateStrings()
    End Sub

#Region " Private Members "

    Private m_eView As eView
    Private mbAllowChart As Boolean
    Private mbAllowTable As Boolean
    Private moChart As ucChart
    Private moTable As DXGridEx
    Private moTableView As DevExpress.XtraGrid.Views.Grid.GridView

#End Region

End Class
