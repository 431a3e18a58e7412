' Manages one smoothness analysis of a selected road profile: it holds the ride quality inputs,
' runs short continuous, fixed interval and long continuous index analyses plus a filtered
' comparison (profilograph or rolling straightedge), and simulates grinding to compare results
' before and after. Settings live in LORDATIX property objects that are loaded from and saved to
' XML, and older XML is migrated by UpdateXml before it is read. Event handlers on the data files,
' selected profiles and grinding strategies clear stale results and recompute CanAnalyze whenever
' their inputs change. The intended order is Validate, then AnalyzeBeforeGrinding, then optionally
' CreateRecommendedStrategy or ApplyBlanketGrind, then Grind.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports System.Xml
Imports System.Xml.XPath
Imports ZaldaTix.Common.Analyses.Grinding
Imports ZaldaTix.Common.Filters
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports LORDATIX.Units

Namespace Analyses.SAM
  ''' <summary>
  ''' Keeps before-grinding and after-grinding results in one SAMResults dictionary, told apart by
  ''' the AfterGrinding flag of each key, so clearing one set leaves the other in place.
  ''' </summary>
  Public NotInheritable Class Analysis
    Inherits IAnalysis

#Region " Constants "
    ''' <summary>
    ''' CreateTemplateXml finds the resource as "ZaldaTix.Common." plus this name, so both must agree.
    ''' </summary>
    Private Const XmlFilename As String = "AnalysisSAM.xml"

    ''' <summary>
    ''' IDs of the persisted properties; they are also the ID attributes of the Property nodes in
    ''' the saved XML. Values 2, 3, 4, 6 and 7 are not used here, and UpdateXml removes Property
    ''' nodes with those IDs from files below version 6.
    ''' </summary>
    Private Enum eProperty As Integer
      TemplateKey = 1
      GrindingStrategyKey = 5
      MapZoomLevel = 8
      CenterLatitude = 9
      CenterLongitude = 10
      SelectedShortContinuousKey = 11
      SelectedLongContinuousKey = 12
      SelectedFixedIntervalKey = 13
    End Enum
#End Region

#Region " Fields "
    ''' <summary>
    ''' Set from XmlFilename in the constructor, so every instance reports the same embedded
    ''' template name.
    ''' </summary>
    Private _Filename As String

    Private _TemplateKey As TGString
    ''' <summary>
    ''' Defaults copied into each new strategy by AddNewStrategy; refreshed from the selected
    ''' strategy when saving as a template.
    ''' </summary>
    Private _TemplateStrategy As GrindingStrategy

    ''' <summary>
    ''' Persisted key of SelectedGrindingStrategy, kept in step by that property's setter and used
    ''' by LoadFromFile to restore the selection.
    ''' </summary>
    Private _GrindingStrategyKey As TGString

    'Declarations
    Private _MapZoomLevel As TGInt32
    ''' <summary>
    ''' Map centre, set to the selected section's start coordinates after a successful analysis when
    ''' the file has route coordinates.
    ''' </summary>
    Private _CenterLatitude As TGDouble
    Private _CenterLongitude As TGDouble
    ''' <summary>
    ''' The three key properties below are the persisted form of the three selected ride quality
    ''' inputs; Properties_ValueChanged turns a key change into a new selection.
    ''' </summary>
    Private _SelectedShortContinuousKey As TGString
    Private _SelectedLongContinuousKey As TGString
    Private _SelectedFixedIntervalKey As TGString

    ''' <summary>
    ''' Strategies for possibly several files; EnforceSelectedStrategy picks the one whose FileKey
    ''' matches the first selected profile.
    ''' </summary>
    Private _GrindingStrategies As GrindingStrategyCollection

    ''' <summary>
    ''' Set to True in the constructor and not changed elsewhere in this class, so the leave-out
    ''' branches of the file callbacks always take part.
    ''' </summary>
    Private _ExcludeLeaveOuts As Boolean

    Private _ComparisonInputs As ComparisonInputs

    'status fields

    Private _SelectedView As ViewType.eViewType

    ''' <summary>
    ''' Analyzed means before-grinding results are current; Grinded means after-grinding results are
    ''' current. ClearBGAnalysis resets the first and ClearAGAnalysis the second.
    ''' </summary>
    Private mbAnalyzed As Boolean
    Private mbGrinded As Boolean
    Private _canAnalyze As Boolean
    Private _canGrind As Boolean

    ''' <summary>
    ''' Strategy used by Grind, CreateRecommendedStrategy, ApplyBlanketGrind and ValidateGrinding;
    ''' those methods expect it to be set, which EnforceSelectedStrategy guarantees after an
    ''' analysis.
    ''' </summary>
    Private _SelectedGrindingStrategy As GrindingStrategy

    ''' <summary>
    ''' Keyed by type, item number (0 or 1 only), after-grinding flag, file key and profile key; see
    ''' AddResult.
    ''' </summary>
    Private _Results As SAMResults

    ''' <summary>
    ''' Holds twelve entries after construction: short continuous, long continuous and fixed
    ''' interval inputs for each of IRI, HRI, MRI and RN.
    ''' </summary>
    Private _RideQualityInputs As RideQualityInputsCollection
    Private _SelectedShortContinuous As RideQualityInputs
    Private _SelectedLongContinuous As RideQualityInputs
    Private _SelectedFixedInterval As RideQualityInputs

    ''' <summary>
    ''' Analysis engines created by CreateAnalysis to match the RideQualityIndex of the selected
    ''' inputs; Nothing when nothing is selected or the index is not one of the four handled.
    ''' </summary>
    Private _ShortContinuousAnalysis As ISmoothnessAnalysis
    Private _LongContinuousAnalysis As ISmoothnessAnalysis
    Private _FixedIntervalAnalysis As ISmoothnessAnalysis

    ''' <summary>
    ''' After a successful grinding simulation holds the left array then the right array, in the
    ''' same order as the profile keys passed to AnalyzeProfiles.
    ''' </summary>
    Private _AfterGrindingProfiles As Collection(Of Single())

    ''' <summary>
    ''' One status entry per point, filled by AnalyzeBeforeGrinding and passed to the fixed interval
    ''' analysis both before and after grinding, so Grind relies on an earlier AnalyzeBeforeGrinding
    ''' call.
    ''' </summary>
    Private _SelectionLeaveOutStatus As ReadOnlyCollection(Of Integer)

#End Region

#Region " Properties "

    Public Overrides ReadOnly Property Filename As String
      Get
        Return _Filename
      End Get
    End Property

    Public Overrides ReadOnly Property TemplateKey As TGString
      Get
        Return _TemplateKey
      End Get
    End Property

    Private ReadOnly Property TemplateStrategy As GrindingStrategy
      Get
        Return _TemplateStrategy
      End Get
    End Property

    Private ReadOnly Property GrindingStrategyKey As TGString
      Get
        Return _GrindingStrategyKey
      End Get
    End Property

    Public ReadOnly Property MapZoomLevel As TGInt32
      Get
        Return _MapZoomLevel
      End Get
    End Property

    Public ReadOnly Property CenterLatitude As TGDouble
      Get
        Return _CenterLatitude
      End Get
    End Property

    Public ReadOnly Property CenterLongitude As TGDouble
      Get
        Return _CenterLongitude
      End Get
    End Property

    ''' <summary>
    ''' Gets the key of the selected short continuous ride quality item.
    ''' </summary>
    ''' <value>Reference to a Text property.</value>
    Public ReadOnly Property SelectedShortContinuousKey() As TGString
      Get
        Return _SelectedShortContinuousKey
      End Get
    End Property

    ''' <summary>
    ''' Gets the key of the selected long continuous ride quality item.
    ''' </summary>
    ''' <value>Reference to a Text property.</value>
    Public ReadOnly Property SelectedLongContinuousKey() As TGString
      Get
        Return _SelectedLongContinuousKey
      End Get
    End Property

    ''' <summary>
    ''' Gets the key of the selected fixed interval ride quality item.
    ''' </summary>
    ''' <value>Reference to a Text property.</value>
    Public ReadOnly Property SelectedFixedIntervalKey() As TGString
      Get
        Return _SelectedFixedIntervalKey
      End Get
    End Property

    Public ReadOnly Property GrindingStrategies As GrindingStrategyCollection
      Get
        Return _GrindingStrategies
      End Get
    End Property

    Public ReadOnly Property ExcludeLeaveOuts As Boolean
      Get
        Return _ExcludeLeaveOuts
      End Get
    End Property

    Public ReadOnly Property ComparisonInputs As ComparisonInputs
      Get
        Return _ComparisonInputs
      End Get
    End Property

    Public Property SelectedView As ViewType.eViewType
      Get
        Return _SelectedView
      End Get
      Set(ByVal value As ViewType.eViewType)
        _SelectedView = value
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets if the SAM analysis has been performed or not.
    ''' </summary>
    Public Property Analyzed As Boolean
      Get
        Return mbAnalyzed
      End Get
      Private Set(value As Boolean)
        mbAnalyzed = value
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets if the grinding comparison calculation has been performed or not.
    ''' </summary>
    Public Property Grinded As Boolean
      Get
        Return mbGrinded
      End Get
      Private Set(value As Boolean)
        SetProperty(mbGrinded, value)
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets if the conditions have been met to allow an analysis.
    ''' </summary>
    Public Property CanAnalyze As Boolean
      Get
        Return _canAnalyze
      End Get
      Private Set(value As Boolean)
        SetProperty(_canAnalyze, value)
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets if the strategy can be grinded 
    ''' </summary>
    Public Property CanGrind As Boolean
      Get
        Return _canGrind
      End Get
      Private Set(value As Boolean)
        SetProperty(_canGrind, value)
      End Set
    End Property

    Public Property SelectedGrindingStrategy As GrindingStrategy
      Get
        Return _SelectedGrindingStrategy
      End Get
      Set(ByVal value As GrindingStrategy)
        _SelectedGrindingStrategy = value
        ' Keeps the persisted key in step with the object; a Nothing strategy stores an empty key,
        ' which LoadFromFile then treats as missing and replaces with the first strategy.
        If value Is Nothing Then
          GrindingStrategyKey.SetValue("")
        Else
          GrindingStrategyKey.SetValue(value.Key)
        End If

        ' Runs on every assignment, even of the same strategy, so any change of strategy throws
        ' away after-grinding results computed with the old one.
        ClearAGAnalysis()
      End Set
    End Property

    Public ReadOnly Property Results As SAMResults
      Get
        Return _Results
      End Get
    End Property

    Public ReadOnly Property RideQualityInputs As RideQualityInputsCollection
      Get
        Return _RideQualityInputs
      End Get
    End Property

    Public Property SelectedShortContinuous As RideQualityInputs
      Get
        Return _SelectedShortContinuous
      End Get
      Private Set(value As RideQualityInputs)
        ' The reference check keeps the existing analysis object when the same inputs are assigned
        ' again; a new or cleared selection rebuilds or drops the matching analysis engine.
        If _SelectedShortContinuous IsNot value Then
          _SelectedShortContinuous = value
          If value Is Nothing Then
            ShortContinuousAnalysis = Nothing
          Else
            ShortContinuousAnalysis = CreateAnalysis(value.RideQualityIndex)
          End If
        End If
      End Set
    End Property

    Public Property SelectedLongContinuous As RideQualityInputs
      Get
        Return _SelectedLongContinuous
      End Get
      Private Set(value As RideQualityInputs)
        ' Same pattern as SelectedShortContinuous: a new RideQualityInputs object replaces
        ' LongContinuousAnalysis with one built for its index.
        If _SelectedLongContinuous IsNot value Then
          _SelectedLongContinuous = value
          If value Is Nothing Then
            LongContinuousAnalysis = Nothing
          Else
            LongContinuousAnalysis = CreateAnalysis(value.RideQualityIndex)
          End If
        End If
      End Set
    End Property

    Public Property SelectedFixedInterval As RideQualityInputs
      Get
        Return _SelectedFixedInterval
      End Get
      Private Set(value As RideQualityInputs)
        ' Same pattern again for the fixed interval selection and FixedIntervalAnalysis.
        If _SelectedFixedInterval IsNot value Then
          _SelectedFixedInterval = value
          If value Is Nothing Then
            FixedIntervalAnalysis = Nothing
          Else
            FixedIntervalAnalysis = CreateAnalysis(value.RideQualityIndex)
          End If
        End If
      End Set
    End Property

    Private Property ShortContinuousAnalysis As ISmoothnessAnalysis
      Get
        Return _ShortContinuousAnalysis
      End Get
      Set(value As ISmoothnessAnalysis)
        _ShortContinuousAnalysis = value
      End Set
    End Property

    Private Property LongContinuousAnalysis As ISmoothnessAnalysis
      Get
        Return _LongContinuousAnalysis
      End Get
      Set(value As ISmoothnessAnalysis)
        _LongContinuousAnalysis = value
      End Set
    End Property

    Private Property FixedIntervalAnalysis As ISmoothnessAnalysis
      Get
        Return _FixedIntervalAnalysis
      End Get
      Set(value As ISmoothnessAnalysis)
        _FixedIntervalAnalysis = value
      End Set
    End Property

    Private ReadOnly Property AfterGrindingProfiles As Collection(Of Single())
      Get
        Return _AfterGrindingProfiles
      End Get
    End Property


    Public Property SelectionLeaveOutStatus As ReadOnlyCollection(Of Integer)
      Get
        Return _SelectionLeaveOutStatus
      End Get
      Private Set(value As ReadOnlyCollection(Of Integer))
        _SelectionLeaveOutStatus = value
      End Set
    End Property

