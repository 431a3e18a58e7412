' Holds one open project: its settings, its data files, its analyses, viewer and editor, and
' whether anything changed since the last save. A project is either created fresh through the
' constructor with abInitialize true, or built with abInitialize false and then filled by Load.
' Load reads a password-protected zip archive (.PVP, .PV3, .PVPAR) or an older XML project (.PV2),
' and each import calls Initialize before any setting is read. Change events from settings, files,
' event markers, the editor, the viewer and the analyses all lead to IsDirty or the Dirty event.
' Save, SaveAs and UpdateRecoveryFile all go through Write, which builds the archive in a
' temporary file and then copies it over the target. Units are kept per unit system, and
' SetUnitSystem with RefreshUnits pushes the active units into every file, every analysis and the
' editor.
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Xml
Imports Microsoft.Extensions.Logging

Public NotInheritable Class Project
    Implements IDisposable

    ''' <summary>
    ''' Raised by AddFile for each added file, except while AddingMultipleFiles is true; in that
    ''' case listeners get a single DoneAddingFiles instead.
    ''' </summary>
    Public Event FileAdded(ByVal aoFile As LORDATIX.Profiles.DataFile)
    Public Event DoneAddingFiles()
    ''' <summary>
    ''' Raised whenever IsDirty flips. It is also raised directly by the settings handler, which
    ''' leaves IsDirty unchanged.
    ''' </summary>
    Public Event Dirty()

    ''' <summary>
    ''' Settings are added to and fetched from moProperties under these integer values. The metric
    ''' and USCS pairs give each unit system its own distance and elevation unit slot.
    ''' </summary>
    Friend Enum eProperty
        CurrentView = 1
        SelectedAnalysis = 2
        UsingMetric = 3
        DistanceUnitMetric = 4
        ElevationUnitMetric = 5
        UsingMileposts = 6
        ShowEvents = 7

        DistanceUnitUSCS = 8
        ElevationUnitUSCS = 9
    End Enum

    ''' <summary>
    ''' Password applied to the archive both when ImportPV3Project opens it and when Write creates
    ''' it, so an archive written with another value cannot be read back here.
    ''' </summary>
    Private Const csKey As String = "30B05A60-B6AC-45fc-9683-6C1044A37365"

    ''' <summary>
    ''' Guards Dispose(Boolean) so that the data files are disposed at most once.
    ''' </summary>
    Private disposedValue As Boolean
    ''' <summary>
    ''' Full path of the last auto-recovery archive. UpdateRecoveryFile deletes the old file when
    ''' the name changes, and Save deletes it after a successful write.
    ''' </summary>
    Private Property RecoveryFile As String = ""
    Private Property ID As String = ""
    Private ReadOnly _dataFileFactory As LORDATIX.Profiles.IO.DataFileFactory
    Private ReadOnly _Logger As Microsoft.Extensions.Logging.ILogger(Of Project)
    ''' <summary>
    ''' Supplied by the caller. Initialize subscribes to its change events, ImportPV3Project fills
    ''' it from Editor.xml, and Write saves it to Editor.xml.
    ''' </summary>
    Public ReadOnly Property Editor As Editor

    ''' <summary>
    ''' Builds the location caption. With mileposts on it uses the milepost text plus kilometers or
    ''' miles, chosen by UsingMetric; otherwise it uses the distance text plus the current
    ''' DistanceUnit. Both branches pass the same UnitFormat value.
    ''' </summary>
    Public ReadOnly Property LocationText As String
        Get
            Dim lsText As String
            If UsingMileposts.GetValue Then
                If UsingMetric.GetValue Then
                    lsText = Languages.Strings.Milepost & LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.Kilometers).ToString(CType(3, LORDATIX.Units.UnitFormat))
                Else
                    lsText = Languages.Strings.Milepost & LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.Miles).ToString(CType(3, LORDATIX.Units.UnitFormat))
                End If
            Else
                lsText = Languages.Strings.Distance & LORDATIX.Units.UnitConversion.Units(DistanceUnit).ToString(CType(3, LORDATIX.Units.UnitFormat))
            End If
            Return lsText
        End Get
    End Property

    ''' <summary>
    ''' Set only by ImportPV2Project, when a listed file lies outside the project folder or the
    ''' factory returns Nothing; nothing here clears it again.
    ''' </summary>
    Private mbErrorLoadingFiles As Boolean
    Public ReadOnly Property ErrorLoadingFiles As Boolean
        Get
            Return mbErrorLoadingFiles
        End Get
    End Property
    ''' <summary>
    ''' Created in the constructor before Initialize, so the analyses and the viewer created there
    ''' share this same collection.
    ''' </summary>
    Public ReadOnly Property Files As LORDATIX.Profiles.DataFileCollection
    ''' <summary>
    ''' Declared WithEvents so that ValueChanged reaches moProperties_ValueChanged. It stays empty
    ''' until Initialize adds the settings, and every typed accessor below casts an item from it, so
    ''' those accessors are usable only after Initialize.
    ''' </summary>
    Private WithEvents moProperties As New LORDATIX.Properties.PropertyCollection
    ''' <summary>
    ''' Default indexer. Inside the class, Me(eProperty.X) fetches the item stored under that enum's
    ''' integer value.
    ''' </summary>
    Friend Default ReadOnly Property [Set](ByVal aiID As eProperty) As LORDATIX.Properties.IProperty
        Get
            Return moProperties.Item(CInt(aiID))
        End Get
    End Property
    ''' <summary>
    ''' Created in Initialize. Declared WithEvents so that AnalysisChanged marks the project dirty.
    ''' </summary>
    Private WithEvents moAnalyses As AnalysisCollection
    Public ReadOnly Property Analyses As AnalysisCollection
        Get
            Return moAnalyses
        End Get
    End Property
    Public Property Title As String = ""
    Private mbIsDirty As Boolean
    ''' <summary>
    ''' The private setter raises Dirty only on an actual change, so a stream of change events while
    ''' the project is already dirty produces one notification.
    ''' </summary>
    Public Property IsDirty As Boolean
        Get
            Return mbIsDirty
        End Get
        Private Set(ByVal value As Boolean)
            If mbIsDirty <> value Then
                mbIsDirty = value
                RaiseEvent Dirty()
            End If
        End Set
    End Property

    Private mbBusy As Boolean
    ''' <summary>
    ''' True while Save, SaveAs or UpdateRecoveryFile runs. UpdateRecoveryFile restores the earlier
    ''' value rather than clearing it, because SaveAs calls it while Busy is already true.
    ''' </summary>
    Public Property Busy As Boolean
        Get
            Return mbBusy
        End Get
        Private Set(ByVal value As Boolean)
            mbBusy = value
        End Set
    End Property

    ''' <summary>
    ''' Becomes true when the constructor finishes initializing or an import completes. Load
    ''' post-processes only when it is true, and AddFile marks the project dirty only after it is
    ''' set, so files added during loading don't count as edits.
    ''' </summary>
    Private mbLoaded As Boolean
    Public ReadOnly Property Loaded As Boolean
        Get
            Return mbLoaded
        End Get
    End Property

    ''' <summary>
    ''' Target path for Save. It is set by Load only for .PVP files, and by SaveAs; while it is
    ''' empty, Save writes nothing and reports success.
    ''' </summary>
    Private msFile As String = ""

    Public ReadOnly Property CurrentView As ProjectView
        Get
            Return DirectCast(Me(eProperty.CurrentView), ProjectView)
        End Get
    End Property

    Public ReadOnly Property SelectedAnalysis As AnalysisType
        Get
            Return DirectCast(Me(eProperty.SelectedAnalysis), AnalysisType)
        End Get
    End Property

    Public ReadOnly Property UsingMetric As LORDATIX.Properties.TGBoolean
        Get
            Return DirectCast(Me(eProperty.UsingMetric), LORDATIX.Properties.TGBoolean)
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes whichever stored slot matches UsingMetric at call time. Setting UsingMetric
    ''' first decides which slot is touched, which is the order SetUnitSystem and ImportPV2Project
    ''' follow.
    ''' </summary>
    Public Property DistanceUnit As LORDATIX.Units.eUnit
        Get
            Dim leUnit As LORDATIX.Units.eUnit
            If UsingMetric.GetValue Then
                leUnit = CType(DirectCast(Me(eProperty.DistanceUnitMetric), LORDATIX.Properties.TGInt32).GetValue, LORDATIX.Units.eUnit)
            Else
                leUnit = CType(DirectCast(Me(eProperty.DistanceUnitUSCS), LORDATIX.Properties.TGInt32).GetValue, LORDATIX.Units.eUnit)
            End If
            Return leUnit
        End Get
        Set(ByVal value As LORDATIX.Units.eUnit)
            If UsingMetric.GetValue Then
                DirectCast(Me(eProperty.DistanceUnitMetric), LORDATIX.Properties.TGInt32).SetValue(CInt(value))
            Else
                DirectCast(Me(eProperty.DistanceUnitUSCS), LORDATIX.Properties.TGInt32).SetValue(CInt(value))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fixed per unit system, with no stored setting: kilometers when metric, miles otherwise.
    ''' </summary>
    Public ReadOnly Property MilepostUnit As LORDATIX.Units.eUnit
        Get
            Dim leUnit As LORDATIX.Units.eUnit
            If UsingMetric.GetValue Then
                leUnit = LORDATIX.Units.eUnit.Kilometers
            Else
                leUnit = LORDATIX.Units.eUnit.Miles
            End If
            Return leUnit
        End Get
    End Property

    ''' <summary>
    ''' Same slot selection as DistanceUnit, applied to the two elevation slots.
    ''' </summary>
    Public Property ElevationUnit As LORDATIX.Units.eUnit
        Get
            Dim leUnit As LORDATIX.Units.eUnit
            If UsingMetric.GetValue Then
                leUnit = CType(DirectCast(Me(eProperty.ElevationUnitMetric), LORDATIX.Properties.TGInt32).GetValue, LORDATIX.Units.eUnit)
            Else
                leUnit = CType(DirectCast(Me(eProperty.ElevationUnitUSCS), LORDATIX.Properties.TGInt32).GetValue, LORDATIX.Units.eUnit)
            End If
            Return leUnit
        End Get
        Set(ByVal value As LORDATIX.Units.eUnit)
            If UsingMetric.GetValue Then
                DirectCast(Me(eProperty.ElevationUnitMetric), LORDATIX.Properties.TGInt32).SetValue(CInt(value))
            Else
                DirectCast(Me(eProperty.ElevationUnitUSCS), LORDATIX.Properties.TGInt32).SetValue(CInt(value))
            End If
        End Set
    End Property

    ''' <summary>
    ''' These four accessors reach one slot directly, whatever UsingMetric holds. That lets
    ''' Initialize and the milepost handling set both systems' units at once.
    ''' </summary>
    Private ReadOnly Property DistanceUnitMetric As LORDATIX.Properties.TGInt32
        Get
            Return DirectCast(Me(eProperty.DistanceUnitMetric), LORDATIX.Properties.TGInt32)
        End Get
    End Property

    Private ReadOnly Property DistanceUnitUSCS As LORDATIX.Properties.TGInt32
        Get
            Return DirectCast(Me(eProperty.DistanceUnitUSCS), LORDATIX.Properties.TGInt32)
        End Get
    End Property

    Private ReadOnly Property ElevationUnitMetric As LORDATIX.Properties.TGInt32
        Get
            Return DirectCast(Me(eProperty.ElevationUnitMetric), LORDATIX.Properties.TGInt32)
        End Get
    End Property

    Private ReadOnly Property ElevationUnitUSCS As LORDATIX.Properties.TGInt32
        Get
            Return DirectCast(Me(eProperty.ElevationUnitUSCS), LORDATIX.Properties.TGInt32)
        End Get
    End Property

    Public ReadOnly Property UsingMileposts As LORDATIX.Properties.TGBoolean
        Get
            Return DirectCast(Me(eProperty.UsingMileposts), LORDATIX.Properties.TGBoolean)
        End Get
    End Property

    Public ReadOnly Property Filename As String
        Get
            Return msFile
        End Get
    End Property

    Public ReadOnly Property ShowEvents As LORDATIX.Properties.TGBoolean
        Get
            Return DirectCast(Me(eProperty.ShowEvents), LORDATIX.Properties.TGBoolean)
        End Get
    End Property

    Private WithEvents moViewer As Viewer
    Public ReadOnly Property Viewer As Viewer
        Get
            Return moViewer
        End Get
    End Property

    Private mbAddingMultipleFiles As Boolean
    ''' <summary>
    ''' Setting it to false raises DoneAddingFiles every time, even if it was already false. While
    ''' it is true, AddFile holds back FileAdded.
    ''' </summary>
    Public Property AddingMultipleFiles As Boolean
        Get
            Return mbAddingMultipleFiles
        End Get
        Set(ByVal value As Boolean)
            mbAddingMultipleFiles = value
            If Not value Then RaiseEvent DoneAddingFiles()
        End Set
    End Property

    ''' <summary>
    ''' Changes to the current view or the selected analysis fall into the empty first case and
    ''' raise nothing, so switching views does not make the project look modified.
    ''' </summary>
    Private Sub moProperties_ValueChanged(ByVal aiID As Integer) Handles moProperties.ValueChanged
        Select Case CType(aiID, eProperty)
            Case eProperty.CurrentView, eProperty.SelectedAnalysis

            ' Turning mileposts on forces both distance slots to the milepost units, kilometers
            ' and miles. Turning mileposts off leaves whatever the slots already hold. Each of
            ' these SetValue calls re-enters this handler through Case Else.
            Case eProperty.UsingMileposts
                If UsingMileposts.GetValue Then
                    DistanceUnitMetric.SetValue(CInt(LORDATIX.Units.eUnit.Kilometers))
                    DistanceUnitUSCS.SetValue(CInt(LORDATIX.Units.eUnit.Miles))
                End If
                RaiseEvent Dirty()

            Case Else
                RaiseEvent Dirty()
        End Select
    End Sub

    ''' <summary>
    ''' Every change handler from here down only sets IsDirty. The setter turns repeated calls into
    ''' a single Dirty event.
    ''' </summary>
    Private Sub EditorFilter_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        IsDirty = True
    End Sub

    Private Sub Editor_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        IsDirty = True
    End Sub

    ''' <summary>
    ''' Keeps one EventMarkers subscription for each file currently in the collection, so a marker
    ''' edit in any file marks the project dirty.
    ''' </summary>
    Private Sub Files_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                For Each loFile As LORDATIX.Profiles.DataFile In e.NewItems
                    AddHandler loFile.EventMarkers.CollectionChanged, New System.Collections.Specialized.NotifyCollectionChangedEventHandler(AddressOf EventMarkers_CollectionChanged)
                Next

            ' When a removed file is the one the editor points at, the editor's file key is
            ' cleared so it no longer refers to a file that is gone.
            Case Specialized.NotifyCollectionChangedAction.Remove
                For Each loFile As LORDATIX.Profiles.DataFile In e.OldItems
                    RemoveHandler loFile.EventMarkers.CollectionChanged, New System.Collections.Specialized.NotifyCollectionChangedEventHandler(AddressOf EventMarkers_CollectionChanged)

                    If Me.Editor.FileKey.GetValue = loFile.Key.GetValue Then _
                            Me.Editor.FileKey.SetValue("")
                Next

            Case Specialized.NotifyCollectionChangedAction.Replace
                For Each loFile As LORDATIX.Profiles.DataFile In e.OldItems
                    RemoveHandler loFile.EventMarkers.CollectionChanged, New System.Collections.Specialized.NotifyCollectionChangedEventHandler(AddressOf EventMarkers_CollectionChanged)
                Next
                For Each loFile As LORDATIX.Profiles.DataFile In e.NewItems
                    AddHandler loFile.EventMarkers.CollectionChanged, New System.Collections.Specialized.NotifyCollectionChangedEventHandler(AddressOf EventMarkers_CollectionChanged)
                Next

            Case Specialized.NotifyCollectionChangedAction.Reset
                For Each loFile As LORDATIX.Profiles.DataFile In e.OldItems
                    RemoveHandler loFile.EventMarkers.CollectionChanged, New System.Collections.Specialized.NotifyCollectionChangedEventHandler(AddressOf EventMarkers_CollectionChanged)
                Next
                For Each loFile As LORDATIX.Profiles.DataFile In e.NewItems
                    AddHandler loFile.EventMarkers.CollectionChanged, New System.Collections.Specialized.NotifyCollectionChangedEventHandler(AddressOf EventMarkers_CollectionChanged)
                Next

            ' A move changes no membership, so the subscriptions stay as they are.
            Case Specialized.NotifyCollectionChangedAction.Move

        End Select
    End Sub

    Private Sub EventMarkers_CollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
        Me.IsDirty = True
    End Sub

    Private Sub Files_FileDataChanged(ByVal asFileKey As String)
        Me.IsDirty = True
    End Sub

    Private Sub Files_ProfileTypeChanged(ByVal asFileKey As String, ByVal asProfileKey As String)
        Me.IsDirty = True
    End Sub

    Private Sub Files_FilePropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Me.IsDirty = True
    End Sub

    Private Sub Files_NameChanged(ByVal asFileKey As String)
        Me.IsDirty = True
    End Sub

    Private Sub moViewer_Changed() Handles moViewer.Changed
        Me.IsDirty = True
    End Sub

    Private Sub moAnalyses_AnalysisChanged() Handles moAnalyses.AnalysisChanged
        Me.IsDirty = True
    End Sub

    ''' <summary>
    ''' With abInitialize false, only the empty Files collection and the collaborators are set up,
    ''' and Load must follow because each import calls Initialize. With true, the project gets a new
    ''' ID, default settings and the workspace's unit system. Any exception is logged and Loaded
    ''' stays false.
    ''' </summary>
    Friend Sub New(ByVal abInitialize As Boolean, ByVal aDataFileFactory As LORDATIX.Profiles.IO.DataFileFactory, ByVal aEditor As Editor)
        _dataFileFactory = aDataFileFactory
        Editor = aEditor
        _Logger = Microsoft.Extensions.Logging.LoggerFactoryExtensions.CreateLogger(Of Project)(Instrumentation.LoggerFactory)
        Files = New LORDATIX.Profiles.DataFileCollection

        If abInitialize Then
            Try
                ID = CreateGUID()
                Initialize()
                SetUnitSystem(Workspace.Options.UseMetric)
                Editor.SetUnitSystem(UsingMetric.GetValue)
                mbLoaded = True
            Catch ex As Exception
                Instrumentation.AddException(ex, _Logger)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the upper-cased extension. An unrecognized extension leaves Loaded false, so
    ''' nothing after the Select runs. Only .PVP sets msFile, so a project opened from .PV3, .PVPAR
    ''' or .PV2 has no save target until SaveAs. No exception leaves this method.
    ''' </summary>
    Friend Sub Load(ByVal asFile As String)
        Try
            Dim lsExtension As String = IO.Path.GetExtension(asFile).ToUpperInvariant

            Select Case lsExtension
                Case ".PVP"
                    ImportPV3Project(asFile)
                    If mbLoaded Then msFile = asFile

                Case ".PV3"
                    ImportPV3Project(asFile)

                Case ".PVPAR"
                    ImportPV3Project(asFile)

                Case ".PV2"
                    ImportPV2Project(asFile)
            End Select

            If mbLoaded Then
                ' Fallback order: a stored analysis that is absent from Analyses or not enabled in
                ' the workspace becomes RideQuality. If RideQuality is not enabled either, the
                ' first enabled analysis is used, and if that gives None, RideQuality is used
                ' after all.
                Dim leSelectedAnalysis As eAnalysisType = SelectedAnalysis.GetValue

                If (Not Me.Analyses.ContainsKey(leSelectedAnalysis)) OrElse (Not Workspace.Options.SelectedAnalyses.Contains(leSelectedAnalysis)) Then
                    leSelectedAnalysis = eAnalysisType.RideQuality
                End If

                If Not Workspace.Options.SelectedAnalyses.Contains(leSelectedAnalysis) Then
                    leSelectedAnalysis = CType(Workspace.Options.SelectedAnalyses.FirstOrDefault, eAnalysisType)
                End If

                If leSelectedAnalysis = eAnalysisType.None Then
                    leSelectedAnalysis = eAnalysisType.RideQuality
                End If

                If leSelectedAnalysis <> SelectedAnalysis.GetValue Then SelectedAnalysis.SetValue(leSelectedAnalysis)

                ' When the archive's unit system already matches the workspace setting, the stored
                ' units are only pushed to the editor and the analyses, since AddFile converted
                ' the files during import. Otherwise SetUnitSystem switches the project over,
                ' remapping units and refreshing every file.
                If Workspace.Options.UseMetric = UsingMetric.GetValue Then
                    Editor.SetUnitSystem(UsingMetric.GetValue)

                    Dim loUnitInfo As UnitInformation = CreateUnitInfo()

                    For Each loAnalysis As IAnalysis In moAnalyses
                        loAnalysis.SetUnitSystem(loUnitInfo)
                    Next
                Else
                    SetUnitSystem(Workspace.Options.UseMetric)
                End If

                ' Recovery archives are named ID_name.pvpar, so the title is the part after the
                ' first underscore; "abc_Road 5.pvpar" gives "Road 5". With no underscore, IndexOf
                ' returns -1 and the whole name is kept.
                If lsExtension = ".PVPAR" Then
                    Dim liPos As Integer = Path.GetFileName(asFile).IndexOf("_", StringComparison.Ordinal)
                    Me.Title = Path.GetFileNameWithoutExtension(Path.GetFileName(asFile).Substring(liPos + 1))
                Else
                    Me.Title = Path.GetFileNameWithoutExtension(asFile)
                End If
            End If

        Catch ex As Exception
            Instrumentation.AddException(ex, _Logger)
        End Try
    End Sub

    ''' <summary>
    ''' Takes a snapshot of the current milepost, metric, distance and elevation settings for
    ''' passing to the analyses.
    ''' </summary>
    Public Function CreateUnitInfo() As UnitInformation
        Return New UnitInformation(UsingMileposts.GetValue, UsingMetric.GetValue, DistanceUnit, ElevationUnit)
    End Function

    ''' <summary>
    ''' Must run before any typed setting accessor is used. It adds the nine settings, fills their
    ''' defaults, and then creates the analyses and the viewer on the shared Files collection. Last,
    ''' it subscribes to file and editor changes.
    ''' </summary>
    Private Sub Initialize()
        moProperties.Add(New ProjectView(eProperty.CurrentView))
        moProperties.Add(New AnalysisType(eAnalysisType.RideQuality, eProperty.SelectedAnalysis, "SelectedAnalysis"))
        moProperties.Add(eProperty.UsingMetric, "UsingMetric", LORDATIX.Properties.eDataType.DTBoolean)
        moProperties.Add(eProperty.DistanceUnitMetric, "DistanceUnitMetric", LORDATIX.Properties.eDataType.DTInt32)
        moProperties.Add(eProperty.ElevationUnitMetric, "ElevationUnitMetric", LORDATIX.Properties.eDataType.DTInt32)
        moProperties.Add(eProperty.UsingMileposts, "UsingMileposts", LORDATIX.Properties.eDataType.DTBoolean)
        moProperties.Add(eProperty.ShowEvents, "ShowEvents", LORDATIX.Properties.eDataType.DTBoolean)
        moProperties.Add(eProperty.DistanceUnitUSCS, "DistanceUnitUSCS", LORDATIX.Properties.eDataType.DTInt32)
        moProperties.Add(eProperty.ElevationUnitUSCS, "ElevationUnitUSCS", LORDATIX.Properties.eDataType.DTInt32)

        CurrentView.SetValue(eProjectView.Home)

        ' Default units per system: meters and centimeters for metric, feet and inches for USCS.
        ' UsingMetric is left at its initial value.
        DistanceUnitMetric.SetValue(CInt(LORDATIX.Units.eUnit.Meters))
        ElevationUnitMetric.SetValue(CInt(LORDATIX.Units.eUnit.Centimeters))
        DistanceUnitUSCS.SetValue(CInt(LORDATIX.Units.eUnit.Feet))
        ElevationUnitUSCS.SetValue(CInt(LORDATIX.Units.eUnit.Inches))
        ShowEvents.SetValue(True)
        SelectedAnalysis.SetValue(Workspace.Options.DefaultAnalysis)

        ' The analyses get a unit snapshot taken here. Later unit changes reach them only through
        ' the SetUnitSystem calls in Load and RefreshUnits.
        moAnalyses = New AnalysisCollection(CreateUnitInfo, Files, Workspace.AnalysisTemplates)

        moViewer = New Viewer(UsingMetric.GetValue, Files)

        ' These file-level events let data, profile type, property and name edits in any file mark
        ' the project dirty.
        AddHandler Files.FileDataChanged, New LORDATIX.Profiles.DataFileCollection.FileDataChangedEventHandler(AddressOf Files_FileDataChanged)
        AddHandler Files.ProfileTypeChanged, New LORDATIX.Profiles.DataFileCollection.ProfileTypeChangedEventHandler(AddressOf Files_ProfileTypeChanged)
        AddHandler Files.FilePropertyChanged, New LORDATIX.Profiles.DataFileCollection.FilePropertyChangedEventHandler(AddressOf Files_FilePropertyChanged)
        AddHandler Files.CollectionChanged, New System.Collections.Specialized.NotifyCollectionChangedEventHandler(AddressOf Files_CollectionChanged)
        AddHandler Files.NameChanged, New LORDATIX.Profiles.DataFileCollection.NameChangedEventHandler(AddressOf Files_NameChanged)

        AddHandler Editor.FilterInputs.ValueChanged, AddressOf EditorFilter_ValueChanged
        AddHandler Editor.PropertyChanged, AddressOf Editor_PropertyChanged
    End Sub

    ''' <summary>
    ''' Only the data files are released. Handler subscriptions and the other members are left as
    ''' they are.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                For Each loFile As LORDATIX.Profiles.DataFile In Me.Files
                    loFile.Dispose()
                Next
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Builds a data file from the stream through the factory, then adds it through
    ''' AddFile(DataFile).
    ''' </summary>
    Friend Function AddFile(ByVal aStream As Stream) As LORDATIX.Profiles.DataFile
        Dim loFile As LORDATIX.Profiles.DataFile = _dataFileFactory.Create(aStream)
        AddFile(loFile)
        Return loFile
    End Function

    ''' <summary>
    ''' The file is added before the unit conversion, so the collection event attaches marker
    ''' tracking first. Its distances are then converted to project units, so a file read in feet
    ''' shows in meters in a metric project.
    ''' </summary>
    Public Sub AddFile(ByVal aFile As LORDATIX.Profiles.DataFile)
        Files.Add(aFile)

        aFile.Distance.SetUnit(Me.DistanceUnit, abConvert:=True)
        aFile.Length.SetUnit(Me.DistanceUnit, abConvert:=True)
        aFile.EffectiveLength.SetUnit(Me.DistanceUnit, abConvert:=True)
        If UsingMetric.GetValue Then
            aFile.Mileposts.SetUnit(LORDATIX.Units.eUnit.Kilometers, abConvert:=True)
        Else
            aFile.Mileposts.SetUnit(LORDATIX.Units.eUnit.Miles, abConvert:=True)
        End If

        ' Files added while a project is still loading do not make it dirty.
        If Loaded Then IsDirty = True

        If Not AddingMultipleFiles Then RaiseEvent FileAdded(aFile)
    End Sub

    ''' <summary>
    ''' Returns one result per input path, in input order. A path with an unrecognized type, a
    ''' factory that returns Nothing, or an exception gives an invalid result for that path without
    ''' stopping the batch. FileAdded is held back during the loop, and DoneAddingFiles is raised
    ''' once at the end.
    ''' </summary>
    Public Function AddFiles(ByVal aFiles As IReadOnlyCollection(Of String)) As ReadOnlyCollection(Of AddFileResult)
        Dim loResults As New List(Of AddFileResult)(aFiles.Count)

        AddingMultipleFiles = True
        For Each lsFile As String In aFiles
            Dim loFile As LORDATIX.Profiles.DataFile = Nothing
            Dim lbValidFile As Boolean = False

            If LORDATIX.Profiles.DataFile.IsValidFileType(lsFile) Then
                Try
                    loFile = _dataFileFactory.Create(lsFile)
                    lbValidFile = loFile IsNot Nothing
                    If lbValidFile Then AddFile(loFile)
                Catch ex As Exception
                    Instrumentation.AddException(ex, _Logger)
                End Try
            End If

            loResults.Add(New AddFileResult(lsFile, lbValidFile, loFile))
        Next
        AddingMultipleFiles = False

        Return loResults.AsReadOnly
    End Function

    ''' <summary>
    ''' Reads the older XML format. Once Zaldatix2ProjectHelpers.UpdateProject accepts the document,
    ''' settings come from numbered Property elements of the clsProjectInfo class. Data files are
    ''' loaded as .ppf files beside the project file, and each file's profile selections are rebuilt
    ''' in the viewer. Loaded becomes true only if the analyses import that runs last succeeds.
    ''' </summary>
    Private Sub ImportPV2Project(ByVal asFile As String)
        Dim loDoc As New XmlDocument
        Dim loHelper As New Zaldatix2ProjectHelpers

        Try
            ID = CreateGUID()

            If Zaldatix2Helpers.OpenFile(loDoc, asFile) Then
                If loHelper.UpdateProject(loDoc.DocumentElement) Then
                    Dim lsFile As String

                    Initialize()

                    Dim loProjectInfoNode As XmlNode = loDoc.SelectSingleNode("PAProject/Class[@sName='clsProjectInfo']")

                    Dim loProperties As XmlNode = loProjectInfoNode.SelectSingleNode("Property[@iID=1]/vValue")
                    SelectedAnalysis.SetValue(CType(CInt(loProperties.InnerText), eAnalysisType))
                    ' Selections from the retired range are replaced by RideQuality. The To range
                    ' relies on the numeric order of the enum values.
                    Select Case SelectedAnalysis.GetValue
                        Case eAnalysisType.RideStats, eAnalysisType.SegmentedRideStats To eAnalysisType.RideStatsContinuous
                            'Not available anymore:
                            SelectedAnalysis.SetValue(eAnalysisType.RideQuality)
                    End Select
                    loProperties = loProjectInfoNode.SelectSingleNode("Property[@iID=2]/vValue")
                    ' Only a stored value of 70 gives metric; any other number gives USCS.
                    UsingMetric.SetValue(CInt(loProperties.InnerText) = 70)
                    loProperties = loProjectInfoNode.SelectSingleNode("Property[@iID=3]/vValue")
                    ' UsingMetric is set just above, so these setters fill the slots of the stored
                    ' unit system.
                    DistanceUnit = CType(CInt(loProperties.InnerText), LORDATIX.Units.eUnit)
                    loProperties = loProjectInfoNode.SelectSingleNode("Property[@iID=4]/vValue")
                    ElevationUnit = CType(CInt(loProperties.InnerText), LORDATIX.Units.eUnit)

                    loProperties = loProjectInfoNode.SelectSingleNode("Property[@iID=5]/vValue")
                    ' The stored event flag goes to the viewer's ShowEvents, not the project's own
                    ' setting.
                    moViewer.ShowEvents.SetValue(CBool(loProperties.InnerText))

                    loProjectInfoNode = Nothing

                    For Each loFileNode As XmlNode In loDoc.SelectNodes("PAProject/colFiles/Class")
                        Dim loProperty As XmlNode = loFileNode.SelectSingleNode("Property[@iID=1]/vValue")
                        ' File names are relative to the project folder, and .ppf is appended when
                        ' missing; "Road1" becomes <folder>\Road1.ppf.
                        lsFile = IO.Path.Combine(IO.Path.GetDirectoryName(asFile), loProperty.InnerText)

                        If Not lsFile.EndsWith(".ppf", StringComparison.OrdinalIgnoreCase) Then lsFile &= ".ppf"

                        ' A name that resolves outside the project folder, for instance through
                        ' ..\ segments, is flagged and skipped instead of loaded.
                        If Not IsInsideFolder(IO.Path.GetDirectoryName(asFile), lsFile) Then
                            mbErrorLoadingFiles = True
                            _Logger.LogWarning("{MethodName}: Could not load file.", "ImportPV2Project")
                            Continue For
                        End If

                        Dim loFile As LORDATIX.Profiles.DataFile = _dataFileFactory.Create(lsFile)

                        If loFile Is Nothing Then
                            mbErrorLoadingFiles = True
                            _Logger.LogWarning("{MethodName}: Could not load file.", "ImportPV2Project")
                        Else
                            ' The file keeps its stored key so that viewer selections and analysis
                            ' data read later can find it.
                            loFile.Key.SetValue(loFileNode.SelectSingleNode("@sKey").InnerText)

                            AddFile(loFile)

                            ' An array element's position matches the profile index in the file.
                            ' Each true element selects that profile, and a selection with no
                            ' section gets the file's default section.
                            Dim liIndex As Integer = 0
                            For Each loActive As XmlNode In loFileNode.SelectNodes("Property[@iID=2]/ArrayElement")
                                If CBool(loActive.InnerText) Then
                                    Dim loSelected As SelectedProfile = moViewer.SelectedProfiles.Add(loFile.Key.GetValue, loFile.Profiles(liIndex).Key)
                                    If loSelected.SectionKey.Length = 0 Then loSelected.SectionKey.SetValue(loFile.DefaultSectionKey.GetValue)
                                End If
                                liIndex += 1
                            Next
                        End If
                    Next

                    If moAnalyses.ImportFromPV2(loDoc.DocumentElement.SelectSingleNode("colAnalyses")) Then _
                        mbLoaded = True
                End If
            End If

        Catch ex As Exception
            Instrumentation.AddException(ex, _Logger)
        End Try
    End Sub

    ''' <summary>
    ''' Compares fully resolved paths, ignoring case. The base gets a trailing separator so that
    ''' "C:\Proj" does not accept "C:\Project2\x.ppf". A null or empty folder stands for the current
    ''' directory.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal asFolder As String, ByVal asPath As String) As Boolean
        Dim lsFolder As String = If(asFolder, "")
        Dim lsBase As String = Path.GetFullPath(If(lsFolder.Length = 0, ".", lsFolder))
        If Not lsBase.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal) Then
            lsBase &= Path.DirectorySeparatorChar
        End If
        Return Path.GetFullPath(asPath).StartsWith(lsBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Reads the archive in order: Project.xml, each .ppf data file, Viewer.xml, then the optional
    ''' DataFiles.xml and Editor.xml, the analyses, and the optional AnalysisAFM.xml. It then
    ''' recomputes grinding totals, clears the dirty flag and sets Loaded last. The optional parts
    ''' are found with FindEntry and skipped when it returns -1.
    ''' </summary>
    Private Sub ImportPV3Project(ByVal asFile As String)
        Dim loDoc As XmlDocument
        Dim loFile As LORDATIX.Profiles.DataFile
        Dim liProjectIndex As Integer
        Dim loZip As ICSharpCode.SharpZipLib.Zip.ZipFile = Nothing

        Try
            loZip = New ICSharpCode.SharpZipLib.Zip.ZipFile(asFile)
            loZip.UseZip64 = ICSharpCode.SharpZipLib.Zip.UseZip64.Off
            loZip.Password = csKey

            loDoc = New XmlDocument

            Using loStream = loZip.GetInputStream(loZip.GetEntry("Project.xml"))
                Using loReader As XmlReader = XmlReader.Create(loStream, New XmlReaderSettings)
                    loDoc.Load(loReader)
                End Using
            End Using

            ID = loDoc.SelectSingleNode("Project/@ID").InnerText

            ' Initialize runs after the ID is read and before LoadData, so the stored values
            ' overwrite the defaults of freshly added settings.
            Initialize()

            LORDATIX.Properties.XMLReader.LoadData(moProperties, loDoc.DocumentElement)

            ' Events are switched off so these fix-ups after loading raise no Dirty.
            moProperties.AllowEvents = False
            If UsingMileposts.GetValue Then
                DistanceUnitMetric.SetValue(CInt(LORDATIX.Units.eUnit.Kilometers))
                DistanceUnitUSCS.SetValue(CInt(LORDATIX.Units.eUnit.Miles))
            End If

            ' A stored CrossCorrelation selection is mapped to ProfilerCertification.
            If SelectedAnalysis.GetValue = eAnalysisType.CrossCorrelation Then SelectedAnalysis.SetValue(eAnalysisType.ProfilerCertification)
            moProperties.AllowEvents = True

            ' Every .ppf entry becomes a data file named after the entry without its extension,
            ' which is how Write names the entries. FileAdded is held back and DoneAddingFiles is
            ' raised once.
            AddingMultipleFiles = True
            For liProjectIndex = 0 To CInt(loZip.Count) - 1
                If loZip(liProjectIndex).Name.EndsWith(".ppf", StringComparison.OrdinalIgnoreCase) Then
                    Using lsFile = loZip.GetInputStream(liProjectIndex)
                        loFile = _dataFileFactory.Create(lsFile)
                        loFile.Name = Path.GetFileNameWithoutExtension(loZip(liProjectIndex).Name)
                        AddFile(loFile)
                    End Using
                End If
            Next
            AddingMultipleFiles = False

            loDoc = New XmlDocument
            Using loStream = loZip.GetInputStream(loZip.GetEntry("Viewer.xml"))
                Using loReader As XmlReader = XmlReader.Create(loStream, New XmlReaderSettings)
                    loDoc.Load(loReader)
                End Using
            End Using
            moViewer.Read(loDoc.DocumentElement)

            ' Joints here are read only when the root carries a version attribute, and only for
            ' profiles that have no joints yet. A joint whose index, rounded up, passes the last
            ' point index is dropped: with 1000 points the last index is 999, so 998.4 is kept and
            ' 999.2 is skipped.
            liProjectIndex = loZip.FindEntry("DataFiles.xml", False)
            If liProjectIndex <> -1 Then
                Dim loXPathDoc As Xml.XPath.XPathDocument
                Dim loNavigator As Xml.XPath.XPathNavigator

                Using loStream = loZip.GetInputStream(liProjectIndex)
                    Using loReader As XmlReader = XmlReader.Create(loStream, New XmlReaderSettings)
                        loXPathDoc = New Xml.XPath.XPathDocument(loReader)
                    End Using
                End Using

                loNavigator = loXPathDoc.CreateNavigator
                loNavigator.MoveToFirstChild()
                If loNavigator.SelectSingleNode("@version") IsNot Nothing Then
                    For Each lof As LORDATIX.Profiles.DataFile In Me.Files
                        Dim liNumPoints As Integer = lof.NumPoints.GetValue - 1
                        For Each loProfile In lof.Profiles
                            If loProfile.Joints.Count > 0 Then Continue For
                            Dim loNodeIter As Xml.XPath.XPathNodeIterator = loNavigator.Select($"DataFile[Key=""{lof.Key.GetValue}""]/Profiles/Profile[Key=""{loProfile.Key}""]/Joints/Joint")
                            While loNodeIter.MoveNext
                                Dim loJoint As New LORDATIX.Profiles.Joint
                                loJoint.Read(loNodeIter.Current)
                                If Math.Ceiling(loJoint.LocationIndex.GetValue) <= liNumPoints Then
                                    loProfile.Joints.Add(loJoint)
                                End If
                            End While
                        Next
                    Next
                End If
                loNavigator = Nothing
                loXPathDoc = Nothing
            End If

            liProjectIndex = loZip.FindEntry("Editor.xml", False)
            If liProjectIndex <> -1 Then
                Dim loXPathDoc As Xml.XPath.XPathDocument
                Dim loNavigator As Xml.XPath.XPathNavigator

                Using loStream = loZip.GetInputStream(liProjectIndex)
                    Using loReader As XmlReader = XmlReader.Create(loStream)
                        loXPathDoc = New Xml.XPath.XPathDocument(loReader)
                    End Using
                End Using

                loNavigator = loXPathDoc.CreateNavigator
                ' Editor settings are read from the first child of the document root.
                loNavigator.MoveToFirstChild()
                If loNavigator IsNot Nothing Then
                    Editor.Read(loNavigator)
                    loNavigator = Nothing
                    loXPathDoc = Nothing
                End If
            End If

            moAnalyses.Load(loZip)

            ' For each SmoothnessAssurance and OWL grinding strategy, the total length gets units
            ' for the current system. When the strategy's file is present its totals are
            ' recomputed from that file, and SmoothnessAssurance also calls CreateSegmentRoutes
            ' with its grinding locations. Strategies whose file is absent are left as loaded.
            For Each loGS In DirectCast(Analyses.Item(eAnalysisType.SmoothnessAssurance), ZaldaTix.Common.Analyses.SAM.Analysis).GrindingStrategies
                loGS.TotalGrindingLength.InitializeUnits(UsingMetric.GetValue, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
                Dim loFile1 As LORDATIX.Profiles.DataFile = Nothing
                If Me.Files.TryGetValue(loGS.FileKey.GetValue, loFile1) Then
                    CreateSegmentRoutes(Me.Files.Item(loGS.FileKey.GetValue), loGS.GrindingLocations.AsEnumerable)
                    loGS.UpdateTotalGround(loFile1)
                End If
            Next
            For Each loGS In DirectCast(Analyses.Item(eAnalysisType.OWL), ZaldaTix.Common.Analyses.OWL.Analysis).GrindingStrategies
                loGS.TotalGrindingLength.InitializeUnits(UsingMetric.GetValue, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
                Dim loFile2 As LORDATIX.Profiles.DataFile = Nothing
                If Me.Files.TryGetValue(loGS.FileKey.GetValue, loFile2) Then
                    loGS.UpdateTotalGround(loFile2)
                End If
            Next

            ' Joints from this part are placed by distance; see ImportJointsFromAfm.
            liProjectIndex = loZip.FindEntry("AnalysisAFM.xml", False)
            If liProjectIndex <> -1 Then
                Dim loXPathDoc As Xml.XPath.XPathDocument
                Dim loNavigator As Xml.XPath.XPathNavigator

                Using ls = loZip.GetInputStream(liProjectIndex)
                    Using loReader As XmlReader = XmlReader.Create(ls)
                        loXPathDoc = New Xml.XPath.XPathDocument(loReader)
                    End Using
                End Using

                loNavigator = loXPathDoc.CreateNavigator
                If loNavigator.MoveToFirstChild Then
                    ImportJointsFromAfm(loNavigator)
                    loNavigator = Nothing
                    loXPathDoc = Nothing
                End If
            End If

            ' Cleared at the end because the reads above can have marked the project dirty.
            IsDirty = False

            'All done
            mbLoaded = True

        Catch eMsg As DirectoryNotFoundException
            'Handle the file path that doesn't exist.

        Catch eMsg As FileNotFoundException
            'Handle the file that doesn't exist.

        Catch ex As Exception
            ' Other failures are logged. A missing directory or file ends the import without
            ' logging. In every failure case Loaded stays false.
            Instrumentation.AddException(ex, _Logger)

        Finally
            ' The archive is closed on every path, including failures.
            loZip?.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Each SegmentCollection key has the form "fileKey|profileKey". A joint's distance becomes a
    ''' point index as (distance in meters − offset) / sample interval; 30.5 m with a 0.5 m offset
    ''' and a 0.25 m interval gives 120. Indexes below 0 or at or past NumPoints are skipped. Unlike
    ''' the DataFiles.xml path, these joints are added even to profiles that already have joints.
    ''' </summary>
    Private Sub ImportJointsFromAfm(aXml As Xml.XPath.XPathNavigator)
        For Each loSegmentCollectionXml As Xml.XPath.XPathNavigator In aXml.Select("SegmentCollections/SegmentCollection")
            Dim lsFile, lsProfile As String
            Dim lsTemp() As String = loSegmentCollectionXml.SelectSingleNode("@Key").Value.Split("|"c)
            lsFile = lsTemp(0)
            lsProfile = lsTemp(1)

            Dim loFile As LORDATIX.Profiles.DataFile = Me.Files(lsFile)
            Dim loProfile As LORDATIX.Profiles.Profile = loFile.Profiles(lsProfile)
            Dim ldSampleInt As Double = loFile.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            Dim ldOffset As Double = loFile.DistanceOffset.GetValue(LORDATIX.Units.eUnit.Meters)
            Dim liNumPoints As Integer = loFile.NumPoints.GetValue

            For Each loJointXml As Xml.XPath.XPathNavigator In loSegmentCollectionXml.Select("Segment/Joint")
                Dim loLoc As Xml.XPath.XPathNavigator = loJointXml.SelectSingleNode("Property[@ID=2]")
                Dim loDistance As New LORDATIX.Properties.TGSingle(0)
                LORDATIX.Properties.XMLReader.LoadData(loDistance, loLoc)
                Dim ldIndex As Double = (loDistance.GetValue(LORDATIX.Units.eUnit.Meters) - ldOffset) / ldSampleInt

                If ldIndex < 0.0 OrElse ldIndex >= liNumPoints Then Continue For

                Dim loJoint As New LORDATIX.Profiles.Joint
                loJoint.Read(loJointXml)

                Select Case loJoint.JointNote.GetValue
                    Case LORDATIX.Profiles.eJointNote.Crack, LORDATIX.Profiles.eJointNote.Crack
                        loJoint.JointNote.SetValue(LORDATIX.Profiles.eJointNote.Crack)
                    Case LORDATIX.Profiles.eJointNote.None, LORDATIX.Profiles.eJointNote.None
                        loJoint.JointNote.SetValue(LORDATIX.Profiles.eJointNote.None)
                End Select

                ' The computed index replaces whatever location Read took from the XML.
                loJoint.LocationIndex.SetValue(ldIndex)
                loProfile.Joints.Add(loJoint)
            Next
        Next
    End Sub

    ''' <summary>
    ''' .PVPAR recovery archives are not counted here, even though Load opens them.
    ''' </summary>
    Public Shared Function IsProjectFilename(ByVal asFile As String) As Boolean
        Dim lsExtension As String = IO.Path.GetExtension(asFile).ToUpperInvariant

        Return ((lsExtension = ".PVP") OrElse (lsExtension = ".PV3") OrElse (lsExtension = ".PV2"))
    End Function

    ''' <summary>
    ''' Writes to a temporary file and copies it over the target only after the whole archive
    ''' succeeded, so a failure leaves the existing file untouched. The temporary file is deleted on
    ''' every path. A missing target directory returns False without logging.
    ''' </summary>
    Friend Function Write(ByVal aFile As String, ByVal aID As String) As Boolean
        Dim lsTempFile As String = ""
        Try
            lsTempFile = IO.Path.GetTempFileName
            Using loOutputStream As New FileStream(lsTempFile, FileMode.Create, FileAccess.Write, FileShare.None)
                Using loZOS As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(loOutputStream)
                    loZOS.Password = csKey
                    loZOS.UseZip64 = ICSharpCode.SharpZipLib.Zip.UseZip64.Off
                    If Not Write(loZOS, aID) Then Return False
                End Using
            End Using
            IO.File.Copy(lsTempFile, aFile, True)
            Return True
        Catch ex As DirectoryNotFoundException
            'Don't throw an error
        Catch ex As Exception
            Instrumentation.AddException(ex, _Logger)
        Finally
            LORDATIX.Utility.DeleteFile(lsTempFile)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Entry order is Project.xml, Viewer.xml, Editor.xml, one entry per analysis under its
    ''' Filename, then one .ppf per data file; ImportPV3Project reads the same names back. The
    ''' method returns False as soon as the PPF writer returns anything other than 1, and the caller
    ''' then discards the partial archive.
    ''' </summary>
    Private Function Write(ByVal aOutputStream As ICSharpCode.SharpZipLib.Zip.ZipOutputStream, ByVal aID As String) As Boolean
        ' Compression level 3 on SharpZipLib's 0 to 9 scale.
        aOutputStream.SetLevel(3)

        Dim loSetting As New XmlWriterSettings
        With loSetting
            ' The XML parts are written as UTF-16 with indentation.
            .Encoding = Encoding.Unicode
            .Indent = True
        End With

        aOutputStream.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("Project.xml"))

        ' Each XmlWriter is disposed before CloseEntry so its buffered output lands in the current
        ' entry. CloseOutput keeps its default of false, so the zip stream stays open.
        Using loWriter As XmlWriter = XmlWriter.Create(aOutputStream, loSetting)
            loWriter.WriteStartElement("Project")
            loWriter.WriteAttributeString("ID", aID)
            loWriter.WriteAttributeString("Version", "1")

            LORDATIX.Properties.XMLWriter.Write(CType(moProperties, IEnumerable(Of LORDATIX.Properties.IProperty)), loWriter)

            loWriter.WriteEndElement() 'Project
        End Using
        aOutputStream.CloseEntry()

        aOutputStream.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("Viewer.xml"))
        Using loWriter As XmlWriter = XmlWriter.Create(aOutputStream, loSetting)
            Viewer.Save(loWriter)
        End Using
        aOutputStream.CloseEntry()

        aOutputStream.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("Editor.xml"))
        Using loWriter As XmlWriter = XmlWriter.Create(aOutputStream, loSetting)
            Editor.Write(loWriter)
        End Using
        aOutputStream.CloseEntry()

        Dim loDoc As XmlDocument

        For Each loAnalysis As IAnalysis In moAnalyses
            ' The analysis fills its own template document, and only the AnalysisProperties node
            ' is written to the entry.
            loDoc = loAnalysis.GetXmlDocument
            loAnalysis.Save(loDoc.SelectSingleNode("AnalysisTemplate/AnalysisProperties"), abAsTemplate:=False)

            aOutputStream.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry(loAnalysis.Filename))
            Using loWriter As XmlWriter = XmlWriter.Create(aOutputStream, loSetting)
                loDoc.SelectSingleNode("AnalysisTemplate/AnalysisProperties").WriteTo(loWriter)
            End Using
            aOutputStream.CloseEntry()
        Next

        Dim loWriterPPF = New LORDATIX.Profiles.IO.PPFWriter()
        For Each loFile As LORDATIX.Profiles.DataFile In Me.Files
            aOutputStream.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry(loFile.Name & ".ppf"))
            Select Case loWriterPPF.Write(loFile, aOutputStream)
                Case 1
                    aOutputStream.CloseEntry()
                Case Else
                    aOutputStream.CloseEntry()
                    Return False
            End Select
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns True without writing when there is no target path, which covers new projects and
    ''' projects opened from formats other than .PVP. On success the dirty flag clears and the
    ''' recovery file is deleted; RecoveryFile is cleared only if that deletion succeeds.
    ''' </summary>
    Public Function Save() As Boolean
        If msFile.Length = 0 Then Return True

        Busy = True

        Dim lbSaved = Write(msFile, ID)
        If lbSaved Then
            IsDirty = False

            If LORDATIX.Utility.DeleteFile(RecoveryFile) Then RecoveryFile = ""
        End If

        Busy = False
        Return lbSaved
    End Function

    ''' <summary>
    ''' Writes the archive with a fresh ID. The project adopts that ID, the path and the title only
    ''' after the write succeeds, so a failed SaveAs leaves the project as it was. It then writes a
    ''' recovery file under the new ID, which also removes the old one.
    ''' </summary>
    Friend Function SaveAs(ByVal asFile As String) As Boolean
        Dim lsID As String = CreateGUID()

        Busy = True

        Dim lbResult As Boolean = Write(asFile, lsID)

        If lbResult Then
            IsDirty = False

            ID = lsID
            msFile = asFile
            Title = Path.GetFileNameWithoutExtension(msFile)

            UpdateRecoveryFile()
        End If

        Busy = False

        Return lbResult
    End Function

    ''' <summary>
    ''' The recovery file is named ID_name.pvpar in the workspace recovery folder, using the
    ''' untitled caption when there is no path. When the name changes because of a new ID or path,
    ''' the previous recovery file is deleted before the new one is written. Busy returns to its
    ''' earlier value.
    ''' </summary>
    Public Function UpdateRecoveryFile() As Boolean
        Dim lbFlag As Boolean = Busy
        Dim lbResult As Boolean

        Busy = True

        Try
            Dim lsFile As String

            If msFile?.Length > 0 Then
                lsFile = Path.Combine(Workspace.AutoRecoveryPath, ID & "_" & Path.GetFileNameWithoutExtension(msFile) & ".pvpar")
            Else
                lsFile = Path.Combine(Workspace.AutoRecoveryPath, ID & "_" & Languages.Strings.Untitled & ".pvpar")
            End If

            If Not lsFile.Equals(RecoveryFile, StringComparison.OrdinalIgnoreCase) Then
                If RecoveryFile?.Length > 0 Then
                    File.Delete(RecoveryFile)
                End If
                RecoveryFile = lsFile
            End If

            lbResult = Write(RecoveryFile, ID)
        Catch ex As Exception
            lbResult = False
            Instrumentation.AddException(ex, _Logger)
        End Try

        Busy = lbFlag

        Return lbResult
    End Function

    ''' <summary>
    ''' Converts every file's distance values, gives every analysis one shared unit snapshot, and
    ''' sets the editor's unit system.
    ''' </summary>
    Public Sub RefreshUnits()
        For Each loFile As LORDATIX.Profiles.DataFile In Me.Files
            loFile.Distance.SetUnit(Me.DistanceUnit, abConvert:=True)
            loFile.Length.SetUnit(Me.DistanceUnit, abConvert:=True)
            loFile.EffectiveLength.SetUnit(Me.DistanceUnit, abConvert:=True)
            If UsingMetric.GetValue Then
                loFile.Mileposts.SetUnit(LORDATIX.Units.eUnit.Kilometers, abConvert:=True)
            Else
                loFile.Mileposts.SetUnit(LORDATIX.Units.eUnit.Miles, abConvert:=True)
            End If
        Next

        Dim loUnitInfo As UnitInformation = CreateUnitInfo()

        For Each loAnalysis As IAnalysis In moAnalyses
            loAnalysis.SetUnitSystem(loUnitInfo)
        Next

        Me.Editor.SetUnitSystem(UsingMetric.GetValue)
    End Sub

    ''' <summary>
    ''' UsingMetric is set first, so DistanceUnit and ElevationUnit then refer to the new system's
    ''' slots. Switching to metric turns miles into kilometers, feet into meters, elevation feet
    ''' into centimeters and inches into millimeters; switching back reverses this. A slot that
    ''' already holds a unit of the right system is kept. The method ends with RefreshUnits.
    ''' </summary>
    Friend Sub SetUnitSystem(ByVal abMetric As Boolean)
        UsingMetric.SetValue(abMetric)
        If abMetric Then
            If Me.DistanceUnit = LORDATIX.Units.eUnit.Miles Then
                Me.DistanceUnit = LORDATIX.Units.eUnit.Kilometers
            ElseIf Me.DistanceUnit = LORDATIX.Units.eUnit.Feet Then
                Me.DistanceUnit = LORDATIX.Units.eUnit.Meters
            End If

            If Me.ElevationUnit = LORDATIX.Units.eUnit.Feet Then
                Me.ElevationUnit = LORDATIX.Units.eUnit.Centimeters
            ElseIf Me.ElevationUnit = LORDATIX.Units.eUnit.Inches Then
                Me.ElevationUnit = LORDATIX.Units.eUnit.Millimeters
            End If
        Else
            If Me.DistanceUnit = LORDATIX.Units.eUnit.Kilometers Then
                Me.DistanceUnit = LORDATIX.Units.eUnit.Miles
            ElseIf Me.DistanceUnit = LORDATIX.Units.eUnit.Meters Then
                Me.DistanceUnit = LORDATIX.Units.eUnit.Feet
            End If

            If Me.ElevationUnit = LORDATIX.Units.eUnit.Centimeters Then
                Me.ElevationUnit = LORDATIX.Units.eUnit.Feet
            ElseIf Me.ElevationUnit = LORDATIX.Units.eUnit.Millimeters Then
                Me.ElevationUnit = LORDATIX.Units.eUnit.Inches
            End If
        End If

        RefreshUnits()
    End Sub

    ''' <summary>
    ''' Writes each requested file as Name.ppf into aFolder and carries on past failures. An unknown
    ''' key, a writer result other than 1, or an exception makes the result False; an empty key list
    ''' returns True.
    ''' </summary>
    Public Function ExportToFiles(ByVal aFolder As String, ByVal aFileKeys As IEnumerable(Of String)) As Boolean
        Dim lbHasErrors As Boolean
        Dim loWriter As New LORDATIX.Profiles.IO.PPFWriter()

        For Each lsKey In aFileKeys
            Dim lof As LORDATIX.Profiles.DataFile = Nothing
            If Not Me.Files.TryGetValue(lsKey, lof) Then
                lbHasErrors = True
                Continue For
            End If

            Try
                Dim lsFile = System.IO.Path.Combine(aFolder, lof.Name & ".ppf")
                Dim leResult = loWriter.Write(lof, lsFile)
                If leResult <> 1 Then
                    lbHasErrors = True
                End If
            Catch ex As Exception
                lbHasErrors = True
                Instrumentation.AddException(ex, _Logger)
            End Try
        Next
        Return Not lbHasErrors
    End Function

End Class
