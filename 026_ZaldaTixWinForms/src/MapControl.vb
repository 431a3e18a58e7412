' Wraps a Telerik RadMap (a WPF control) inside a WinForms user control and passes map activity to
' the containing form, mostly through events. The constructor builds the map and merges its style
' dictionaries. The map's Initialized handler finishes the setup: it sets the zoom range, adds the
' one visualization layer that VizLayer returns, creates the attribution text block and builds the
' tile providers and their menu. Pointer handlers turn the cursor position into coordinates and
' raise them to the host. A pin drag is tracked in MapPin from left-button down to left-button up.
' Providers is Shared, so the list from the latest RefreshProviders call on any instance is the
' one every instance reads.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Imaging
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Shapes

Imports System.Drawing.Imaging

Imports Telerik.Windows.Controls.Map
Imports Telerik.Windows.Media.Imaging

Namespace ZaldaTix.WinForms
Partial Friend NotInheritable Class MapControl

#Region " Private Members "
    ''' <summary>
    ''' The pin being dragged, or Nothing when no drag is in progress. It is set on left-button down
    ''' over a pin, followed by MouseMove, and cleared on left-button up or by ClearOverlays.
    ''' </summary>
    Private moMapPin As MapPinPoint
    ''' <summary>
    ''' The center asked for by SetView or the locations menu. Location.Empty means none, and
    ''' MoveToCenter then leaves the map where it is.
    ''' </summary>
    Private moLocation As Location
    Private WithEvents moMap As Telerik.Windows.Controls.RadMap

    ''' <summary>
    ''' Text block that holds the provider attributions. It is created in moMap_Initialized, and
    ''' UpdateProvider writes into it, so UpdateProvider only works after that handler has run.
    ''' </summary>
    Private moStatusControl As TextBlock
    ''' <summary>
    ''' A WinForms process has no WPF Application by default. One is created here so the relative
    ''' resource URIs loaded in the constructor can be resolved.
    ''' </summary>
    Private moApp As System.Windows.Application
    Private Shared moProviders As ProviderManagerCollection
    ''' <summary>
    ''' Declared WithEvents so that its cleared, added and removed events keep the tsbLocations
    ''' drop-down in step with the collection.
    ''' </summary>
    Private WithEvents moNavigationItems As NavigationItemCollection

    Public Event SelectedProviderChanged(ByVal sNewProvider As String)

    Public Event MapMouseClick(ByVal dLongitude As Double, ByVal dLatitude As Double)
    Public Event ZoomChanged(ByVal iNewZoomLevel As Integer)
    ''' <summary>
    ''' The ByRef events (FileDirectoryRequested, FileNameRequested and the text argument of
    ''' MapMouseMove) let a handler write a value back to the control. With no handler, the value
    ''' stays Nothing.
    ''' </summary>
    Public Event FileDirectoryRequested(ByRef sDirectory As String)
    Public Event FileDirectoryChanged(ByVal sNewDirectory As String)
    Public Event FileNameRequested(ByRef sFileName As String)
    Public Event MapMouseMove(ByVal dLongitude As Double, ByVal dLatitude As Double, ByRef sMouseXText As String)
    Public Event MapCenterChanged(ByVal dLongitude As Double, ByVal dLatitude As Double)
    Public Event MapPointMoved(ByVal sTag As String, ByVal dLongitude As Double, ByVal dLatitude As Double)
    Public Event ContextMenuRequest(ByVal dLongitude As Double, ByVal dLatitude As Double, ByVal sTag As String)
    Public Event DrawMapForPrinting(ByVal oSender As MapControl)
    Public Event ExportToKML(ByVal sFileName As String)
    Public Event ExportToKMZ(ByVal sFileName As String)

    ''' <summary>
    ''' The center recorded when panning finishes. CheckForNewCenter sets it back to Empty after
    ''' reporting it, so each pan is reported only once.
    ''' </summary>
    Private moLastKnownCenter As Location
    Private msSelectedProviderTag As String
    Private msDefaultProvider As String
    Private mbRunOnce As Boolean
#End Region

#Region " Constructor "
    ''' <summary>
    ''' InitializeComponent must run first because the hosts, labels and toolbar buttons used below
    ''' are created there. The WPF Application must exist before LoadComponent is called.
    ''' </summary>
    Public Sub New(ByVal sSelectedProviderTag As String, ByVal sDefaultProvider As String)
        InitializeComponent()

        If System.Windows.Application.Current Is Nothing Then
            moApp = New System.Windows.Application
        End If

        moNavigationItems = New NavigationItemCollection

        SelectedProviderTag = sSelectedProviderTag
        DefaultProvider = sDefaultProvider

        ' Starting from Empty means MoveToCenter does nothing until SetView or a location menu
        ' item supplies a real center.
        CurrentLocation = Telerik.Windows.Controls.Map.Location.Empty
        moMap = New Telerik.Windows.Controls.RadMap()

        ' Merging these dictionaries into the map's resources makes their templates reachable
        ' through FindTemplate, which searches the map's resources.
        Dim oStyleDictionary As ResourceDictionary = CType(System.Windows.Application.LoadComponent(New Uri("/Resources/Styles/Map/MapPin.xaml", System.UriKind.Relative)), ResourceDictionary)
        moMap.Resources.MergedDictionaries.Add(oStyleDictionary)

        oStyleDictionary = CType(System.Windows.Application.LoadComponent(New Uri("/Resources/Styles/Map/UserLocation.xaml", System.UriKind.Relative)), ResourceDictionary)
        moMap.Resources.MergedDictionaries.Add(oStyleDictionary)

        ' Puts the WPF map into the WinForms host. Layers, zoom limits and providers are added
        ' later, in moMap_Initialized.
        hostMap.Child = moMap

        tsbZoomOut.ToolTipText = "Zoom out"
        tsbZoomIn.ToolTipText = "Zoom in"
        lblMouseLocation.Text = String.Empty
        ' This text stays visible until the host sets StatusMessage to an empty string.
        lblStatus.Text = "Now loading" & Environment.NewLine & "Please wait..."

        UpdateLanguage()
    End Sub
#End Region

#Region " Properties "
    Private Property MapPin() As MapPinPoint
        Get
            Return moMapPin
        End Get
        Set(ByVal value As MapPinPoint)
            moMapPin = value
        End Set
    End Property

    Private Property CurrentLocation() As Location
        Get
            Return moLocation
        End Get
        Set(ByVal value As Location)
            moLocation = value
        End Set
    End Property

    Private Property LastKnownCenter() As Location
        Get
            Return moLastKnownCenter
        End Get
        Set(ByVal value As Location)
            moLastKnownCenter = value
        End Set
    End Property

    ''' <summary>
    ''' Reads back as True only for Kilometer. Any other distance unit on the map reads as False.
    ''' </summary>
    Public Property UseMetricUnits() As Boolean
        Get
            Return moMap.DistanceUnit = DistanceUnit.Kilometer
        End Get
        Set(ByVal value As Boolean)
            If value Then
                moMap.DistanceUnit = DistanceUnit.Kilometer
            Else
                moMap.DistanceUnit = DistanceUnit.Mile
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting an empty string hides the label, and any other text shows it centered. The value
    ''' must not be Nothing, because its Length is read directly.
    ''' </summary>
    Public Property StatusMessage as String
        Get
            Return lblStatus.Text
        End Get
        Set(ByVal Value as String)
            If (Value.Length = 0) Then
                lblStatus.Visible = False
                lblStatus.Text = Value
            Else
                lblStatus.Text = Value
                lblStatus.Visible = True
                PositionStatus()
                ' DoEvents lets the label paint now, before the caller goes on with long work on
                ' the UI thread.
                System.Windows.Forms.Application.DoEvents()
            End If
        End Set
    End Property

    Private Readonly Property VizLayer() As VisualizationLayer
        Get
            ' Expects item 0 to be the layer added in moMap_Initialized. Before that handler runs,
            ' Items is empty and this call fails.
            Return CType(moMap.Items(0), VisualizationLayer)
        End Get
    End Property

    Private Property SelectedProviderTag() As String
        Get
            Return msSelectedProviderTag
        End Get
        Set(ByVal value As String)
            msSelectedProviderTag = value
        End Set
    End Property

    Private Property DefaultProvider() As String
        Get
            Return msDefaultProvider
        End Get
        Set(ByVal value As String)
            msDefaultProvider = value
        End Set
    End Property

    Private Shared Property Providers() As ProviderManagerCollection
        Get
            Return moProviders
        End Get
        Set(ByVal Value As ProviderManagerCollection)
            moProviders = Value
        End Set
    End Property

    Public Property LegendImage() As System.Drawing.Image
        Get
            Return picLegend.Image
        End Get
        Set(ByVal value As System.Drawing.Image)
            picLegend.Image = value
            ' The legend box is shown only while an image is set.
            picLegend.Visible = Not (value Is Nothing)
        End Set
    End Property

    Public ReadOnly Property NavigationItems() As NavigationItemCollection
        Get
            Return moNavigationItems
        End Get
    End Property

    Private Property RunOnce() As Boolean
        Get
            Return mbRunOnce
        End Get
        Set(ByVal value As Boolean)
            mbRunOnce = value
        End Set
    End Property

#End Region

#Region " Public Functions "
    ''' <summary>
    ''' An empty or Nothing argument falls back to "Bing". Both providers get the same resource
    ''' path. If the remembered tag is not among the new providers, the first one is chosen and the
    ''' host is told. UpdateProvider then swaps the map tiles, and the menu is rebuilt with a check
    ''' mark on the active provider.
    ''' </summary>
    Public Sub RefreshProviders(ByVal strDefaultProvider As String)
        If String.IsNullOrEmpty(strDefaultProvider) Then
            DefaultProvider = "Bing"
        Else
            DefaultProvider = strDefaultProvider
        End If

        ' This replaces the Shared list, so other instances pick up the new providers on their
        ' next UpdateProvider call.
        Providers = New ProviderManagerCollection

        Dim oRoadProvider As New ProviderManagerBingRoad
        Dim oAerialProvider As New ProviderManagerBingAerial

        oRoadProvider.SetProviderResourcePath(DefaultProvider)
        Providers.Add(oRoadProvider)

        oAerialProvider.SetProviderResourcePath(DefaultProvider)
        Providers.Add(oAerialProvider)

        ' Example: a tag kept from earlier that matches neither new provider makes Providers(0)
        ' the selection, and SelectedProviderChanged is raised with that tag.
        If Not Providers.Contains(SelectedProviderTag) Then
            'No provider has been selected.  Take the first provider.
            SelectedProviderTag = Providers(0).GetProviderTag
            ' Raised before UpdateProvider so the host can store the fallback selection.
            RaiseEvent SelectedProviderChanged(SelectedProviderTag)
        End If

        UpdateProvider()

        tsbProvider.DropDownItems.Clear()

        For Each oCurProvider As ProviderManager In Providers
            'Put the newly created provider into the menu system
            Dim oItem As New System.Windows.Forms.ToolStripMenuItem
            oItem.Text = oCurProvider.GetProviderText
            oItem.Tag = oCurProvider.GetProviderTag

            If oCurProvider.GetProviderTag = SelectedProviderTag Then
                oItem.Checked = True
            End If

            oItem.CheckOnClick = True
            oItem.DisplayStyle = ToolStripItemDisplayStyle.Text
            tsbProvider.DropDownItems.Add(oItem)
        Next

    End Sub
#End Region

#Region " Event Methods "
    Private Sub moNavigationItems_CollectionCleared() Handles moNavigationItems.CollectionCleared
        tsbLocations.DropDownItems.Clear()
    End Sub

    Private Sub moNavigationItems_ItemAdded(ByVal sKey As String) Handles moNavigationItems.ItemAdded
        Dim oItem As New System.Windows.Forms.ToolStripMenuItem
        oItem.Text = NavigationItems.Item(sKey).LocationName
        ' The name is set to the collection key because RemoveByKey and
        ' tsbLocations_DropDownItemClicked both find items by it.
        oItem.Name = sKey
        oItem.DisplayStyle = ToolStripItemDisplayStyle.Text
        tsbLocations.DropDownItems.Add(oItem)
    End Sub

    Private Sub moNavigationItems_ItemRemoved(ByVal sKey As String) Handles moNavigationItems.ItemRemoved
        tsbLocations.DropDownItems.RemoveByKey(sKey)
    End Sub

    ''' <summary>
    ''' Only shapes whose ExtendedData holds a true CanBeContextMenued value get the right-click
    ''' handler. e.Data must be an ExtendedDataProvider, or the cast throws.
    ''' </summary>
    Private Sub VisualizationLayer_MapShapeVisualizationCreated(sender As Object, e As MapShapeOperationEventArgs)
        If (CType(e.Data, ExtendedDataProvider).ExtendedData IsNot Nothing) AndAlso (CType(e.Data, ExtendedDataProvider).ExtendedData.HasValue("CanBeContextMenued")) AndAlso (CBool(CType(e.Data, ExtendedDataProvider).ExtendedData.GetValue("CanBeContextMenued"))) Then
            AddHandler e.Visualization.MouseRightButtonUp, AddressOf Visualization_MouseRightButtonUp
        End If
    End Sub

    ''' <summary>
    ''' Uses the same test as the created handler, so a handler is removed only from visualizations
    ''' where one was added.
    ''' </summary>
    Private Sub VisualizationLayer_MapShapeVisualizationRemoved(sender As Object, e As MapShapeOperationEventArgs)
        If (CType(e.Data, ExtendedDataProvider).ExtendedData IsNot Nothing) AndAlso (CType(e.Data, ExtendedDataProvider).ExtendedData.HasValue("CanBeContextMenued")) AndAlso (CBool(CType(e.Data, ExtendedDataProvider).ExtendedData.GetValue("CanBeContextMenued"))) Then
            RemoveHandler e.Visualization.MouseRightButtonUp, AddressOf Visualization_MouseRightButtonUp
        End If
    End Sub

    ''' <summary>
    ''' Marking the event handled stops the map's own context menu. The host receives the cursor
    ''' coordinates with an empty tag, meaning no pin or shape was hit.
    ''' </summary>
    Private Sub moMap_ContextMenuOpening(ByVal sender As Object, ByVal e As ContextMenuEventArgs) Handles moMap.ContextMenuOpening
        e.Handled = True

        Dim oCoords As Location = MousePositionToGeoCoords()
        'override base context menu
        RaiseEvent ContextMenuRequest(oCoords.Longitude, oCoords.Latitude, String.Empty)
    End Sub

    ''' <summary>
    ''' The zoom range of 2 to 19 set here is what EnableControls compares against. The map's own
    ''' navigation chrome is hidden because the toolbar replaces it. The layer must be added before
    ''' VizLayer is used, and the status text block must exist before RefreshProviders, since
    ''' UpdateProvider writes attributions into it.
    ''' </summary>
    Private Sub moMap_Initialized(ByVal sender As Object, ByVal e As EventArgs) Handles moMap.Initialized
        moMap.MinZoomLevel = 2
        moMap.MaxZoomLevel = 19

        moMap.MouseClickMode = CType(0, MouseBehavior)
        moMap.MouseDoubleClickMode = CType(4, MouseBehavior)
        moMap.SnapsToDevicePixels = True

        moMap.UseSpringAnimations = False

        moMap.CommandBarVisibility = System.Windows.Visibility.Collapsed
        moMap.NavigationVisibility = System.Windows.Visibility.Collapsed
        moMap.ZoomBarPresetsVisibility = System.Windows.Visibility.Collapsed
        moMap.ZoomBarVisibility = System.Windows.Visibility.Collapsed
        moMap.MouseLocationIndicatorVisibility = System.Windows.Visibility.Collapsed
        moMap.MiniMapExpanderVisibility = System.Windows.Visibility.Collapsed
        moMap.Items.Add(New Telerik.Windows.Controls.Map.VisualizationLayer)

        AddHandler VizLayer.MapShapeVisualizationCreated, AddressOf VisualizationLayer_MapShapeVisualizationCreated
        AddHandler VizLayer.MapShapeVisualizationRemoved, AddressOf VisualizationLayer_MapShapeVisualizationRemoved

        VizLayer.RenderWhileMotion = False
        VizLayer.UseBitmapCache = False

        moStatusControl = New TextBlock
        ' Black at alpha 20 of 255 gives the attribution strip a faint, mostly transparent
        ' background.
        moStatusControl.Background = New SolidColorBrush(System.Windows.Media.Color.FromArgb(20, 0, 0, 0))
        moStatusControl.VerticalAlignment = VerticalAlignment.Bottom
        hostAttributions.Child = moStatusControl

        RefreshProviders(DefaultProvider)
    End Sub

    ''' <summary>
    ''' Keyboard, stylus, touch and left-button releases all end with CheckForNewCenter. A pan
    ''' recorded by PanningFinished is therefore reported once the input gesture is over.
    ''' </summary>
    Private Sub moMap_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles moMap.KeyUp
        CheckForNewCenter()
    End Sub

    Private Sub moMap_MapMouseClick(ByVal sender As Object, ByVal e As MapMouseRoutedEventArgs) Handles moMap.MapMouseClick
        RaiseEvent MapMouseClick(e.Location.Longitude, e.Location.Latitude)
    End Sub

    ''' <summary>
    ''' With no pin being dragged, this is the end of a pan. Otherwise the drag ends: capture is
    ''' released, the host gets the pin's tag and the coordinates under the cursor, and MapPin is
    ''' cleared.
    ''' </summary>
    Private Sub moMap_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles moMap.MouseLeftButtonUp
        If MapPin Is Nothing Then
            CheckForNewCenter()
        Else
            moMap.ReleaseMouseCapture()
            Dim oCoords As Location = MousePositionToGeoCoords()

            RaiseEvent MapPointMoved(CStr(MapPin.Tag), oCoords.Longitude, oCoords.Latitude)

            MapPin = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The host fills the text for lblMouseLocation. Leaving it Nothing empties the label. During a
    ''' drag, the pin follows the cursor.
    ''' </summary>
    Private Sub moMap_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles moMap.MouseMove
        Dim oCoords As Location = MousePositionToGeoCoords()

        Dim sMouseText As String = Nothing
        RaiseEvent MapMouseMove(oCoords.Longitude, oCoords.Latitude, sMouseText)
        lblMouseLocation.Text = sMouseText

        If Not MapPin Is Nothing Then
            MapLayer.SetLocation(MapPin, oCoords)
        End If
    End Sub

    ''' <summary>
    ''' This only records the center. Reporting waits for the next release event that calls
    ''' CheckForNewCenter.
    ''' </summary>
    Private Sub moMap_PanningFinished(sender As Object, e As RoutedEventArgs) Handles moMap.PanningFinished
        LastKnownCenter = moMap.Center
    End Sub

    Private Sub moMap_StylusUp(ByVal sender As Object, ByVal e As StylusEventArgs) Handles moMap.StylusUp
        CheckForNewCenter()
    End Sub

    Private Sub moMap_TouchUp(ByVal sender As Object, ByVal e As TouchEventArgs) Handles moMap.TouchUp
        CheckForNewCenter()
    End Sub

    ''' <summary>
    ''' After every zoom change the host is notified and the zoom buttons are re-enabled or disabled
    ''' at the limits.
    ''' </summary>
    Private Sub moMap_ZoomChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles moMap.ZoomChanged
        RaiseEvent ZoomChanged(moMap.ZoomLevel)
        EnableControls()
    End Sub

    ''' <summary>
    ''' A new drag starts only when none is running. Capturing the mouse keeps move and release
    ''' events coming to the map even if the cursor leaves the pin. Marking the event handled keeps
    ''' it from routing on to the map.
    ''' </summary>
    Private Sub MapPinPoint_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        If MapPin Is Nothing Then
            moMap.CaptureMouse()
            e.Handled = True

            MapPin = CType(sender, MapPinPoint)
        End If
    End Sub

    ''' <summary>
    ''' Same as the map's context menu, but it passes the pin's Tag so the host knows which pin was
    ''' clicked.
    ''' </summary>
    Private Sub MapPinPoint_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
        Dim oCoords As Location = MousePositionToGeoCoords()
        'override base context menu
        RaiseEvent ContextMenuRequest(oCoords.Longitude, oCoords.Latitude, CStr(CType(sender, MapPinPoint).Tag))
    End Sub

    ''' <summary>
    ''' The sender is the ContentPresenter of a shape visualization. Its Content is the
    ''' MapShapeData, whose "Tag" entry in ExtendedData identifies the shape to the host.
    ''' </summary>
    Private Sub Visualization_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
        Dim oCoords As Location = MousePositionToGeoCoords()
        Dim extendedData As ExtendedData = CType(CType(sender, ContentPresenter).Content, MapShapeData).ExtendedData
        'override base context menu
        RaiseEvent ContextMenuRequest(oCoords.Longitude, oCoords.Latitude, CStr(extendedData.GetValue("Tag")))
    End Sub

    ''' <summary>
    ''' Steps one zoom level down. Example: going from 3 to 2 reaches MinZoomLevel, so
    ''' EnableControls disables this button.
    ''' </summary>
    Private Sub tsbZoomOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbZoomOut.Click
        System.Windows.Forms.Application.DoEvents()
        moMap.ZoomLevel -= 1
        EnableControls()
    End Sub

    ''' <summary>
    ''' Steps one zoom level up. Example: going from 18 to 19 reaches MaxZoomLevel, so the zoom-in
    ''' button is disabled.
    ''' </summary>
    Private Sub tsbZoomIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbZoomIn.Click
        moMap.ZoomLevel += 1
        EnableControls()
    End Sub

    Private Sub tsbProvider_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tsbProvider.DropDownItemClicked
        System.Windows.Forms.Application.DoEvents()

        ' Each menu item's Tag holds its provider tag, set in RefreshProviders.
        SelectedProviderTag = CStr(e.ClickedItem.Tag)
        RaiseEvent SelectedProviderChanged(SelectedProviderTag)

        For Each oItem As System.Windows.Forms.ToolStripMenuItem In tsbProvider.DropDownItems
            oItem.Checked = False
        Next

        UpdateProvider()
    End Sub

    ''' <summary>
    ''' The item Name is the navigation key. Latitude is passed first to Location. Setting
    ''' LastKnownCenter before CheckForNewCenter makes the jump get reported to the host right away,
    ''' after which it is set back to Empty.
    ''' </summary>
    Private Sub tsbLocations_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tsbLocations.DropDownItemClicked
        System.Windows.Forms.Application.DoEvents()

        CurrentLocation = New Location(CDbl(moNavigationItems.Item(e.ClickedItem.Name).Latitude), CDbl(moNavigationItems.Item(e.ClickedItem.Name).Longitude))
        LastKnownCenter = CurrentLocation
        MoveToCenter()
        CheckForNewCenter()
    End Sub

    ''' <summary>
    ''' MapToImage returns Nothing on failure, and then nothing is copied. The legend is drawn onto
    ''' the bitmap at the same offset picLegend has inside the control.
    ''' </summary>
    Private Sub tsbExportClipboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbExportClipboard.Click
        System.Windows.Forms.Application.DoEvents()
        Using bmpImage As System.Drawing.Bitmap = MapToImage()
            If bmpImage Is Nothing Then Return

            If LegendImage IsNot Nothing Then
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmpImage)
                    g.DrawImage(LegendImage, picLegend.Location)
                End Using
            End If

            System.Windows.Forms.Clipboard.SetImage(bmpImage)
        End Using
    End Sub

    ''' <summary>
    ''' The host supplies the starting directory. The image is saved as PNG, and
    ''' FileDirectoryChanged is raised only when the chosen folder differs from the one supplied. A
    ''' Nothing start directory compares like an empty string, so any real folder counts as
    ''' different.
    ''' </summary>
    Private Sub tsbExportFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbExportFile.Click
        System.Windows.Forms.Application.DoEvents()
        Dim sInitialDir As String = Nothing

        Using bmpImage As System.Drawing.Bitmap = MapToImage()
            If bmpImage Is Nothing Then Return

            RaiseEvent FileDirectoryRequested(sInitialDir)

            Using sfd As New System.Windows.Forms.SaveFileDialog
                If Not String.IsNullOrEmpty(sInitialDir) Then
                    sfd.InitialDirectory = sInitialDir
                End If

                sfd.DefaultExt = "png"
                sfd.Filter = "PNG files (*.PNG)|*.PNG"

                If sfd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    System.Windows.Forms.Application.DoEvents()

                    Using saveFile As System.IO.Stream = System.IO.File.Create(sfd.FileName)
                        bmpImage.Save(saveFile, System.Drawing.Imaging.ImageFormat.Png)
                    End Using

                    Dim sFileDirectory As String = System.IO.Path.GetDirectoryName(sfd.FileName)

                    If sFileDirectory <> sInitialDir Then
                        RaiseEvent FileDirectoryChanged(sFileDirectory)
                    End If
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The control only picks the file. Writing the KML is left to the ExportToKML handler, and the
    ''' folder is reported back the same way as for PNG.
    ''' </summary>
    Private Sub tsbExportKML_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbExportKML.Click
        System.Windows.Forms.Application.DoEvents()

        Trace.WriteLine("Exporting to KML")

        Dim sInitialDir As String = Nothing
        Dim sInitialFile As String = Nothing

        RaiseEvent FileDirectoryRequested(sInitialDir)
        RaiseEvent FileNameRequested(sInitialFile)

        Using sfd As New System.Windows.Forms.SaveFileDialog
            If Not String.IsNullOrEmpty(sInitialDir) Then
                sfd.InitialDirectory = sInitialDir
            End If

            sfd.DefaultExt = "kml"
            sfd.FileName = sInitialFile
            sfd.Filter = "Keyhole Markup Language protocol (*.KML)|*.KML"

            If sfd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                System.Windows.Forms.Application.DoEvents()

                RaiseEvent ExportToKML(sfd.FileName)

                Dim sFileDirectory As String = System.IO.Path.GetDirectoryName(sfd.FileName)

                If sFileDirectory <> sInitialDir Then
                    RaiseEvent FileDirectoryChanged(sFileDirectory)
                End If
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Same flow as the KML export, with the writing left to the ExportToKMZ handler.
    ''' </summary>
    Private Sub tsbExportKMZ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbExportKMZ.Click
        System.Windows.Forms.Application.DoEvents()

        Dim sInitialDir As String = Nothing
        Dim sInitialFile As String = Nothing

        RaiseEvent FileDirectoryRequested(sInitialDir)
        RaiseEvent FileNameRequested(sInitialFile)

        Using sfd As New System.Windows.Forms.SaveFileDialog
            If Not String.IsNullOrEmpty(sInitialDir) Then
                sfd.InitialDirectory = sInitialDir
            End If

            sfd.DefaultExt = "kmz"
            sfd.FileName = sInitialFile
            sfd.Filter = "Google zipped Keyhole Markup Language protocol (*.KMZ)|*.KMZ"

            If sfd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                System.Windows.Forms.Application.DoEvents()

                RaiseEvent ExportToKMZ(sfd.FileName)

                Dim sFileDirectory As String = System.IO.Path.GetDirectoryName(sfd.FileName)

                If sFileDirectory <> sInitialDir Then
                    RaiseEvent FileDirectoryChanged(sFileDirectory)
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Keeps the status label centered when the control changes size.
    ''' </summary>
    Private Sub Map_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        PositionStatus()
    End Sub
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Reports a recorded center at most once. Clearing it to Empty means later releases without a
    ''' new pan raise nothing.
    ''' </summary>
    Private Sub CheckForNewCenter()
        If Not LastKnownCenter.IsEmpty Then
            RaiseEvent MapCenterChanged(LastKnownCenter.Longitude, LastKnownCenter.Latitude)
            LastKnownCenter = Telerik.Windows.Controls.Map.Location.Empty
        End If
    End Sub

    ''' <summary>
    ''' Reads the current screen cursor position instead of event arguments, so any handler can call
    ''' it. The screen point is turned into map-local coordinates and then into a geographic
    ''' Location.
    ''' </summary>
    Public Function MousePositionToGeoCoords() As Location
        Dim mouseWinPos As System.Drawing.Point = MousePosition
        Dim mouseControlPos As System.Windows.Point = moMap.PointFromScreen(New System.Windows.Point(mouseWinPos.X, mouseWinPos.Y))
        Return Telerik.Windows.Controls.Map.Location.GetCoordinates(moMap, mouseControlPos)
    End Function

    ''' <summary>
    ''' Pin handlers are removed before the layer is cleared so removed pins keep no handlers from
    ''' this control. MapPin is reset so a drag cannot continue on a pin that is gone.
    ''' </summary>
    Public Sub ClearOverlays()
        Dim _iItem As Integer

        For _iItem = 0 To VizLayer.Items.Count - 1
            Dim mpp As MapPinPoint = TryCast(VizLayer.Items(_iItem), MapPinPoint)

            If Not mpp Is Nothing Then
                RemoveHandler mpp.MouseLeftButtonDown, AddressOf MapPinPoint_MouseLeftButtonDown
                RemoveHandler mpp.MouseRightButtonUp, AddressOf MapPinPoint_MouseRightButtonUp
            End If
        Next _iItem

        VizLayer.Items.Clear()
        MapPin = Nothing
    End Sub

    ''' <summary>
    ''' Resource names get the "ZaldaTix.Resources." prefix. OnLoad makes the image read the whole
    ''' stream during EndInit.
    ''' </summary>
    Private Shared Function LoadResourceAsBitmapSource(ByVal sFileName As String) As BitmapSource
        Dim bi As New BitmapImage()

        Dim stream As System.IO.Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("ZaldaTix.Resources." & sFileName)

        bi.BeginInit()
        bi.CacheOption = BitmapCacheOption.OnLoad
        bi.StreamSource = stream
        bi.EndInit()

        Return bi
    End Function

    ''' <summary>
    ''' Points outside latitude −90..90 or longitude −180..180 are ignored and nothing is added.
    ''' Example: latitude 95 adds no pin. The drag and right-click handlers are attached only on
    ''' request and are removed again in ClearOverlays.
    ''' </summary>
    Public Sub AddMapPinPoint(ByVal mpnPin As MapPinPoint, ByVal dLongitude As Double, ByVal dLatitude As Double, ByVal bEnableMouseClicks As Boolean)
        If dLatitude >= -90 AndAlso dLatitude <= 90 AndAlso dLongitude >= -180 AndAlso dLongitude <= 180 Then
            MapLayer.SetLocation(mpnPin, New Location(dLatitude, dLongitude))

            If bEnableMouseClicks Then
                AddHandler mpnPin.MouseLeftButtonDown, AddressOf MapPinPoint_MouseLeftButtonDown
                AddHandler mpnPin.MouseRightButtonUp, AddressOf MapPinPoint_MouseRightButtonUp
            End If

            VizLayer.Items.Add(mpnPin)
        End If
    End Sub

    ''' <summary>
    ''' Shapes whose ExtendedData allows it get their right-click handler when the layer creates
    ''' their visualization.
    ''' </summary>
    Public Sub AddShape(ByVal shape As MapShapeData)
        VizLayer.Items.Add(shape)
    End Sub

    Private Sub MoveToCenter()
        If Not CurrentLocation.IsEmpty Then
            moMap.Center = CurrentLocation
        End If
    End Sub

    ''' <summary>
    ''' Argument order is zoom, latitude, longitude. The buttons are updated after the zoom is set,
    ''' and the new center is stored before the map moves.
    ''' </summary>
    Public Sub SetView(ByVal iZoomLevel As Integer, ByVal dLatitude As Double, ByVal dLongitude As Double)
        moMap.ZoomLevel = iZoomLevel
        EnableControls()
        CurrentLocation = New Location(dLatitude, dLongitude)
        MoveToCenter()
    End Sub

    ''' <summary>
    ''' The map is encoded to PNG in memory and decoded with GDI+. A second Bitmap is copied from
    ''' the decoded one because a GDI+ bitmap needs its source stream kept open, and this stream is
    ''' disposed when the Using block ends. Any failure is traced and gives Nothing.
    ''' </summary>
    Friend Function MapToImage() As System.Drawing.Bitmap
        Using ms As New System.IO.MemoryStream
            Try
                moMap.ExportToImage(ms, New System.Windows.Media.Imaging.PngBitmapEncoder)
                Using oDecoded As New System.Drawing.Bitmap(ms)
                    Return New System.Drawing.Bitmap(oDecoded)
                End Using
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Using
        Return Nothing
    End Function

#End Region

#Region " Private Methods "
    Private Sub PositionStatus()
        ' Integer division centers the label. Example: a width of 400 and a label width of 100 put
        ' Left at 150.
        lblStatus.Left = (Me.Width - lblStatus.Width) \ 2
        lblStatus.Top = (Me.Height - lblStatus.Height) \ 2
    End Sub

    ''' <summary>
    ''' Slot 0 holds the active tiled provider, so it is replaced rather than added to. The indexer
    ''' needs SelectedProviderTag to exist in Providers, which RefreshProviders makes sure of.
    ''' Attributions are cleared and rewritten for the new provider.
    ''' </summary>
    Private Sub UpdateProvider()
        If moMap.Providers.Count <> 0 Then
            moMap.Providers.RemoveAt(0)
        End If

        moMap.Providers.Insert(0, CType(Providers(SelectedProviderTag).CreateTiledProvider, Telerik.Windows.Controls.Map.MapProviderBase))

        moStatusControl.Inlines.Clear()
        Providers.Item(SelectedProviderTag).CreateAttributions(moStatusControl)
    End Sub

    ''' <summary>
    ''' A button is disabled only when the zoom is exactly at its limit.
    ''' </summary>
    Private Sub EnableControls()
        tsbZoomIn.Enabled = moMap.ZoomLevel <> moMap.MaxZoomLevel
        tsbZoomOut.Enabled = moMap.ZoomLevel <> moMap.MinZoomLevel
    End Sub
#End Region

#Region " Language Methods "
    ''' <summary>
    ''' Toolbar captions come from the localized string resources.
    ''' </summary>
    Private Sub UpdateLanguage()
        tsbExport.Text = My.Resources.Strings.Export
        tsbProvider.Text = My.Resources.Strings.Map
        tsbLocations.Text = My.Resources.Strings.Locations
        tsbExportClipboard.Text = My.Resources.Strings.MapExportClipboard
        tsbExportFile.Text = My.Resources.Strings.MapExportFile
        tsbExportKML.Text = My.Resources.Strings.MapExportKML
        tsbExportKMZ.Text = My.Resources.Strings.MapExportKMZ
        tsbExportPrinter.Text = My.Resources.Strings.MapExportPrinter
    End Sub
#End Region

    ''' <summary>
    ''' TryFindResource looks through the map's resources, including the merged style dictionaries.
    ''' It returns Nothing when the key is missing. A resource that is not a DataTemplate makes the
    ''' cast throw.
    ''' </summary>
    Public Function FindTemplate(ByVal sKey As String) As DataTemplate
        Dim result As Object = moMap.TryFindResource(sKey)
        If result IsNot Nothing Then
            Return CType(result, DataTemplate)
        End If
        Return Nothing 'not found
    End Function
End Class
End Namespace