#End Region

#Region " Events "

    ''' <summary>
    ''' Raised by ClearBGAnalysis so listeners can refresh once before-grinding results are no
    ''' longer current.
    ''' </summary>
    Public Event StateChanged()

#End Region

#Region " Constructor "

    Public Sub New(ByVal aoUnitInfo As UnitInformation, ByVal aoFiles As DataFileCollection)
      MyBase.New(aoUnitInfo, aoFiles)
      ' Marks the base analysis as a smoothness assurance analysis before any properties are
      ' registered.
      AnalysisType.SetValue(eAnalysisType.SmoothnessAssurance)

      _Filename = XmlFilename

      _TemplateKey = New TGString(eProperty.TemplateKey, "TemplateKey")
      ' Each persisted property is created with its eProperty ID and registered in Properties,
      ' which is what the XML reader and writer walk in LoadFromFile and Save.
      Properties.Add(TemplateKey)

      _SelectedFixedIntervalKey = New TGString(eProperty.SelectedFixedIntervalKey, "SelectedFixedIntervalKey")
      Properties.Add(SelectedFixedIntervalKey)

      _SelectedLongContinuousKey = New TGString(eProperty.SelectedLongContinuousKey, "SelectedLongContinuousKey")
      Properties.Add(SelectedLongContinuousKey)

      _SelectedShortContinuousKey = New TGString(eProperty.SelectedShortContinuousKey, "SelectedShortContinuousKey")
      Properties.Add(SelectedShortContinuousKey)

      _GrindingStrategyKey = New TGString(eProperty.GrindingStrategyKey, "GrindingStrategyKey")
      Properties.Add(GrindingStrategyKey)

      _MapZoomLevel = New TGInt32(eProperty.MapZoomLevel, "MapZoomLevel")
      Properties.Add(MapZoomLevel)
      _CenterLatitude = New TGDouble(eProperty.CenterLatitude, "CenterLatitude")
      Properties.Add(CenterLatitude)
      _CenterLongitude = New TGDouble(eProperty.CenterLongitude, "CenterLongitude")
      Properties.Add(CenterLongitude)


      _ExcludeLeaveOuts = True

      ' A new analysis opens on the inputs view.
      SelectedView = ViewType.eViewType.Inputs

      Dim sDefaultKey As String
      Dim ShortDefault, FixedDefault, LongDefault As RideQualityInputs
      Dim dict As New Dictionary(Of String, RideQualityInputs)
      ' The collection is built over dict before anything is added; the items added to dict below
      ' are then found through RideQualityInputs.Item, which the default selection depends on.
      _RideQualityInputs = New RideQualityInputsCollection(dict)

      ' setup defaults
      ShortDefault = CreateShortContinuousInputs(RideQualityIndex.IRI)
      dict.Add(ShortDefault.Key, ShortDefault)
      sDefaultKey = ShortDefault.Key
      ShortDefault = CreateShortContinuousInputs(RideQualityIndex.HRI)
      dict.Add(ShortDefault.Key, ShortDefault)
      ShortDefault = CreateShortContinuousInputs(RideQualityIndex.MRI)
      dict.Add(ShortDefault.Key, ShortDefault)
      ShortDefault = CreateShortContinuousInputs(RideQualityIndex.RN)
      dict.Add(ShortDefault.Key, ShortDefault)
      ' Properties_ValueChanged is not attached until the end of the constructor, so setting the
      ' key does not select anything; the selected inputs are assigned directly on the next line,
      ' which also builds the analysis engine.
      SelectedShortContinuousKey.SetValue(sDefaultKey)
      SelectedShortContinuous = RideQualityInputs.Item(sDefaultKey)

      LongDefault = CreateLongContinuousInputs(RideQualityIndex.IRI)
      dict.Add(LongDefault.Key, LongDefault)
      sDefaultKey = LongDefault.Key
      LongDefault = CreateLongContinuousInputs(RideQualityIndex.HRI)
      dict.Add(LongDefault.Key, LongDefault)
      LongDefault = CreateLongContinuousInputs(RideQualityIndex.MRI)
      dict.Add(LongDefault.Key, LongDefault)
      LongDefault = CreateLongContinuousInputs(RideQualityIndex.RN)
      dict.Add(LongDefault.Key, LongDefault)
      SelectedLongContinuousKey.SetValue(sDefaultKey)
      SelectedLongContinuous = RideQualityInputs.Item(sDefaultKey)

      FixedDefault = CreateFixedIntervalInputs(RideQualityIndex.IRI)
      dict.Add(FixedDefault.Key, FixedDefault)
      sDefaultKey = FixedDefault.Key
      FixedDefault = CreateFixedIntervalInputs(RideQualityIndex.HRI)
      dict.Add(FixedDefault.Key, FixedDefault)
      FixedDefault = CreateFixedIntervalInputs(RideQualityIndex.MRI)
      dict.Add(FixedDefault.Key, FixedDefault)
      FixedDefault = CreateFixedIntervalInputs(RideQualityIndex.RN)
      dict.Add(FixedDefault.Key, FixedDefault)
      SelectedFixedIntervalKey.SetValue(sDefaultKey)
      SelectedFixedInterval = RideQualityInputs.Item(sDefaultKey)


      _ComparisonInputs = New ComparisonInputs()

      _GrindingStrategies = New GrindingStrategyCollection
      _TemplateStrategy = New GrindingStrategy()

      _Results = New SAMResults

      _AfterGrindingProfiles = New Collection(Of Single())

      ' The file collection may be Nothing, in which case the analysis is built without file
      ' callbacks.
      If aoFiles IsNot Nothing Then
        AddHandler aoFiles.FileRemoved, AddressOf Files_FileRemoved
        AddHandler aoFiles.FileDataChanged, AddressOf Files_FileDataChanged
        AddHandler aoFiles.ProfileTypeChanged, AddressOf Files_ProfileLocationChanged
        AddHandler aoFiles.SectionDataChanged, AddressOf Files_SectionDataChanged
        AddHandler aoFiles.SectionTypeChanged, AddressOf Files_SectionTypeChanged
        AddHandler aoFiles.SectionRemoved, AddressOf Files_SectionRemoved
      End If

      ' Handlers are attached last so that the defaults set above do not trigger validation or
      ' result clearing while the object is half built.
      AddHandler GrindingStrategies.CollectionChanged, AddressOf moStrategies_CollectionChanged
      AddHandler GrindingStrategies.PropertyChanged, AddressOf GrindingStrategies_PropertyChanged
      AddHandler Properties.ValueChanged, AddressOf Properties_ValueChanged
      AddHandler SelectedProfiles.CollectionChanged, AddressOf SelectedProfiles_CollectionChanged
      AddHandler SelectedProfiles.PropertyChanged, AddressOf SelectedProfiles_PropertyChanged
    End Sub

#End Region

#Region " Properties Callbacks "
    ''' <summary>
    ''' Re-resolves the selected inputs when one of the three key properties changes; a key that
    ''' matches no entry leaves oItem as Nothing, which clears the selection and its analysis
    ''' engine.
    ''' </summary>
    Private Sub Properties_ValueChanged(ByVal aiID As Integer)
      Select Case aiID
        Case eProperty.SelectedFixedIntervalKey
          Dim oItem As RideQualityInputs = Nothing
          RideQualityInputs.TryGetValue(SelectedFixedIntervalKey.GetValue, oItem)

          SelectedFixedInterval = oItem
        Case eProperty.SelectedLongContinuousKey
          Dim oItem As RideQualityInputs = Nothing
          RideQualityInputs.TryGetValue(SelectedLongContinuousKey.GetValue, oItem)

          SelectedLongContinuous = oItem
        Case eProperty.SelectedShortContinuousKey
          Dim oItem As RideQualityInputs = Nothing
          RideQualityInputs.TryGetValue(SelectedShortContinuousKey.GetValue, oItem)

          SelectedShortContinuous = oItem
      End Select
    End Sub
#End Region

#Region " Selection Callbacks "
    ''' <summary>
    ''' Any change to a selected profile re-runs Validate; when the selection is no longer valid,
    ''' both before-grinding and after-grinding results are dropped and analysing is disabled.
    ''' </summary>
    Private Sub SelectedProfiles_PropertyChanged(ByVal sender As SelectedProfile, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
      'Verify that everything is good to begin analysis
      If Validate() Then
        'Possible to run an analysis
        CanAnalyze = True
      Else
        'Verify that there is not an existing analysis that needs to be removed
        ClearBGAnalysis()
        ClearAGAnalysis()
        CanAnalyze = False
      End If
    End Sub

    ''' <summary>
    ''' Adding or removing selected profiles goes through the same validation and clearing as a
    ''' property change on one of them.
    ''' </summary>
    Private Sub SelectedProfiles_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
      'Verify that everything is good to begin analysis
      If Validate() Then
        'Possible to run an analysis
        CanAnalyze = True
      Else
        'Verify that there is not an existing analysis that needs to be removed
        ClearBGAnalysis()
        ClearAGAnalysis()
        CanAnalyze = False
      End If
    End Sub

#End Region

#Region " Files Callbacks "

    ''' <summary>
    ''' Drops selections on the removed file and then every grinding strategy tied to it. The
    ''' reverse enumerator lets strategies be removed while iterating; each removal raises
    ''' CollectionChanged, which makes EnforceSelectedStrategy pick or create a new selected
    ''' strategy.
    ''' </summary>
    Private Sub Files_FileRemoved(ByVal asFileKey As String, ByVal asName As String)
      If SelectedProfiles.ContainsFile(asFileKey) Then
        SelectedProfiles.RemoveByFile(asFileKey)
        ClearBGAnalysis()
        ClearAGAnalysis()
      End If

      For Each os As GrindingStrategy In New LORDATIX.Collections.CollectionReverseEnumerator(Of GrindingStrategy)(GrindingStrategies)
        If os.FileKey.GetValue = asFileKey Then
          GrindingStrategies.Remove(os.Key)
        End If
      Next

    End Sub

    ''' <summary>
    ''' Any data change in a file used by a selection makes both result sets stale.
    ''' </summary>
    Private Sub Files_FileDataChanged(ByVal asFileKey As String)
      If SelectedProfiles.ContainsFile(asFileKey) Then
        ClearBGAnalysis()
        ClearAGAnalysis()
      End If
    End Sub

    ''' <summary>
    ''' Attached to the ProfileTypeChanged event; clears results when the changed file is used by
    ''' any selection, possibly more than once if several selections use it.
    ''' </summary>
    Private Sub Files_ProfileLocationChanged(ByVal asFileKey As String, ByVal asProfileKey As String)
      For Each oSelection As SelectedProfile In SelectedProfiles
        If oSelection.FileKey.GetValue = asFileKey Then
          ClearBGAnalysis()
          ClearAGAnalysis()
        End If
      Next
    End Sub

    ''' <summary>
    ''' Clears results when the changed section is the selected one, or when leave-outs are excluded
    ''' and the changed section of the selected file is an Ignore section, because leave-outs change
    ''' which points are analysed. Returns after the first clear.
    ''' </summary>
    Private Sub Files_SectionDataChanged(ByVal asFileKey As String, ByVal asSectionKey As String)
      For Each oSelection As SelectedProfile In SelectedProfiles
        If oSelection.FileKey.GetValue = asFileKey Then
          If oSelection.SectionKey.GetValue = asSectionKey Then
            ClearBGAnalysis()
            ClearAGAnalysis()
            Return
          ElseIf ExcludeLeaveOuts Then
            ' Looks the section up through the selection's file; only Ignore-type sections matter
            ' here since those are the leave-outs.
            If Files.Item(oSelection.FileKey.GetValue).Sections.Item(asSectionKey).Type.GetValue = eSectionType.Ignore Then
              ClearBGAnalysis()
              ClearAGAnalysis()
              Return
            End If
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' A section type change can turn a section into or out of a leave-out, so with
    ''' ExcludeLeaveOuts any change in a selected file clears results.
    ''' </summary>
    Private Sub Files_SectionTypeChanged(ByVal asFileKey As String, ByVal asSectionKey As String)
      If ExcludeLeaveOuts Then
        If SelectedProfiles.ContainsFile(asFileKey) Then
          ClearBGAnalysis()
          ClearAGAnalysis()
        End If
      End If
    End Sub

    ''' <summary>
    ''' When the selected section itself is removed the selection falls back to the file's total
    ''' section so it still refers to a valid section.
    ''' </summary>
    Private Sub Files_SectionRemoved(ByVal asFileKey As String, ByVal asSectionKey As String, ByVal aiType As eSectionType)
      For Each oSelection As SelectedProfile In SelectedProfiles
        If oSelection.FileKey.GetValue = asFileKey AndAlso oSelection.SectionKey.GetValue = asSectionKey Then
          oSelection.SectionKey.SetValue(Files.Item(oSelection.FileKey.GetValue).Sections.TotalSectionKey)
          ClearBGAnalysis()
          ClearAGAnalysis()
        ElseIf ExcludeLeaveOuts AndAlso aiType = eSectionType.Ignore Then
          ClearBGAnalysis()
          ClearAGAnalysis()
          Return
        End If
      Next
    End Sub
#End Region

#Region " Grinding Strategy Events "

    ''' <summary>
    ''' Only removals matter: a removed strategy may have been the selected one, so a valid
    ''' selection is enforced before notifying change.
    ''' </summary>
    Private Sub moStrategies_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
      If e.Action = Specialized.NotifyCollectionChangedAction.Remove Then
        EnforceSelectedStrategy()
        OnChanged()
      End If
    End Sub

    Private Sub GrindingStrategies_PropertyChanged(ByVal sender As GrindingStrategy, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
      OnChanged()
    End Sub

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Builds the default XML for a new analysis: the embedded resource provides the base document,
    ''' and twelve default RideQualityInputs elements (three analysis types times four indexes) are
    ''' appended under AnalysisTemplate/AnalysisProperties in a RideQualityItems element.
    ''' </summary>
    Public Shared Function CreateTemplateXml() As XmlDocument
      Dim oAssembly As Reflection.Assembly = GetType(Analysis).Assembly
      Dim oDoc As New XmlDocument

      ' The resource name is the fixed prefix plus XmlFilename; if they do not match,
      ' GetManifestResourceStream returns Nothing and loading fails.
      Using oStream As System.IO.Stream = oAssembly.GetManifestResourceStream(String.Format("ZaldaTix.Common.{0}", XmlFilename))
        Using oXMLReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(oStream, New XmlReaderSettings)
          oDoc.Load(oXMLReader)
        End Using
      End Using

      ' AppendChild on the navigator returns a writer whose output becomes the last child of
      ' AnalysisProperties once the writer is disposed by the Using block.
      Using oWriter As System.Xml.XmlWriter = oDoc.CreateNavigator.SelectSingleNode("AnalysisTemplate/AnalysisProperties").AppendChild()
        oWriter.WriteStartElement("RideQualityItems")
        oWriter.WriteStartElement("RideQualityInputs")
        CreateShortContinuousInputs(RideQualityIndex.IRI).Write(oWriter)
        oWriter.WriteEndElement()
        oWriter.WriteStartElement("RideQualityInputs")
        CreateShortContinuousInputs(RideQualityIndex.HRI).Write(oWriter)
        oWriter.WriteEndElement()
        oWriter.WriteStartElement("RideQualityInputs")
        CreateShortContinuousInputs(RideQualityIndex.MRI).Write(oWriter)
        oWriter.WriteEndElement()
        oWriter.WriteStartElement("RideQualityInputs")
        CreateShortContinuousInputs(RideQualityIndex.RN).Write(oWriter)
        oWriter.WriteEndElement()

        oWriter.WriteStartElement("RideQualityInputs")
        CreateLongContinuousInputs(RideQualityIndex.IRI).Write(oWriter)
        oWriter.WriteEndElement()
        oWriter.WriteStartElement("RideQualityInputs")
        CreateLongContinuousInputs(RideQualityIndex.HRI).Write(oWriter)
        oWriter.WriteEndElement()
        oWriter.WriteStartElement("RideQualityInputs")
        CreateLongContinuousInputs(RideQualityIndex.MRI).Write(oWriter)
        oWriter.WriteEndElement()
        oWriter.WriteStartElement("RideQualityInputs")
        CreateLongContinuousInputs(RideQualityIndex.RN).Write(oWriter)
        oWriter.WriteEndElement()


        oWriter.WriteStartElement("RideQualityInputs")
        CreateFixedIntervalInputs(RideQualityIndex.IRI).Write(oWriter)
        oWriter.WriteEndElement()
        oWriter.WriteStartElement("RideQualityInputs")
        CreateFixedIntervalInputs(RideQualityIndex.HRI).Write(oWriter)
        oWriter.WriteEndElement()
        oWriter.WriteStartElement("RideQualityInputs")
        CreateFixedIntervalInputs(RideQualityIndex.MRI).Write(oWriter)
        oWriter.WriteEndElement()
        oWriter.WriteStartElement("RideQualityInputs")
        CreateFixedIntervalInputs(RideQualityIndex.RN).Write(oWriter)
        oWriter.WriteEndElement()

        ' Closes RideQualityItems; each RideQualityInputs element above was closed right after its
        ' content was written.
        oWriter.WriteEndElement()
      End Using

      Return oDoc
    End Function

    ''' <summary>
    ''' A fresh document is built on each call, so callers get defaults rather than the current
    ''' state.
    ''' </summary>
    Public Overrides Function GetXmlDocument() As XmlDocument
      Return CreateTemplateXml()
    End Function

    ''' <summary>
    ''' The filter template is applied first and then the filter type is forced to None, so a new
    ''' selection starts unfiltered whatever the template holds; the section defaults to the file's
    ''' default section.
    ''' </summary>
    Public Function AddSelection(ByVal asFileKey As String) As SelectedProfile
      Dim oSelection As SelectedProfile = SelectedProfiles.Add(asFileKey)
      ApplyFilterTemplate(oSelection)
      oSelection.SectionKey.SetValue(Files.Item(oSelection.FileKey.GetValue).DefaultSectionKey.GetValue)
      oSelection.WavelengthFilterInputs.FilterType.SetValue(eWavelengthFilterType.None)

      Return oSelection
    End Function

    ''' <summary>
    ''' Needs at least one selected profile, since the new strategy is tied to the file of the first
    ''' selection and its single location spans that selection's section.
    ''' </summary>
    Public Function AddNewStrategy() As GrindingStrategy
      Dim oStrategy As New GrindingStrategy
      Dim oExpansion As ExpandedSelection

      oExpansion = SelectedProfiles(0).Expand(Files.AsReadOnlyDictionary)
      ' Copies the template settings into the new strategy before a default location is added, so
      ' template values such as grinder settings carry over.
      TemplateStrategy.CopyTo(oStrategy, False)

      Dim oLocation As GrindingLocation = oStrategy.GrindingLocations.Add
      oLocation.Direction.SetValue(eGrindingDirection.ForwardReverse)
      oLocation.HeadHeight.SetUnitSystem(UsingMetric)
      ' A zero head height is set after switching the unit system so it is stored in the
      ' analysis's current units.
      oLocation.HeadHeight.SetValue(0)
      oLocation.StartIndex.SetValue(oExpansion.Section.StartIndex)
      oLocation.StopIndex.SetValue(oExpansion.Section.StopIndex)
      oLocation.Enabled.SetValue(True)

      ' Route segments are built for the new location from the selected file before the strategy
      ' is added to the collection.
      Globals.CreateSegmentRoutes(oExpansion.File, oStrategy.GrindingLocations.AsEnumerable)
      Dim sFileKey As String = SelectedProfiles(0).FileKey.GetValue()
      oStrategy.FileKey.SetValue(sFileKey)
      oStrategy.Name.SetValue(ZaldaTix.Languages.Strings.NewStrategy)
      oStrategy.SetUnits(UnitInfo)

      ' Adding to GrindingStrategies raises CollectionChanged, but moStrategies_CollectionChanged
      ' only acts on removals.
      GrindingStrategies.Add(oStrategy)

      Return oStrategy
    End Function

    ''' <summary>
    ''' Maps an index type to its analysis engine; any other index, such as Undefined, gives
    ''' Nothing, which callers treat as that analysis being switched off.
    ''' </summary>
    Private Shared Function CreateAnalysis(ByVal aRideIndex As RideQualityIndex) As ISmoothnessAnalysis
      Dim oAnalysis As ISmoothnessAnalysis

      Select Case aRideIndex
        Case RideQualityIndex.HRI
          oAnalysis = New SmoothnessHRI()
        Case RideQualityIndex.IRI
          oAnalysis = New SmoothnessIRI()
        Case RideQualityIndex.MRI
          oAnalysis = New SmoothnessMRI()
        Case RideQualityIndex.RN
          oAnalysis = New SmoothnessRN()
        Case Else
          oAnalysis = Nothing
      End Select

      Return oAnalysis
    End Function

    ''' <summary>
    ''' Migrates the XML first so property IDs and node layout match what LoadData and the readers
    ''' below expect.
    ''' </summary>
    Public Overrides Sub LoadFromFile(aoNode As XmlNode)
      UpdateXml(aoNode)
      LORDATIX.Properties.XMLReader.LoadData(Properties, aoNode)

      Dim oInputs As RideQualityInputs = Nothing

      ' Selections are resolved after LoadData has filled the key properties; a key with no
      ' matching entry leaves that selection empty.
      RideQualityInputs.TryGetValue(SelectedFixedIntervalKey.GetValue, oInputs)
      SelectedFixedInterval = oInputs
      RideQualityInputs.TryGetValue(SelectedLongContinuousKey.GetValue, oInputs)
      SelectedLongContinuous = oInputs
      RideQualityInputs.TryGetValue(SelectedShortContinuousKey.GetValue, oInputs)
      SelectedShortContinuous = oInputs

      Dim oNode As XmlNode


      ' Empties the value of property 2 in every stored selected profile before the selections are
      ' read, so that stored value never reaches the loaded selections.
      For Each oSelectionNode As XmlNode In aoNode.SelectNodes("SelectedProfiles/SelectedProfile/Property[@ID=2]/Value")
        oSelectionNode.InnerText = ""
      Next

      SelectedProfiles.Read(aoNode, Files.AsReadOnlyDictionary)
      ComparisonInputs.Read(aoNode)

      ' The filter template lives beside the analysis node under its parent, the same place Save
      ' writes it.
      oNode = aoNode.ParentNode.SelectSingleNode("WavelengthFilterInputs")
      If oNode IsNot Nothing Then
        FilterTemplate.Read(oNode)
      End If

      oNode = aoNode.SelectSingleNode("TemplateStrategy")
      If oNode IsNot Nothing Then
        TemplateStrategy.Read(oNode)
      End If


      Dim oNavigator As XPathNavigator = aoNode.CreateNavigator
      ' Each inputs entry reads the RideQualityItems child with its own key; the entries were all
      ' created in the constructor, so only their values are restored.
      For Each oInput As RideQualityInputs In Me.RideQualityInputs.Values
        Dim oInputNavigator As XPathNavigator = oNavigator.SelectSingleNode(String.Format("RideQualityItems/RideQualityInputs[@Key='{0}']", oInput.Key))
        oInput.Read(oInputNavigator)
      Next

      GrindingStrategies.Read(aoNode)
      ' If selected grinding strategy is invalid set to first strategy
      If Not GrindingStrategies.Contains(GrindingStrategyKey.GetValue) Then
        SelectedGrindingStrategy = GrindingStrategies.FirstOrDefault
      Else
        SelectedGrindingStrategy = GrindingStrategies(GrindingStrategyKey.GetValue)
      End If

      ' When a Property node with ID 3 remains, its grinder type builds one grinder whose settings
      ' are copied into every strategy; unknown types fall back to the 25-foot grinder.
      Dim oProperty As XPathNavigator = oNavigator.SelectSingleNode("Property[@ID=3]")
      If oProperty IsNot Nothing Then
        Dim iGrinderType As Integer = oProperty.ValueAsInt
        Dim oGrinder As Grinder
        Select Case iGrinderType
          Case GrinderType.eGrinderType.Custom
            Dim oNavGrinder As XPathNavigator = oNavigator.SelectSingleNode("Grinders/Grinder[@Type=1]")
            oGrinder = GrinderFactory.CreateCustom
            oGrinder.Read(oNavGrinder)
          Case GrinderType.eGrinderType.Wheelbase18Foot
            oGrinder = GrinderFactory.Create18Foot
          Case GrinderType.eGrinderType.Wheelbase25Foot
            oGrinder = GrinderFactory.Create25Foot
          Case Else
            oGrinder = GrinderFactory.Create25Foot
        End Select

        For Each oStrategy As GrindingStrategy In GrindingStrategies
          oGrinder.CopyTo(oStrategy.Grinder, True)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Imports an analysis from the older XML layout, whose Property elements use iID and vValue.
    ''' Events stay off until the end so key changes do not reach Properties_ValueChanged; the
    ''' selections are therefore assigned explicitly after their keys.
    ''' </summary>
    Public Overrides Function LoadFromPV2(aoNode As XmlNode) As Boolean

      Dim sSelectedProfile As String = aoNode.SelectSingleNode("Property[@iID=2]/vValue").InnerText
      Dim oSelectedRQ As RideQualityInputs
      Dim oComparison As XPathNavigator = aoNode.CreateNavigator
      Dim eRideQualityIndex As RideQualityIndex

      ' LOAD PV Inputs

      'Do not raise events until finished loading
      Properties.AllowEvents = False

      'Runtime inputs
      Zaldatix2Helpers.ImportProperty(aoNode, 17, ComparisonInputs.StraightedgeWheelbase)
      Zaldatix2Helpers.ImportProperty(aoNode, 18, ComparisonInputs.ComparisonType)


      ' Maps the stored comparison code to a profilograph wheel count: 1 gives 2 wheels, 3 gives 6
      ' wheels, and 6 or any other value gives 12 wheels.
      Select Case CType(aoNode.SelectSingleNode("Property[@iID=12]").InnerText, Integer)
        Case 1 'eComparisonTypeV3.MRI
          ComparisonInputs.ProfilographType.SetValue(Analyses.PG.ProfilographType.eProfilographType.Wheels2)
        Case 3 'eComparisonTypeV3.PCC
          ComparisonInputs.ProfilographType.SetValue(Analyses.PG.ProfilographType.eProfilographType.Wheels6)
        Case 6 'eComparisonTypeV3.HRI
          ComparisonInputs.ProfilographType.SetValue(Analyses.PG.ProfilographType.eProfilographType.Wheels12)
        Case Else
          ComparisonInputs.ProfilographType.SetValue(Analyses.PG.ProfilographType.eProfilographType.Wheels12)
      End Select

      'Filter
      'Import each filter
      Zaldatix2Helpers.ImportProperty(aoNode, 14, ComparisonInputs.WavelengthFilter.FilterType)

      ' PROLOG
      Zaldatix2Helpers.ImportProperty(aoNode, 15, ComparisonInputs.WavelengthFilter.LPShortCutoff)
      ' MRI
      Zaldatix2Helpers.ImportProperty(aoNode, 20, ComparisonInputs.WavelengthFilter.MALongCutoff)
      Zaldatix2Helpers.ImportProperty(aoNode, 16, ComparisonInputs.WavelengthFilter.MAShortCutoff)
      ' HRI
      Zaldatix2Helpers.ImportProperty(aoNode, 24, ComparisonInputs.WavelengthFilter.MABPLongCutoff)
      Zaldatix2Helpers.ImportProperty(aoNode, 23, ComparisonInputs.WavelengthFilter.MABPShortCutoff)

      ' For each stored index type that has inputs here, values are imported into the fixed
      ' interval, long continuous and short continuous entries of that index; index types with no
      ' entries are skipped.
      For Each oIndex As XmlNode In aoNode.SelectNodes("RQIndexes/RQIndex")
        eRideQualityIndex = CType(CType(oIndex.SelectSingleNode("@iType").InnerText, Integer), RideQualityIndex)
        ' Not None with this predicate means at least one entry has the stored index, so the
        ' lookups by analysis type and index below find an entry.
        If Not RideQualityInputs.None(Function(item) item.Value.RideQualityIndex = eRideQualityIndex) Then
          oSelectedRQ = Me.RideQualityInputs(RideQualityAnalysisType.FixedInterval, eRideQualityIndex)
          Zaldatix2Helpers.ImportProperty(oIndex, 3, oSelectedRQ.SegmentLength)

          oSelectedRQ = Me.RideQualityInputs(RideQualityAnalysisType.LongContinuous, eRideQualityIndex)
          Zaldatix2Helpers.ImportProperty(oIndex, 9, oSelectedRQ.Threshold)
          Zaldatix2Helpers.ImportProperty(oIndex, 10, oSelectedRQ.SegmentLength)

          oSelectedRQ = Me.RideQualityInputs(RideQualityAnalysisType.ShortContinuous, eRideQualityIndex)
          Zaldatix2Helpers.ImportProperty(oIndex, 1, oSelectedRQ.Threshold)
          Zaldatix2Helpers.ImportProperty(oIndex, 2, oSelectedRQ.SegmentLength)
        End If
      Next

      ' The stored default index picks the selection in all three groups; both TwoProfileRN and
      ' PTRN are treated as RN because only RN entries exist.
      eRideQualityIndex = CType(aoNode.SelectSingleNode("Property[@iID=4]/vValue").InnerText, RideQualityIndex)
      If eRideQualityIndex = RideQualityIndex.TwoProfileRN OrElse eRideQualityIndex = RideQualityIndex.PTRN Then
        eRideQualityIndex = RideQualityIndex.RN
      End If

      oSelectedRQ = Me.RideQualityInputs(RideQualityAnalysisType.FixedInterval, eRideQualityIndex)
      SelectedFixedIntervalKey.SetValue(oSelectedRQ.Key)
      SelectedFixedInterval = oSelectedRQ

      oSelectedRQ = Me.RideQualityInputs(RideQualityAnalysisType.LongContinuous, eRideQualityIndex)
      SelectedLongContinuousKey.SetValue(oSelectedRQ.Key)
      SelectedLongContinuous = oSelectedRQ

      oSelectedRQ = Me.RideQualityInputs(RideQualityAnalysisType.ShortContinuous, eRideQualityIndex)
      SelectedShortContinuousKey.SetValue(oSelectedRQ.Key)
      SelectedShortContinuous = oSelectedRQ

      ' Add Selected Profile if not set
      If sSelectedProfile.Length > 0 AndAlso SelectedProfiles IsNot Nothing Then
        AddSelection(sSelectedProfile)

      End If

      ' Grinding Strategies
      If aoNode.SelectSingleNode("GrindingStrategies") IsNot Nothing Then
        Dim bFirst As Boolean = True
        For Each oStrategyNode As XmlNode In aoNode.SelectSingleNode("GrindingStrategies").ChildNodes
          ' Each imported strategy keeps the key stored on its node, so strategies keep their
          ' identity when brought over.
          Dim oStrategy As New GrindingStrategy(oStrategyNode.SelectSingleNode("@Key").InnerText)
          Zaldatix2Helpers.ImportProperty(oStrategyNode, 1, oStrategy.Name)
          Zaldatix2Helpers.ImportProperty(oStrategyNode, 4, oStrategy.FileKey)

          For Each oLocationNode As XmlNode In oStrategyNode.SelectNodes("GrindingLocations/GrindingLocation")
            Dim oLocation As GrindingLocation = oStrategy.GrindingLocations.Add
            Zaldatix2Helpers.ImportProperty(oLocationNode, 1, oLocation.Enabled)
            Zaldatix2Helpers.ImportProperty(oLocationNode, 2, oLocation.StartIndex)
            Zaldatix2Helpers.ImportProperty(oLocationNode, 3, oLocation.StopIndex)
            Zaldatix2Helpers.ImportProperty(oLocationNode, 4, oLocation.HeadHeight)

            ' Direction is read as an integer and cast directly to eGrindingDirection.
            oLocation.Direction.SetValue(CType(CType(oLocationNode.SelectSingleNode("Property[@iID=5]").InnerText, Integer), eGrindingDirection))

            Zaldatix2Helpers.ImportProperty(oLocationNode, 6, oLocation.Passes)

          Next


          GrindingStrategies.Add(oStrategy)

          If Not bFirst Then Exit For
        Next

      End If

      ' One grinder is chosen for the whole analysis and copied into every strategy: 1 reads a
      ' custom grinder, 2 and any unknown value give the 18-foot grinder, 3 gives the 25-foot
      ' grinder.
      Dim oStrategyProperty As XPathNavigator = oComparison.SelectSingleNode("Property[@iID=1]")
      If oStrategyProperty IsNot Nothing Then
        Dim oGrinder As Grinder

        Select Case oStrategyProperty.ValueAsInt

          Case 1    'Custom
            oGrinder = New Grinder
            Dim oNavCustomGrinder As XPathNavigator = oComparison.SelectSingleNode("Grinders/Grinder[@Type=1]")

            Zaldatix2Helpers.ImportProperty(oNavCustomGrinder, 1, oGrinder.Wheelbase)
            Zaldatix2Helpers.ImportProperty(oNavCustomGrinder, 2, oGrinder.HeadPosition)
            Zaldatix2Helpers.ImportProperty(oNavCustomGrinder, 3, oGrinder.TandemSpread)
            Zaldatix2Helpers.ImportProperty(oNavCustomGrinder, 5, oGrinder.ShortWavelengthCutoff)

          Case 2    'Prius_18_Foot
            oGrinder = GrinderFactory.Create18Foot
          Case 3    'Trans_Tech_25_Foot
            oGrinder = GrinderFactory.Create25Foot
          Case Else
            oGrinder = GrinderFactory.Create18Foot

        End Select

        For Each oStrategy As GrindingStrategy In GrindingStrategies
          oGrinder.CopyTo(oStrategy.Grinder, True)
        Next
      End If

      ' The template key is kept only when a workspace template with that key exists; otherwise it
      ' is cleared.
      Dim sKey As String = aoNode.SelectSingleNode("Property[@iID=22]/vValue").InnerText
      If SelectedProfiles IsNot Nothing Then
        If Not Workspace.AnalysisTemplates.ContainsKey(sKey) Then
          sKey = ""
        End If
      Else
        sKey = ""
      End If

      TemplateKey.SetValue(sKey)
      ' Events are switched back on only after all imported values are in place.
      Properties.AllowEvents = True
      Return True
    End Function

    ''' <summary>
    ''' Applies a saved template to an existing analysis: settings, filter template, template
    ''' strategy and ride quality inputs are loaded, then every selection gets the filter template
    ''' and all results are cleared because they no longer match the inputs.
    ''' </summary>
    Public Overrides Sub LoadFromTemplate(ByVal aTemplate As AnalysisTemplate, ByVal aoUnitInfo As UnitInformation)
      If aTemplate Is Nothing Then Exit Sub
      Dim oNode As XmlNode = aTemplate.AnalysisNode
      If oNode Is Nothing Then Exit Sub

      ' Template XML goes through the same migration as a file before it is read.
      UpdateXml(oNode)

      LORDATIX.Properties.XMLReader.LoadData(Properties, oNode)
      ComparisonInputs.Read(oNode)

      FilterTemplate.Read(aTemplate.FilterInputs)

      TemplateStrategy.Read(oNode.SelectSingleNode("TemplateStrategy"))

      Dim oNavigator As XPathNavigator = oNode.CreateNavigator
      For Each oInput As RideQualityInputs In Me.RideQualityInputs.Values
        Dim oInputNavigator As XPathNavigator = oNavigator.SelectSingleNode(String.Format("RideQualityItems/RideQualityInputs[@Key='{0}']", oInput.Key))
        oInput.Read(oInputNavigator)
      Next

      Dim oIntervalInputs As RideQualityInputs = Nothing
      Dim oLongInputs As RideQualityInputs = Nothing
      Dim oShortInputs As RideQualityInputs = Nothing

      ' Selections are re-resolved from the keys just loaded; the inputs they point to were
      ' updated in place by the loop above.
      RideQualityInputs.TryGetValue(SelectedFixedIntervalKey.GetValue, oIntervalInputs)
      SelectedFixedInterval = oIntervalInputs
      RideQualityInputs.TryGetValue(SelectedLongContinuousKey.GetValue, oLongInputs)
      SelectedLongContinuous = oLongInputs
      RideQualityInputs.TryGetValue(SelectedShortContinuousKey.GetValue, oShortInputs)
      SelectedShortContinuous = oShortInputs

      For Each oSelection As SelectedProfile In SelectedProfiles
        ApplyFilterTemplate(oSelection)
      Next
      ClearBGAnalysis()
      ClearAGAnalysis()
      ' Unit conversion runs last so the values loaded above are switched to the caller's unit
      ' system.
      SetUnitSystem(aoUnitInfo)

    End Sub

    ''' <summary>
    ''' Writes the analysis into aoNode. A template save stores settings, the filter template, the
    ''' template strategy and the ride quality inputs; a normal save also writes the selected
    ''' profiles and all grinding strategies.
    ''' </summary>
    Public Overrides Sub Save(aoNode As XmlNode, ByVal abAsTemplate As Boolean)
      Dim oNavigator As XPathNavigator = aoNode.CreateNavigator

      LORDATIX.Properties.XMLWriter.Write(Properties, aoNode)
      ComparisonInputs.Write(aoNode.SelectSingleNode("ComparisonInputs"))

      ' The filter template is written to the parent's WavelengthFilterInputs node, the location
      ' LoadFromFile reads it from.
      FilterTemplate.Save(aoNode.ParentNode.SelectSingleNode("WavelengthFilterInputs"))

      If abAsTemplate Then
        If SelectedGrindingStrategy IsNot Nothing Then
          ' Saving as a template captures the selected strategy's settings into the template
          ' strategy so new strategies created later start from them.
          SelectedGrindingStrategy.CopyTo(TemplateStrategy, False)
        End If
      End If

      'Delete old one if it exists
      Dim oStrategyNode As XmlNode = aoNode.SelectSingleNode("TemplateStrategy")
      ' Removes every existing TemplateStrategy node so repeated saves into the same node leave
      ' exactly one.
      While oStrategyNode IsNot Nothing
        aoNode.RemoveChild(oStrategyNode)
        oStrategyNode = aoNode.SelectSingleNode("TemplateStrategy")
      End While

      'Save the template strategy
      Using oWriter As System.Xml.XmlWriter = oNavigator.AppendChild
        oWriter.WriteStartElement("TemplateStrategy")
        TemplateStrategy.Write(oWriter, True)
        oWriter.WriteEndElement()
      End Using

      If Not abAsTemplate Then

        SelectedProfiles.Save(aoNode)

        Using oWriter As System.Xml.XmlWriter = oNavigator.AppendChild
          oWriter.WriteStartElement("GrindingStrategies")
          GrindingStrategies.Write(oWriter)
          oWriter.WriteEndElement()
        End Using
      End If


      ' Any existing RideQualityItems node is removed before writing, so the saved inputs replace
      ' the old ones instead of adding a second set.
      Dim oNode As XmlNode = aoNode.SelectSingleNode("RideQualityItems")

      If oNode IsNot Nothing Then
        aoNode.RemoveChild(oNode)
      End If

      Using oWriter As System.Xml.XmlWriter = oNavigator.AppendChild()
        oWriter.WriteStartElement("RideQualityItems")
        For Each oInput As KeyValuePair(Of String, RideQualityInputs) In Me.RideQualityInputs
          oWriter.WriteStartElement("RideQualityInputs")
          oInput.Value.Write(oWriter)
          oWriter.WriteEndElement()
        Next
        oWriter.WriteEndElement()
      End Using


    End Sub

    ''' <summary>
    ''' Pushes the unit system down to every object holding measured values: inputs, strategies,
    ''' comparison inputs and each stored result.
    ''' </summary>
    Public Overrides Sub SetUnitSystem(aoUnitInfo As UnitInformation)
      MyBase.SetUnitSystem(aoUnitInfo)

      For Each oInput As RideQualityInputs In Me.RideQualityInputs.Values
        oInput.SetUnitSystem(aoUnitInfo)
      Next
      GrindingStrategies.SetUnits(aoUnitInfo)

      ComparisonInputs.SetUnitSystem(aoUnitInfo.UsingMetric)

      For Each oResult As TGClass In _Results.Values
        oResult.SetUnitSystem(aoUnitInfo.UsingMetric)
      Next

    End Sub

    ''' <summary>
    ''' Upgrades saved analysis XML in place, one step per older version; the checks fall through,
    ''' so a version 2 file gets every step. Returns True when changes were made: a version 6 file
    ''' returns False with no change, and anything above 6 returns False untouched.
    ''' </summary>
    Friend Shared Function UpdateXml(ByVal aoPropertiesNode As XmlNode) As Boolean

      Dim iVersion As Integer = CInt(aoPropertiesNode.SelectSingleNode("@Version").InnerText)

      If iVersion > 6 Then Return False
      If iVersion < 3 Then  ' change SAM to use 2 classes
        For Each oNode As XmlNode In aoPropertiesNode.SelectNodes("GrindingStrategies/GrindingStrategy")
          Dim oKeyNode As XmlDocumentFragment = aoPropertiesNode.OwnerDocument.CreateDocumentFragment
          ' Gives each stored strategy an empty OriginalKey property with ID 6.
          oKeyNode.InnerXml = "<Property ID=""6"" Name=""OriginalKey"" DataType=""18""><Value/></Property>"
          oNode.AppendChild(oKeyNode)
        Next
      End If

      If iVersion < 4 Then  ' change default for filter and auto calc interval in SAM histogram
        ' Files below version 4 get their property data types converted on the analysis node and
        ' on each nested node the later reader parses.
        LORDATIX.Properties.XMLReader.ConvertDataTypes(aoPropertiesNode)
        LORDATIX.Properties.XMLReader.ConvertDataTypes(aoPropertiesNode.SelectSingleNode("ComparisonInputs"))
        For Each oNode As XmlNode In aoPropertiesNode.SelectNodes("Grinders/Grinder")
          LORDATIX.Properties.XMLReader.ConvertDataTypes(oNode)
        Next
        For Each oNode As XmlNode In aoPropertiesNode.SelectNodes("GrindingStrategies/GrindingStrategy")
          LORDATIX.Properties.XMLReader.ConvertDataTypes(oNode)
          For Each oLoc As XmlNode In oNode.SelectNodes("GrindingLocations/GrindingLocation")
            LORDATIX.Properties.XMLReader.ConvertDataTypes(oLoc)
          Next
        Next
        For Each oNode As XmlNode In aoPropertiesNode.SelectNodes("SmoothnessAnalyses/SmoothnessAnalysis")
          LORDATIX.Properties.XMLReader.ConvertDataTypes(oNode)
          LORDATIX.Properties.XMLReader.ConvertDataTypes(oNode.SelectSingleNode("HistogramInputsShort"))
          LORDATIX.Properties.XMLReader.ConvertDataTypes(oNode.SelectSingleNode("HistogramInputsLong"))
          LORDATIX.Properties.XMLReader.ConvertDataTypes(oNode.SelectSingleNode("HistogramInputsFixed"))
        Next
      End If

      If iVersion < 6 Then ' SMI changed to RN
        Dim oNav As XPathNavigator = aoPropertiesNode.CreateNavigator()

        ' Remove duplicate elements
        Dim oFirstItem As XPathNavigator = oNav.SelectSingleNode("RideQualityItems")
        ' Selecting the node at position last()-1 and deleting from the first node through it
        ' leaves only the last RideQualityItems. With one node, last()-1 is 0, nothing is selected
        ' and nothing is deleted; with two, the first is deleted.
        Dim oLastItem As XPathNavigator = oNav.SelectSingleNode("RideQualityItems[last()-1]")
        If oFirstItem IsNot Nothing AndAlso oLastItem IsNot Nothing Then
          oNav.MoveTo(oFirstItem)
          oNav.DeleteRange(oLastItem)
        End If
        oFirstItem = oNav.SelectSingleNode("TemplateStrategy")
        oLastItem = oNav.SelectSingleNode("TemplateStrategy[last()-1]")
        If oFirstItem IsNot Nothing AndAlso oLastItem IsNot Nothing Then
          oNav.MoveTo(oFirstItem)
          oNav.DeleteRange(oLastItem)
        End If

        ' Transforms DeviationInputs to a new common set of inputs
        ' and creates the RegistrationItems nodes
        If oNav.SelectSingleNode("RideQualityItems") Is Nothing Then  ' Old DeviationInputs
          Dim oFixedProperty As New TGString(eProperty.SelectedFixedIntervalKey, "SelectedFixedIntervalKey")
          Dim oLongProperty As New TGString(eProperty.SelectedLongContinuousKey, "SelectedLongContinuousKey")
          Dim oShortProperty As New TGString(eProperty.SelectedShortContinuousKey, "SelectedShortContinuousKey")
          Dim oDefaultItem As New RQIndexType(0)

          LORDATIX.Properties.XMLReader.LoadData(oDefaultItem, oNav.SelectSingleNode("Property[@ID=2]"))
          Dim eDefaultIndex As RideQualityIndex = oDefaultItem.GetValue
          Using oWriter As System.Xml.XmlWriter = oNav.AppendChild()
            oWriter.WriteStartElement("RideQualityItems")
            For Each oNav2 As XPathNavigator In oNav.Select("SmoothnessAnalyses/SmoothnessAnalysis")
              Dim iIndex As RideQualityIndex = CType(oNav2.SelectSingleNode("@Type").ValueAsInt, RideQualityIndex)
              ' Change from SMI to RN
              If iIndex = RideQualityIndex.TwoProfileRN Then iIndex = RideQualityIndex.RN

              Dim oInput As RideQualityInputs = CreateShortContinuousInputs(iIndex)
              oInput.Read(oNav2)
              If iIndex = eDefaultIndex Then oShortProperty.SetValue(oInput.Key)
              oWriter.WriteStartElement("RideQualityInputs")
              oInput.Write(oWriter)
              oWriter.WriteEndElement()

              oInput = CreateLongContinuousInputs(iIndex)
              oInput.Read(oNav2)
              If iIndex = eDefaultIndex Then oLongProperty.SetValue(oInput.Key)
              oWriter.WriteStartElement("RideQualityInputs")
              oInput.Write(oWriter)
              oWriter.WriteEndElement()

              oInput = CreateFixedIntervalInputs(iIndex)
              oInput.Read(oNav2)
              If iIndex = eDefaultIndex Then oFixedProperty.SetValue(oInput.Key)
              oWriter.WriteStartElement("RideQualityInputs")
              oInput.Write(oWriter)
              oWriter.WriteEndElement()
            Next
            oWriter.WriteEndElement()
          End Using
          ' The new selection key properties are appended only when the node does not already
          ' contain a property with that ID, so existing keys are kept.
          If oNav.SelectSingleNode(String.Format("Property[@ID='{0:d}']", eProperty.SelectedFixedIntervalKey)) Is Nothing Then
            Using oWriter As System.Xml.XmlWriter = oNav.AppendChild()
              LORDATIX.Properties.XMLWriter.Write(oFixedProperty, oWriter)
            End Using
          End If
          If oNav.SelectSingleNode(String.Format("Property[@ID='{0:d}']", eProperty.SelectedLongContinuousKey)) Is Nothing Then
            Using oWriter As System.Xml.XmlWriter = oNav.AppendChild()
              LORDATIX.Properties.XMLWriter.Write(oLongProperty, oWriter)
            End Using
          End If
          If oNav.SelectSingleNode(String.Format("Property[@ID='{0:d}']", eProperty.SelectedShortContinuousKey)) Is Nothing Then
            Using oWriter As System.Xml.XmlWriter = oNav.AppendChild()
              LORDATIX.Properties.XMLWriter.Write(oShortProperty, oWriter)
            End Using
          End If
        End If

        ' Remove deprecated nodes
        Dim oNode As XmlNode = aoPropertiesNode.SelectSingleNode("Property[@ID=2]")
        If oNode IsNot Nothing Then aoPropertiesNode.RemoveChild(oNode)
        oNode = aoPropertiesNode.SelectSingleNode("Property[@ID=3]")
        If oNode IsNot Nothing Then aoPropertiesNode.RemoveChild(oNode)
        oNode = aoPropertiesNode.SelectSingleNode("Property[@ID=4]")
        If oNode IsNot Nothing Then aoPropertiesNode.RemoveChild(oNode)
        oNode = aoPropertiesNode.SelectSingleNode("Property[@ID=6]")
        If oNode IsNot Nothing Then aoPropertiesNode.RemoveChild(oNode)
        oNode = aoPropertiesNode.SelectSingleNode("Property[@ID=7]")
        If oNode IsNot Nothing Then aoPropertiesNode.RemoveChild(oNode)
        oNode = aoPropertiesNode.SelectSingleNode("SmoothnessAnalyses")
        If oNode IsNot Nothing Then aoPropertiesNode.RemoveChild(oNode)

        ' Writes the version with the invariant culture so the number reads back the same in any
        ' locale.
        aoPropertiesNode.SelectSingleNode("@Version").InnerText = 6.ToString(Globalization.CultureInfo.InvariantCulture)
        Return True
      End If

      Return False
    End Function


#End Region

#Region " Analysis Methods "
    ''' <summary>
    ''' Builds the before-grinding results for the first selection: it gathers the elevation arrays
    ''' in meters, marks leave-outs, runs every enabled analysis and, on success, settles the
    ''' selected strategy and converts results to the caller's units.
    ''' </summary>
    Public Function AnalyzeBeforeGrinding(ByVal aoFiles As DataFileCollection, aUnits As UnitInformation) As Boolean
      Dim aProfiles As Single() 'the Z values of the profile
      Dim aElevations As Collection(Of Single()) = New Collection(Of Single())
      Dim aElevationKeys As Collection(Of String) = New Collection(Of String)

      Dim oSelection As ExpandedSelection

      Analyzed = False

      ' All results, including after-grinding ones, are dropped because they were computed from
      ' the old before-grinding inputs.
      Results.Clear()

      oSelection = SelectedProfiles(0).Expand(aoFiles.AsReadOnlyDictionary())

      ' A file with one profile is analysed on that profile alone; with more, the left and right
      ' channels are used in that order. With no profiles both collections stay empty.
      Dim nProfileCount As Integer = oSelection.File.Profiles.Count
      If nProfileCount = 1 Then
        aProfiles = oSelection.File.GetElevationArray(oSelection.File.Profiles(0).Key(), oSelection.Section.Key, eUnit.Meters)
        aElevations.Add(aProfiles)
        aElevationKeys.Add(oSelection.File.Profiles(0).Key)
      ElseIf nProfileCount > 1 Then
        aProfiles = oSelection.File.GetElevationArray(eChannelType.Left, oSelection.Section.Key, eUnit.Meters)
        aElevations.Add(aProfiles)
        aElevationKeys.Add(oSelection.File.Profiles.ItemByType(eChannelType.Left).Key)
        aProfiles = oSelection.File.GetElevationArray(eChannelType.Right, oSelection.Section.Key, eUnit.Meters)
        aElevations.Add(aProfiles)
        aElevationKeys.Add(oSelection.File.Profiles.ItemByType(eChannelType.Right).Key)
      End If
      ' Leave-out status must be set before AnalyzeProfiles because the fixed interval analysis
      ' reads SelectionLeaveOutStatus.
      Dim aLeaveOutStatus As Integer() = Utils.MarkLeaveOutsForAnalysis(oSelection, 0)
      SelectionLeaveOutStatus = New ReadOnlyCollection(Of Integer)(aLeaveOutStatus)

      Dim bSuccess As Boolean = AnalyzeProfiles(oSelection, aElevations, aElevationKeys, False)
      If bSuccess Then
        ' EnforceSelectedStrategy runs before CleanStrategy because CleanStrategy reads the
        ' selected strategy's file key and locations.
        EnforceSelectedStrategy()
        CleanStrategy(aoFiles)
        For Each oItem As TGClass In Results.Values
          oItem.SetUnitSystem(aUnits.UsingMetric)
        Next

        'Setup route info for the map
        If oSelection.File.RouteCoordinateX.Length <> 0 Then
          CenterLatitude.SetValue(oSelection.Section.StartLatitude)
          CenterLongitude.SetValue(oSelection.Section.StartLongitude)
        End If
      End If
      Analyzed = bSuccess

      Return Analyzed

    End Function

    ''' <summary>
    ''' Runs short continuous, fixed interval and long continuous analyses in that order, then the
    ''' wavelength filter and comparison per profile. The order matters: when fixed interval runs,
    ''' oContinuousResult still holds the short continuous results that CountDefects needs, and long
    ''' continuous overwrites it only afterwards.
    ''' </summary>
    Private Function AnalyzeProfiles(ByVal aSelection As ExpandedSelection, ByVal aElevations As IReadOnlyCollection(Of Single()), ByVal aProfileKeys As IReadOnlyCollection(Of String), ByVal aIsAfterGrinding As Boolean) As Boolean
      Dim oContinuousResult As Collection(Of RQ.ResultsContinuous) = Nothing
      Dim oFixedIntervalResult As Collection(Of RQ.ResultsFixed)
      Dim oWavelengthFilterResults As Collection(Of WavelengthFilterResults)
      Dim oResult As PG.Result
      Dim oRollingStraightedgeResult As RSE.Result

      ' Run Continuous Analyses
      If ShortContinuousAnalysis IsNot Nothing Then
        ' One continuous result is returned per elevation array and stored with its position as
        ' the item number, so at most two profiles can be stored.
        oContinuousResult = ShortContinuousAnalysis.AnalyzeContinuous(aSelection, aElevations, SelectedShortContinuous)
        For Index As Integer = 0 To oContinuousResult.Count - 1
          AddResult(oContinuousResult(Index), eSAMResultType.ContinuousShort, Index, aIsAfterGrinding, aSelection.File.Key.GetValue)
        Next
      End If

      'Run Fixed Interval Analysis
      If FixedIntervalAnalysis IsNot Nothing Then
        oFixedIntervalResult = FixedIntervalAnalysis.AnalyzeFixedInterval(aSelection, aElevations, SelectionLeaveOutStatus, SelectedFixedInterval)
        If oFixedIntervalResult.Count > 0 Then
          ' Defect counts are filled in only when short continuous produced results; without them,
          ' Value2 on the fixed interval segments is left as the analysis returned it.
          If oContinuousResult IsNot Nothing AndAlso oContinuousResult.Count > 0 Then ' both analyses were run
            For Each oFixedResult As RQ.ResultsFixed In oFixedIntervalResult
              CountDefects(oFixedResult.SegmentStats, oContinuousResult)
            Next
          End If
        End If
        For Index As Integer = 0 To oFixedIntervalResult.Count - 1
          AddResult(oFixedIntervalResult(Index), eSAMResultType.FixedInterval, Index, aIsAfterGrinding, aSelection.File.Key.GetValue)
        Next
      End If


      ' Run Continuous Analyses
      If LongContinuousAnalysis IsNot Nothing Then
        oContinuousResult = LongContinuousAnalysis.AnalyzeContinuous(aSelection, aElevations, SelectedLongContinuous)
        For Index As Integer = 0 To oContinuousResult.Count - 1
          AddResult(oContinuousResult(Index), eSAMResultType.ContinuousLong, Index, aIsAfterGrinding, aSelection.File.Key.GetValue)
        Next
      End If

      ' Apply Filter
      oWavelengthFilterResults = ApplyWavelengthFilter(ComparisonInputs, aElevations, aSelection.File.SampleInterval.GetValue(eUnit.Meters))

      For Index As Integer = 0 To oWavelengthFilterResults.Count - 1
        Dim oFilteredElevation As WavelengthFilterResults = oWavelengthFilterResults(Index)
        If ComparisonInputs.ComparisonType.GetValue = ComparisonType.eComparisonType.Profilograph Then
          oResult = AnalyzeProfilograph(aSelection, ComparisonInputs.ProfilographType.GetValue, oFilteredElevation)
          If oResult IsNot Nothing Then
            ' Comparison results carry the profile key of the same position, which assumes
            ' aProfileKeys lists the profiles in the same order as aElevations.
            AddResult(oResult, eSAMResultType.Profilograph, Index, aIsAfterGrinding, aSelection.File.Key.GetValue, aProfileKeys(Index))
          End If
        ElseIf ComparisonInputs.ComparisonType.GetValue = ComparisonType.eComparisonType.RollingStraightedge Then
          oRollingStraightedgeResult = AnalyzeRollingStraightedge(aSelection, ComparisonInputs.StraightedgeWheelbase.GetValue(eUnit.Meters), oFilteredElevation.CroppedValues.GetValues)
          If oRollingStraightedgeResult IsNot Nothing Then
            AddResult(oRollingStraightedgeResult, eSAMResultType.RollingStraightedge, Index, aIsAfterGrinding, aSelection.File.Key.GetValue, aProfileKeys(Index))
          End If
        End If
        oFilteredElevation.UncroppedStartIndex.Add(aSelection.Section.StartIndex)
        oFilteredElevation.UncroppedStopIndex.Add(aSelection.Section.StartIndex)
        AddResult(oFilteredElevation, eSAMResultType.FilteredProfile, Index, aIsAfterGrinding, aSelection.File.Key.GetValue, aProfileKeys(Index))
      Next

      ' Success means the results dictionary holds at least one entry of any kind; after grinding
      ' this also counts entries from earlier before-grinding results.
      Return Results.Count > 0
    End Function

    ''' <summary>
    ''' Overload for results not tied to a single profile; they are stored with an empty profile
    ''' key.
    ''' </summary>
    Private Sub AddResult(ByVal aResult As TGClass, ByVal aiType As eSAMResultType, ByVal aIndex As Integer, ByVal aAfterGrinding As Boolean, ByVal aDataFileKey As String)
      AddResult(aResult, aiType, aIndex, aAfterGrinding, aDataFileKey, "")
    End Sub

    Private Sub AddResult(ByVal aResult As TGClass, ByVal aiType As eSAMResultType, ByVal aIndex As Integer, ByVal aAfterGrinding As Boolean, ByVal aDataFileKey As String, ByVal aProfileKey As String)
      Dim eIndex As eSAMResultItemNumber
      ' Only positions 0 and 1 map to item numbers, matching the left and right profiles; a third
      ' profile throws ArgumentOutOfRangeException.
      Select Case aIndex
        Case 0
          eIndex = eSAMResultItemNumber.Item1
        Case 1
          eIndex = eSAMResultItemNumber.Item2
        Case Else
          Throw New ArgumentOutOfRangeException("aIndex", "aIndex must be 0 or 1")
      End Select
      ' Uses Add, so storing a second result under an identical key is left to SAMResults to
      ' handle.
      Results.Add(New SAMResultKey(aiType, eIndex, aAfterGrinding, aDataFileKey, aProfileKey), aResult)
    End Sub

    ''' <summary>
    ''' Only marks before-grinding results as stale and notifies listeners; the entries stay in
    ''' Results until the next AnalyzeBeforeGrinding clears them.
    ''' </summary>
    Public Sub ClearBGAnalysis()
      Analyzed = False
      RaiseEvent StateChanged()
      OnChanged()
    End Sub

    Public Sub ClearAGAnalysis()
      ' The keys are copied to an array first because removing entries while enumerating the live
      ' Keys collection would fail.
      Dim oKeys() As SAMResultKey = Results.Keys.ToArray
      For Each oKey As SAMResultKey In oKeys
        If oKey.AfterGrinding Then
          Results.Remove(oKey)
        End If
      Next
      AfterGrindingProfiles.Clear()
      Grinded = False
    End Sub

    ''' <summary>
    ''' Replaces the selected strategy's locations with one enabled single-pass location covering
    ''' the whole selected section, then updates the total ground length and route segments. Does
    ''' nothing when there is no selection.
    ''' </summary>
    Public Sub ApplyBlanketGrind(ByVal aFiles As IReadOnlyDictionary(Of String, DataFile), aUnits As UnitInformation)
      If SelectedProfiles.Count = 0 Then Exit Sub
      Dim oSelection As ExpandedSelection = SelectedProfiles(0).Expand(aFiles)
      Dim oLocation As New GrindingLocation
      oLocation.Direction.SetValue(eGrindingDirection.ForwardReverse)
      oLocation.Enabled.SetValue(True)
      oLocation.Passes.SetValue(1)
      oLocation.StartIndex.SetValue(oSelection.Section.StartIndex)
      oLocation.StopIndex.SetValue(oSelection.Section.StopIndex)
      SelectedGrindingStrategy.GrindingLocations.Clear()
      SelectedGrindingStrategy.GrindingLocations.Add(oLocation)
      oLocation.SetUnits(aUnits)
      SelectedGrindingStrategy.UpdateTotalGround(oSelection.File)
      CreateSegmentRoutes(oSelection.File, SelectedGrindingStrategy.GrindingLocations.AsEnumerable)
    End Sub

    'Create recommended Strategy sets the grinding locations in the global variable(grinding strategy) that are tested 
    Public Function CreateRecommendedStrategy(ByVal aFiles As IReadOnlyDictionary(Of String, DataFile), ByVal aUnits As UnitInformation) As Boolean
      Dim oSelection As ExpandedSelection
      Dim LeftElevation As Single()
      Dim RightElevation As Single()

      'Get paths
      oSelection = SelectedProfiles(0).Expand(aFiles)
      LeftElevation = oSelection.File.GetElevationArray(eChannelType.Left, oSelection.Section.Key, eUnit.Meters)
      RightElevation = oSelection.File.GetElevationArray(eChannelType.Right, oSelection.Section.Key, eUnit.Meters)

      Return CreateRecommendedStrategy(oSelection, LeftElevation, RightElevation, aUnits)

    End Function

    ''' <summary>
    ''' Configures MustGrindFilter from the selected strategy's grinder and options and from the
    ''' three selected ride quality inputs, runs it to get a status per point, and rebuilds the
    ''' selected strategy's locations from that status. Returns False when no analysis is enabled or
    ''' the filter fails.
    ''' </summary>
    Private Function CreateRecommendedStrategy(ByVal aExpansion As ExpandedSelection, ByVal aLeftElevation() As Single, ByVal aRightElevation() As Single, ByVal aUnits As UnitInformation) As Boolean
      Dim fMaxWavelength As Single
      Dim oFilter As New MustGrindFilter

      'Setup for model
      oFilter.Grinder.HeadPosition = SelectedGrindingStrategy.Grinder.HeadPosition.GetValue
      oFilter.Grinder.ShortWavelength = SelectedGrindingStrategy.Grinder.ShortWavelengthCutoff.GetValue(eUnit.Millimeters)
      oFilter.Grinder.TandemSpread = SelectedGrindingStrategy.Grinder.TandemSpread.GetValue(eUnit.Millimeters)
      oFilter.Grinder.WheelBase = SelectedGrindingStrategy.Grinder.Wheelbase.GetValue(eUnit.Millimeters)

      'Do not Allow Deep Grinding
      If SelectedGrindingStrategy.AvoidDeepGrinding.GetValue Then
        oFilter.Options.GrindingOptions(MustGrindFilter.eGrindingOptionIndex.AvoidDeepGrinding) = eLORDATIXYesNo.eLORDATIXYes
      Else
        oFilter.Options.GrindingOptions(MustGrindFilter.eGrindingOptionIndex.AvoidDeepGrinding) = eLORDATIXYesNo.eLORDATIXNo
      End If

      'Maximum Grinding Depth
      oFilter.Options.MaximumGrindingDepth = SelectedGrindingStrategy.MaxGrindingDepth.GetValue(eUnit.Millimeters)

      'Minimum Ground Length
      If SelectedGrindingStrategy.UseMinGroundLength.GetValue Then
        oFilter.Options.GrindingOptions(MustGrindFilter.eGrindingOptionIndex.UseMinimumLength) = eLORDATIXYesNo.eLORDATIXYes
        oFilter.Options.MinimumGrindingLength = SelectedGrindingStrategy.MinGroundLength.GetValue(eUnit.Meters)
      Else
        oFilter.Options.GrindingOptions(MustGrindFilter.eGrindingOptionIndex.UseMinimumLength) = eLORDATIXYesNo.eLORDATIXNo
      End If

      'Minimum Ground Gap
      If SelectedGrindingStrategy.UseMinGroundGap.GetValue Then
        oFilter.Options.GrindingOptions(MustGrindFilter.eGrindingOptionIndex.UseMinimumGap) = eLORDATIXYesNo.eLORDATIXYes
        oFilter.Options.MinimumGrindingGap = SelectedGrindingStrategy.MinGroundGap.GetValue(eUnit.Meters)
      Else
        oFilter.Options.GrindingOptions(MustGrindFilter.eGrindingOptionIndex.UseMinimumGap) = eLORDATIXYesNo.eLORDATIXNo
      End If

      'Set sample interval based on current file
      oFilter.SampleInterval = aExpansion.File.SampleInterval.GetValue(eUnit.Meters)
      'Set 250mm based on current file
      oFilter.Use250mmFilter = SelectedProfiles(0).WavelengthFilterInputs.Apply250Filter.GetValue

      'Set Fixed Interval inputs
      If SelectedFixedInterval IsNot Nothing AndAlso SelectedFixedInterval.RideQualityIndex <> RideQualityIndex.Undefined Then


        oFilter.FixedInterval.IsEnabled = eLORDATIXYesNo.eLORDATIXYes
        oFilter.FixedInterval.IndexType = SelectedFixedInterval.RideQualityIndex
        oFilter.FixedInterval.SegmentLength = SelectedFixedInterval.SegmentLength.GetValue(eUnit.Meters)
        ' A threshold with units is passed in inches per mile; a unitless one, as the RN defaults
        ' are, is passed as stored.
        If SelectedFixedInterval.Threshold.HasUnits Then
          oFilter.FixedInterval.Threshold = SelectedFixedInterval.Threshold.GetValue(eUnit.InchesPerMile) 'Fixed interval threshold has units 
        Else
          oFilter.FixedInterval.Threshold = SelectedFixedInterval.Threshold.GetValue()
        End If
      Else
        oFilter.FixedInterval.IsEnabled = eLORDATIXYesNo.eLORDATIXNo
      End If

      'Set Long Continuous inputs
      If SelectedLongContinuous IsNot Nothing AndAlso SelectedLongContinuous.RideQualityIndex <> RideQualityIndex.Undefined Then

        oFilter.LongContinuous.IsEnabled = eLORDATIXYesNo.eLORDATIXYes
        oFilter.LongContinuous.IndexType = SelectedLongContinuous.RideQualityIndex
        oFilter.LongContinuous.SegmentLength = SelectedLongContinuous.SegmentLength.GetValue(eUnit.Meters)
        If SelectedLongContinuous.Threshold.HasUnits Then
          oFilter.LongContinuous.Threshold = SelectedLongContinuous.Threshold.GetValue(eUnit.InchesPerMile) 'Long continuous threshold has units 
        Else
          oFilter.LongContinuous.Threshold = SelectedLongContinuous.Threshold.GetValue()
        End If
        ' fMaxWavelength is the longest continuous segment length in meters; the fixed interval
        ' length is not included. With defaults of 528 ft (about 160.93 m) and 25 ft (7.62 m) it
        ' is about 160.93.
        fMaxWavelength = System.Math.Max(fMaxWavelength, SelectedLongContinuous.SegmentLength.GetValue(eUnit.Meters))
      Else
        oFilter.LongContinuous.IsEnabled = eLORDATIXYesNo.eLORDATIXNo
      End If


      'Set Short Continuous inputs
      If SelectedShortContinuous IsNot Nothing AndAlso SelectedShortContinuous.RideQualityIndex <> RideQualityIndex.Undefined Then

        oFilter.ShortContinuous.IsEnabled = eLORDATIXYesNo.eLORDATIXYes
        oFilter.ShortContinuous.IndexType = SelectedShortContinuous.RideQualityIndex
        oFilter.ShortContinuous.SegmentLength = SelectedShortContinuous.SegmentLength.GetValue(eUnit.Meters)
        If SelectedShortContinuous.Threshold.HasUnits Then
          oFilter.ShortContinuous.Threshold = SelectedShortContinuous.Threshold.GetValue(eUnit.InchesPerMile) 'Short continuous threshold has units 
        Else
          oFilter.ShortContinuous.Threshold = SelectedShortContinuous.Threshold.GetValue()
        End If
        fMaxWavelength = System.Math.Max(fMaxWavelength, SelectedShortContinuous.SegmentLength.GetValue(eUnit.Meters))
      Else
        oFilter.ShortContinuous.IsEnabled = eLORDATIXYesNo.eLORDATIXNo
      End If

      'Run recommended grinding
      Dim aGrindStatus() As eGrindStatus = Nothing
      Dim bSuccess As Boolean = False
      If oFilter.FixedInterval.IsEnabled = eLORDATIXYesNo.eLORDATIXYes OrElse oFilter.LongContinuous.IsEnabled = eLORDATIXYesNo.eLORDATIXYes OrElse oFilter.ShortContinuous.IsEnabled = eLORDATIXYesNo.eLORDATIXYes Then
        ' One status slot per point of the left profile; the right profile is expected to have the
        ' same length.
        ReDim aGrindStatus(aLeftElevation.Length - 1)
        bSuccess = oFilter.Run(aLeftElevation, aRightElevation, aGrindStatus)
      End If

      ' Locations are cleared before the outcome is checked, so a failed or disabled run leaves
      ' the selected strategy with no locations.
      SelectedGrindingStrategy.GrindingLocations.Clear()
      If bSuccess Then
        ' Leave-outs are applied to the status before locations are built, using fMaxWavelength,
        ' and the locations are offset by the section start so their indices refer to the whole
        ' file.
        ApplyLeaveOutsToGrinding(aGrindStatus, aExpansion, fMaxWavelength)
        CreateGrindingLocations(aGrindStatus, aExpansion.Section.StartIndex, SelectedGrindingStrategy.GrindingLocations)
        CreateSegmentRoutes(aExpansion.File, SelectedGrindingStrategy.GrindingLocations.AsEnumerable)

        SelectedGrindingStrategy.SetUnits(aUnits)
        SelectedGrindingStrategy.FileKey.SetValue(aExpansion.File.Key.GetValue)
      End If

      Return bSuccess
    End Function

    ' Grinds and Analyses the selections after grinding has been applied to the profile
    Public Function Grind(aFiles As DataFileCollection, aUnits As UnitInformation) As Boolean
      Dim aProfileKeys As New Collection(Of String)
      Dim oExpansion As ExpandedSelection = SelectedProfiles(0).Expand(aFiles.AsReadOnlyDictionary)
      Dim aLeftElevation As Single() = oExpansion.File.GetElevationArray(eChannelType.Left, oExpansion.Section.Key, eUnit.Meters)
      aProfileKeys.Add(oExpansion.File.Profiles.ItemByType(eChannelType.Left).Key)
      Dim aRightElevation As Single() = oExpansion.File.GetElevationArray(eChannelType.Right, oExpansion.Section.Key, eUnit.Meters)
      aProfileKeys.Add(oExpansion.File.Profiles.ItemByType(eChannelType.Right).Key)
      Dim SampleInterval As Single = oExpansion.File.SampleInterval.GetValue(eUnit.Meters)
      Dim bSuccess As Boolean = True

      ' Only after-grinding results are dropped; before-grinding results stay for comparison.
      Results.ClearAfterGrinding()
      AfterGrindingProfiles.Clear()

      'Apply The Grinding to the Differential Selection 
      Dim oGrindingSimulation As GrindingSimulationFilter
      oGrindingSimulation = New GrindingSimulationFilter
      ' The elevation arrays handed to the simulation are the ones stored below and analysed as
      ' the after-grinding profiles.
      bSuccess = oGrindingSimulation.Run(oExpansion.Section, aLeftElevation, aRightElevation, SampleInterval, SelectedGrindingStrategy)

      If bSuccess Then
        AfterGrindingProfiles.Add(aLeftElevation)
        AfterGrindingProfiles.Add(aRightElevation)
        ' Analysis runs only when the simulation succeeds; AfterGrindingProfiles keeps left then
        ' right to match aProfileKeys.
        bSuccess = AnalyzeProfiles(oExpansion, AfterGrindingProfiles, aProfileKeys, True)
      End If

      If bSuccess Then
        For Each oItem As TGClass In Results.Values
          oItem.SetUnitSystem(aUnits.UsingMetric)
        Next
      End If

      ' Grinded goes through SetProperty, which notifies listeners such as ValidateGrinding
      ' callers.
      Grinded = bSuccess

      Return bSuccess
    End Function


    'Goes through the profile without altering it, allowing the grinding strategy to update its warnings.
    Public Sub RefreshLocationWarnings()

      ' Runs the grinding simulation only for its effect on the strategy's location warnings; the
      ' returned result is ignored and the arrays are local copies fetched for this call.
      Dim oSelectionExpansion As ExpandedSelection = SelectedProfiles(0).Expand(FilesReadOnly)
      Dim aLeftElevation As Single() = oSelectionExpansion.File.GetElevationArray(eChannelType.Left, oSelectionExpansion.Section.Key, eUnit.Meters)
      Dim aRightElevation As Single() = oSelectionExpansion.File.GetElevationArray(eChannelType.Right, oSelectionExpansion.Section.Key, eUnit.Meters)
      Dim SampleInterval As Single = oSelectionExpansion.File.SampleInterval.GetValue(eUnit.Meters)


      Dim oGrindingSimulation As New GrindingSimulationFilter()

      oGrindingSimulation.Run(oSelectionExpansion.Section, aLeftElevation, aRightElevation, SampleInterval, SelectedGrindingStrategy)

    End Sub

    ''' <summary>
    ''' For every fixed interval segment, counts the short continuous deviation segments contained
    ''' in its index range, once per profile, and stores the largest count in Value2. For example, 3
    ''' contained segments on the left and 5 on the right give 5.
    ''' </summary>
    Private Shared Sub CountDefects(aFixedIntervalResults As IList(Of SegmentStats), aShortContinouousResults As IReadOnlyCollection(Of Analyses.RQ.ResultsContinuous))
      For Each oFixedSegment As SegmentStats In aFixedIntervalResults
        Dim lDefectCount As Long = 0
        Dim lMaxDefects As Long = 0
        Dim iStartIndex As Integer = oFixedSegment.StartIndex.GetValue
        Dim iStopIndex As Integer = oFixedSegment.StopIndex.GetValue


        For Each oContinuousResult As Analyses.RQ.ResultsContinuous In aShortContinouousResults
          lDefectCount = oContinuousResult.DeviationSegments.LongCount(Function(item As SegmentStats) item.IsContainedIn(iStartIndex, iStopIndex))
          If lMaxDefects < lDefectCount Then
            lMaxDefects = lDefectCount
          End If
        Next
        oFixedSegment.Value2 = CInt(lMaxDefects)
      Next
    End Sub

    ''' <summary>
    ''' Builds a profilograph trace from the cropped filtered elevation in meters and returns
    ''' Nothing when CreateTrace fails, so the caller stores no result for that profile.
    ''' </summary>
    Private Function AnalyzeProfilograph(ByVal aExpansion As ExpandedSelection, ByVal aProfilographType As Analyses.PG.ProfilographType.eProfilographType, ByVal aFilteredElevation As WavelengthFilterResults) As Analyses.PG.Result
      Dim oFilter As New Analyses.PG.Filter With {.SampleInterval = aExpansion.File.SampleInterval.GetValue(eUnit.Meters)}
      Dim oResult As Analyses.PG.Result

      oFilter.Type.SetValue(aProfilographType)

      'Create the result 
      oResult = New Analyses.PG.Result()
      oResult.SetUnitSystem(UsingMetric)
      If oFilter.CreateTrace(aFilteredElevation.CroppedValues.GetValues(eUnit.Meters), aFilteredElevation.UncroppedStartIndex.GetValue, aFilteredElevation.UncroppedStopIndex.GetValue, oResult) Then
        ' success
        oResult.DistanceStartIndex.Add(aExpansion.Section.StartIndex)
        oResult.DistanceStopIndex.Add(aExpansion.Section.StartIndex)
      Else
        oResult = Nothing
      End If
      Return oResult

    End Function

    ''' <summary>
    ''' Runs the straightedge over one filtered elevation and, on success, copies the deviation span
    ''' from StartIndex to StopIndex inclusive: a start of 10 and stop of 19 give 1 + 19 - 10 = 10
    ''' values. Returns Nothing on failure.
    ''' </summary>
    Private Function AnalyzeRollingStraightedge(ByVal aExpansion As ExpandedSelection, ByVal aStraightedgeLength As Single, ByVal aElevation As Single()) As Analyses.RSE.Result
      Dim oAnalysis As New Analyses.RSE.Filter(aStraightedgeLength)
      Dim oLocations As Analyses.RSE.DeviationResult
      Dim oResult As Analyses.RSE.Result = Nothing

      oLocations = oAnalysis.Analyze(aExpansion.File.SampleInterval.GetValue(eUnit.Meters), aElevation)

      If oLocations.Success Then
        oResult = New Analyses.RSE.Result
        oResult.SetUnitSystem(UsingMetric)
        Dim oSegmentArray As New ArraySegment(Of Single)(oLocations.Deviation, oLocations.StartIndex, 1 + oLocations.StopIndex - oLocations.StartIndex)
        oResult.DeviationCropped.SetValues(oSegmentArray, eUnit.Meters)
        oResult.FortranEvent = oLocations.FortranEvent
        ' The filter's indices are relative to the section, so adding the section start turns them
        ' into indices within the whole file.
        oResult.UncroppedStartIndex.SetValue(aExpansion.Section.StartIndex + oLocations.StartIndex)
        oResult.UncroppedStopIndex.SetValue(aExpansion.Section.StartIndex + oLocations.StopIndex)
      End If

      Return oResult
    End Function

    ''' <summary>
    ''' Filters every profile with the comparison filter, or with no filtering when the comparison
    ''' is the raw profile. The result is all or nothing: one failure empties the collection so no
    ''' partial set is returned.
    ''' </summary>
    Private Shared Function ApplyWavelengthFilter(ByVal aComparisonInputs As ComparisonInputs, ByVal aProfiles As IReadOnlyCollection(Of Single()), ByVal aSampleInterval As Single) As Collection(Of WavelengthFilterResults)
      Dim oResults As New Collection(Of WavelengthFilterResults)
      Dim oFilter As WavelengthFilterInputs
      If aComparisonInputs.ComparisonType.GetValue = ComparisonType.eComparisonType.RawProfile Then
        oFilter = New WavelengthFilterInputs()
        oFilter.FilterType.SetValue(eWavelengthFilterType.None)
      Else
        oFilter = aComparisonInputs.WavelengthFilter
      End If

      Dim oWavelengthFilter As New Filters.WavelengthFilter(oFilter)
      Dim oResult As WavelengthFilterResults
      For Each aProfile As Single() In aProfiles
        oResult = oWavelengthFilter.RunFilter(aSampleInterval, aProfile)
        If oResult.Success Then
          oResults.Add(oResult)
        Else
          oResults.Clear()
          Exit For
        End If
      Next
      Return oResults

    End Function

    ''' <summary>
    ''' Defaults for short continuous inputs: 25 ft segments. IRI, HRI and MRI use 90 in/mi and a
    ''' histogram from 0 to 120 in/mi in steps of 10, giving 12 bins; RN is unitless with threshold
    ''' 4.5 and a histogram from 1 to 5 in steps of 0.5, giving 8 bins.
    ''' </summary>
    Private Shared Function CreateShortContinuousInputs(ByVal aIndex As RideQualityIndex) As RideQualityInputs
      Dim oInputs As New RideQualityInputs(RideQualityAnalysisType.ShortContinuous, aIndex, aIndex <> RideQualityIndex.IRI)

      oInputs.SegmentLength.SetUnit(eUnit.Feet, False)
      oInputs.SegmentLength.SetValue(25)
      Select Case aIndex
        Case RideQualityIndex.IRI, RideQualityIndex.HRI, RideQualityIndex.MRI  '90 in/mi
          oInputs.Threshold.SetUnit(eUnit.InchesPerMile, False)
          oInputs.Threshold.SetValue(90)
          With oInputs.HistogramInputs
            .AutoCreate.SetValue(True)

            .Interval.SetUnit(eUnit.InchesPerMile, False)
            .Interval.SetValue(10)

            .LowerBound.SetUnit(eUnit.InchesPerMile, False)
            .LowerBound.SetValue(0)

            .UpperBound.SetUnit(eUnit.InchesPerMile, False)
            .UpperBound.SetValue(120)

            .IsEnabled = True
          End With
        Case RideQualityIndex.RN
          oInputs.Threshold.SetValue(4.5)
          With oInputs.HistogramInputs
            .AutoCreate.SetValue(True)
            .Interval.SetValue(0.5)
            .LowerBound.SetValue(1)
            .UpperBound.SetValue(5)

            .IsEnabled = True
          End With
      End Select

      Return oInputs
    End Function

    ''' <summary>
    ''' Defaults for long continuous inputs: 528 ft segments, the same histogram settings as short
    ''' continuous, and an RN threshold of 4.55.
    ''' </summary>
    Private Shared Function CreateLongContinuousInputs(ByVal aIndex As RideQualityIndex) As RideQualityInputs
      Dim oInputs As New RideQualityInputs(RideQualityAnalysisType.LongContinuous, aIndex, aIndex <> RideQualityIndex.IRI)

      oInputs.SegmentLength.SetUnit(eUnit.Feet, False)
      oInputs.SegmentLength.SetValue(528)

      Select Case aIndex
        Case RideQualityIndex.IRI, RideQualityIndex.HRI, RideQualityIndex.MRI  '90 in/mi
          oInputs.Threshold.SetUnit(eUnit.InchesPerMile, False)
          oInputs.Threshold.SetValue(90)
          With oInputs.HistogramInputs
            .AutoCreate.SetValue(True)

            .Interval.SetUnit(eUnit.InchesPerMile, False)
            .Interval.SetValue(10)

            .LowerBound.SetUnit(eUnit.InchesPerMile, False)
            .LowerBound.SetValue(0)

            .UpperBound.SetUnit(eUnit.InchesPerMile, False)
            .UpperBound.SetValue(120)

            .IsEnabled = True
          End With
        Case RideQualityIndex.RN
          oInputs.Threshold.SetValue(4.55)
          With oInputs.HistogramInputs
            .AutoCreate.SetValue(True)
            .Interval.SetValue(0.5)
            .LowerBound.SetValue(1)
            .UpperBound.SetValue(5)

            .IsEnabled = True
          End With
      End Select

      Return oInputs
    End Function

    ''' <summary>
    ''' Defaults for fixed interval inputs: 528 ft segments, 90 in/mi for IRI, HRI and MRI and 4.0
    ''' for RN, with no histogram set up here.
    ''' </summary>
    Private Shared Function CreateFixedIntervalInputs(ByVal aIndex As RideQualityIndex) As RideQualityInputs
      Dim oInputs As New RideQualityInputs(RideQualityAnalysisType.FixedInterval, aIndex, aIndex <> RideQualityIndex.IRI)

      oInputs.SegmentLength.SetUnit(eUnit.Feet, False)
      oInputs.SegmentLength.SetValue(528)
      Select Case aIndex
        Case RideQualityIndex.IRI, RideQualityIndex.HRI, RideQualityIndex.MRI  '90 in/mi
          oInputs.Threshold.SetUnit(eUnit.InchesPerMile, False)
          oInputs.Threshold.SetValue(90)
        Case RideQualityIndex.RN
          oInputs.Threshold.SetValue(4.0)
      End Select

      Return oInputs
    End Function

    ''' <summary>
    ''' Makes sure the selected strategy exists, is in the collection and belongs to the first
    ''' selected profile's file. Otherwise it picks the first strategy for that file, creating one
    ''' with AddNewStrategy if none exists. The setter then clears after-grinding results.
    ''' </summary>
    Private Sub EnforceSelectedStrategy()
      If SelectedProfiles.Count = 0 Then Exit Sub

      Dim sKey As String = SelectedProfiles(0).FileKey.GetValue

      If SelectedGrindingStrategy Is Nothing OrElse Not GrindingStrategies.Contains(SelectedGrindingStrategy) OrElse SelectedGrindingStrategy.FileKey.GetValue <> sKey Then
        Dim oSelection As GrindingStrategy = GrindingStrategies.FirstOrDefault(Function(item) item.FileKey.GetValue = sKey)

        If oSelection Is Nothing Then
          oSelection = AddNewStrategy()
        End If

        SelectedGrindingStrategy = oSelection
      End If
    End Sub

    ''' <summary>
    ''' Fits the selected strategy's locations to the file length: a location starting past the last
    ''' point is removed, and one ending past it is cut back. With 1000 points, 950 to 1200 becomes
    ''' 950 to 999 and 1005 to 1100 is removed. The loop runs backwards so RemoveAt does not skip
    ''' items.
    ''' </summary>
    Private Sub CleanStrategy(ByVal aFiles As DataFileCollection)
      Dim LastIndex As Integer = aFiles(SelectedGrindingStrategy.FileKey.GetValue).NumPoints.GetValue - 1
      For Index As Integer = SelectedGrindingStrategy.GrindingLocations.Count - 1 To 0 Step -1
        Dim oItem As GrindingLocation = SelectedGrindingStrategy.GrindingLocations(Index)
        If oItem.StartIndex.GetValue > LastIndex Then
          SelectedGrindingStrategy.GrindingLocations.RemoveAt(Index)
        Else
          If oItem.StopIndex.GetValue > LastIndex Then
            oItem.StopIndex.SetValue(LastIndex)
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' Checks in order: exactly one selection with left and right profiles and a section, then the
    ''' comparison settings, then each selected analysis's own rules, thresholds, segment length and
    ''' histogram. Each check runs only while all earlier ones passed, and the result is True only
    ''' if those pass and at least one analysis was selected and valid.
    ''' </summary>
    Public Overrides Function Validate() As Boolean

      Dim oExpansion As New ExpandedSelection
      Dim bSuccess As Boolean
      Dim iSelectionLength As Integer
      Dim fMaxBaselength As Single
      Dim fBaselength As Single

      ValidationMessages.Clear()

      If SelectedProfiles.Count = 1 Then
        oExpansion = SelectedProfiles(0).Expand(Files.AsReadOnlyDictionary)
        bSuccess = oExpansion.File.Profiles.Contains(eChannelType.Left) AndAlso oExpansion.File.Profiles.Contains(eChannelType.Right)
      End If

      If bSuccess Then
        bSuccess = oExpansion.Section IsNot Nothing
      Else
        AddValidationMessage(ZaldaTix.Languages.Strings.ValidationSelectionSAM)
      End If

      If bSuccess Then
        ' Here fMaxBaselength is the section length in meters and iSelectionLength its span in
        ' points; the continuous checks below reuse fMaxBaselength as a point count.
        fMaxBaselength = (oExpansion.Section.StopIndex - oExpansion.Section.StartIndex) * oExpansion.File.SampleInterval.GetValue(eUnit.Meters)
        iSelectionLength = (oExpansion.Section.StopIndex - oExpansion.Section.StartIndex) 'Number of points
      End If

      If bSuccess Then
        bSuccess = ValidateComparison()
      End If

      Dim sError As String
      Dim bAtLeastOneAnalysisSelected As Boolean
      If bSuccess AndAlso SelectedFixedInterval IsNot Nothing Then
        sError = FixedIntervalAnalysis.ValidateSelection(SelectedProfiles.Count, oExpansion)
        If Not String.IsNullOrEmpty(sError) Then
          bSuccess = False
          Me.AddValidationMessage(sError)
        End If
        If bSuccess AndAlso Not SelectedFixedInterval.Threshold.ValidateRange Then
          bSuccess = False
          AddValidationMessage(SelectedFixedInterval.Threshold, ZaldaTix.Languages.Strings.FixedInterval + " " + ZaldaTix.Languages.Strings.RQThreshold)
        End If
        If bSuccess Then
          fBaselength = SelectedFixedInterval.SegmentLength.GetValue(eUnit.Meters)
          ' The fixed interval segment must be strictly shorter than the section in meters.
          If fBaselength >= fMaxBaselength Then
            bSuccess = False
            Me.AddValidationMessage(ZaldaTix.Languages.Strings.BaselengthTooLong)
          End If
        End If
        If Not bAtLeastOneAnalysisSelected Then
          bAtLeastOneAnalysisSelected = bSuccess
        End If
      End If

      If bSuccess AndAlso SelectedLongContinuous IsNot Nothing Then
        sError = LongContinuousAnalysis.ValidateSelection(SelectedProfiles.Count, oExpansion)
        If Not String.IsNullOrEmpty(sError) Then
          bSuccess = False
          Me.AddValidationMessage(sError)
        End If
        If bSuccess AndAlso Not SelectedLongContinuous.Threshold.ValidateRange Then
          bSuccess = False
          AddValidationMessage(SelectedLongContinuous.Threshold, ZaldaTix.Languages.Strings.LongContinuous + " " + ZaldaTix.Languages.Strings.RQThreshold)
        End If
        If bSuccess Then
          fBaselength = SelectedLongContinuous.SegmentLength.GetValue(eUnit.Meters)
          If SelectedProfiles(0).WavelengthFilterInputs.Apply250Filter.GetValue Then
            ' Converts the segment length to points, adding 0.25 m when the 250 mm filter is on.
            ' With 528 ft (about 160.93 m) and a 0.025 m interval, that is (160.93 + 0.25) /
            ' 0.025, about 6447 points, and the section must span more than that.
            fMaxBaselength = (fBaselength + 0.25F) / oExpansion.File.SampleInterval.GetValue(eUnit.Meters)
          Else
            fMaxBaselength = fBaselength / oExpansion.File.SampleInterval.GetValue(eUnit.Meters)
          End If
          If iSelectionLength <= CInt(fMaxBaselength) Then
            bSuccess = False
            Me.AddValidationMessage(ZaldaTix.Languages.Strings.BaselengthTooLong)
          End If
        End If
        If bSuccess AndAlso Not SelectedLongContinuous.HistogramInputs.Validate Then
          bSuccess = False
          AddValidationMessage(ZaldaTix.Languages.Strings.SamValidationLongContinuousHistogramInvalid)
        End If
        If Not bAtLeastOneAnalysisSelected Then
          bAtLeastOneAnalysisSelected = bSuccess
        End If
      End If


      If bSuccess AndAlso SelectedShortContinuous IsNot Nothing Then
        sError = ShortContinuousAnalysis.ValidateSelection(SelectedProfiles.Count, oExpansion)
        If Not String.IsNullOrEmpty(sError) Then
          bSuccess = False
          Me.AddValidationMessage(sError)
        End If
        If bSuccess AndAlso Not SelectedShortContinuous.Threshold.ValidateRange Then
          bSuccess = False
          AddValidationMessage(SelectedShortContinuous.Threshold, ZaldaTix.Languages.Strings.ShortContinuous + " " + ZaldaTix.Languages.Strings.RQThreshold)
        End If
        If bSuccess Then
          fBaselength = SelectedShortContinuous.SegmentLength.GetValue(eUnit.Meters)
          If SelectedProfiles(0).WavelengthFilterInputs.Apply250Filter.GetValue Then
            fMaxBaselength = (fBaselength + 0.25F) / oExpansion.File.SampleInterval.GetValue(eUnit.Meters)
          Else
            fMaxBaselength = fBaselength / oExpansion.File.SampleInterval.GetValue(eUnit.Meters)
          End If
          If iSelectionLength <= CInt(fMaxBaselength) Then
            bSuccess = False
            Me.AddValidationMessage(ZaldaTix.Languages.Strings.BaselengthTooLong)
          End If
        End If
        If bSuccess AndAlso Not SelectedShortContinuous.HistogramInputs.Validate Then
          bSuccess = False
          AddValidationMessage(ZaldaTix.Languages.Strings.SamValidationShortContinuousHistogramInvalid)
        End If
        If Not bAtLeastOneAnalysisSelected Then
          bAtLeastOneAnalysisSelected = bSuccess
        End If
      End If


      ' A selection with every analysis switched off fails here even when all other checks passed.
      bSuccess = bSuccess And bAtLeastOneAnalysisSelected

      Return bSuccess
    End Function

    ''' <summary>
    ''' The raw profile comparison needs no checks; otherwise the first selection must accept the
    ''' comparison filter, and a rolling straightedge also needs a valid wheelbase.
    ''' </summary>
    Private Function ValidateComparison() As Boolean
      Dim eComparisonType As ComparisonType.eComparisonType = ComparisonInputs.ComparisonType.GetValue
      If eComparisonType = ComparisonType.eComparisonType.RawProfile Then
        'Even works without this
        Return True
      End If

      Dim bSuccess As Boolean = ValidateSelectionFilter(SelectedProfiles.First, ComparisonInputs.WavelengthFilter)
      If Not bSuccess Then
        Return False
      End If

      If eComparisonType = ComparisonType.eComparisonType.RollingStraightedge Then
        bSuccess = ComparisonInputs.StraightedgeWheelbase.GetValue.IsValid
      Else
        bSuccess = True
      End If

      Return bSuccess
    End Function

    ''' <summary>
    ''' Grinding is allowed only after a before-grinding analysis, before grinding has run, and when
    ''' the selected strategy has at least one enabled location.
    ''' </summary>
    Public Sub ValidateGrinding()

      Dim bSuccess As Boolean = Analyzed AndAlso Not Grinded

      If bSuccess Then
        Dim oLocations = SelectedGrindingStrategy.GrindingLocations
        bSuccess = oLocations.Any(Function(item As GrindingLocation) item.Enabled.GetValue)
      End If

      CanGrind = bSuccess

    End Sub


#End Region

  End Class

End Namespace
