' Runs an automated faulting analysis over selected data files. Each selected file is expanded
' into its left and right channel profiles, and each profile's section is cut into fixed-length
' segments. Qualifying joints are then placed into those segments, a Filter is run over each
' segment collection, and each segment's total and maximum absolute joint faulting are stored.
' Settings are typed property objects registered in the shared Properties collection, so file
' loading, saving and templates all go through that one collection. Changes to files, to the
' selection list or to results-relevant settings call ClearFaultingAnalysis, which resets the
' analyzed state, so Analyze must run again.
Imports System.Collections.ObjectModel
Imports LORDATIX.Profiles
Imports LORDATIX.Properties

Namespace Analyses.AFM
    Public NotInheritable Class Analysis
        Inherits IAnalysis

#Region " Public Events "

        ''' <summary>
        ''' Raised at the end of a successful Analyze and on every ClearFaultingAnalysis, so
        ''' listeners can refresh both when results appear and when they become stale.
        ''' </summary>
        Public Event StateChanged()

#End Region

#Region " Private Enums "

        ''' <summary>
        ''' Integer IDs given to each property's constructor and passed back through
        ''' Properties.ValueChanged; Properties_ValueChanged uses them to decide which edits
        ''' invalidate results, so each value must stay unique.
        ''' </summary>
        Private Enum eProperty As Integer
            TemplateKey = 1
            JointSpacing = 2
            SegmentLength = 3
            JointWindow = 4
            UseSkewedJoints = 5
            IncludeCracks = 6
            SelectedView = 7
            SelectedJointKey = 8
            JointsSelectedProfileKey = 9
            JointsSelectedSegmentKey = 10
            FaultingSelectedProfileKey = 11
            FaultingSelectedSegmentKey = 12
            JointIDMethod = 13
            IncludeJointsInLeaveOuts = 14
        End Enum
#End Region

#Region " Private Member Variables "

        Private _Filename As String

        Private _TemplateKey As TGString
        Private _FaultingSelectedProfileKey As TGString
        Private _FaultingSelectedSegmentKey As TGString
        Private _SelectedJointKey As TGString
        Private _JointsSelectedProfileKey As TGString
        Private _JointsSelectedSegmentKey As TGString
        Private _JointSpacing As TGSingle
        Private _SegmentLength As TGSingle
        Private _JointWindow As TGSingle
        Private _UseSkewedJoints As TGBoolean
        Private _IncludeCracks As TGBoolean
        Private _IncludeJointsInLeaveOuts As TGBoolean
        ''' <summary>
        ''' Reset to Inputs by ClearFaultingAnalysis and by LoadFromFile, so the program never opens
        ''' on a results view without results.
        ''' </summary>
        Private _SelectedView As ViewType

        Private _JointIDMethod As ZaldaTix.Common.JointIDMethod

        ''' <summary>
        ''' True only between a successful Analyze and the next ClearFaultingAnalysis; a failed
        ''' RunFilter leaves it False.
        ''' </summary>
        Private mbAnalyzed As Boolean

        ''' <summary>
        ''' Holds the analysis results, keyed by each actual selection's Key, with one
        ''' SegmentCollection per left or right profile; Analyze clears and refills it on each run.
        ''' </summary>
        Private _moSegments As Dictionary(Of String, SegmentCollection)
        ''' <summary>
        ''' ReadOnlyDictionary wraps _moSegments rather than copying it, so callers of Segments see
        ''' every Clear and Add made in Analyze without getting write access.
        ''' </summary>
        Private _Segments As ReadOnlyDictionary(Of String, SegmentCollection)

        ''' <summary>
        ''' Derived from SelectedProfiles by UpdateActualSelections, with two entries per usable
        ''' file (left and right profile). It is rebuilt rather than edited, so it must not be
        ''' changed directly.
        ''' </summary>
        Private _ActualSelections As SelectedProfileCollection

        Private _Joints As LORDATIX.Profiles.JointCollection

#End Region

#Region " Public Properties "

        Public Overrides ReadOnly Property Filename() As String
            Get
                Return _Filename
            End Get
        End Property

        Public Overrides ReadOnly Property TemplateKey() As TGString
            Get
                Return _TemplateKey
            End Get
        End Property

        Public ReadOnly Property FaultingSelectedProfileKey() As TGString
            Get
                Return _FaultingSelectedProfileKey
            End Get
        End Property

        Public ReadOnly Property FaultingSelectedSegmentKey() As TGString
            Get
                Return _FaultingSelectedSegmentKey
            End Get
        End Property

        Public ReadOnly Property SelectedJointKey() As TGString
            Get
                Return _SelectedJointKey
            End Get
        End Property

        Public ReadOnly Property JointsSelectedProfileKey() As TGString
            Get
                Return _JointsSelectedProfileKey
            End Get
        End Property

        Public ReadOnly Property JointsSelectedSegmentKey() As TGString
            Get
                Return _JointsSelectedSegmentKey
            End Get
        End Property

        Public ReadOnly Property JointSpacing() As TGSingle
            Get
                Return _JointSpacing
            End Get
        End Property

        Public ReadOnly Property SegmentLength() As TGSingle
            Get
                Return _SegmentLength
            End Get
        End Property

        Public ReadOnly Property JointWindow() As TGSingle
            Get
                Return _JointWindow
            End Get
        End Property

        Public ReadOnly Property UseSkewedJoints() As TGBoolean
            Get
                Return _UseSkewedJoints
            End Get
        End Property

        Public ReadOnly Property IncludeCracks() As TGBoolean
            Get
                Return _IncludeCracks
            End Get
        End Property

        Public ReadOnly Property IncludeJointsInLeaveOuts() As TGBoolean
            Get
                Return _IncludeJointsInLeaveOuts
            End Get
        End Property

        Public ReadOnly Property SelectedView() As ViewType
            Get
                Return _SelectedView
            End Get
        End Property

        Public ReadOnly Property JointIDMethod() As ZaldaTix.Common.JointIDMethod
            Get
                Return _JointIDMethod
            End Get
        End Property

        ''' <summary>
        ''' The setter is private; only Analyze and ClearFaultingAnalysis change the flag.
        ''' </summary>
        Public Property Analyzed() As Boolean
            Get
                Return mbAnalyzed
            End Get
            Private Set(value As Boolean)
                mbAnalyzed = value
            End Set
        End Property

        Private ReadOnly Property moSegments() As Dictionary(Of String, SegmentCollection)
            Get
                Return _moSegments
            End Get
        End Property

        Public ReadOnly Property Segments() As ReadOnlyDictionary(Of String, SegmentCollection)
            Get
                Return _Segments
            End Get
        End Property

        ''' <summary>
        ''' Indexes Segments by the profile key, then that SegmentCollection by the segment key.
        ''' Both keys are emptied by ClearFaultingAnalysis, and a key missing from the
        ''' ReadOnlyDictionary throws KeyNotFoundException, so this is only usable after a
        ''' successful Analyze.
        ''' </summary>
        Public ReadOnly Property FaultingSelectedSegment() As Segment
            Get
                Return Segments(FaultingSelectedProfileKey.GetValue())(FaultingSelectedSegmentKey.GetValue())
            End Get
        End Property

        Public ReadOnly Property ActualSelections() As SelectedProfileCollection
            Get
                Return _ActualSelections
            End Get
        End Property

        Public ReadOnly Property Joints() As LORDATIX.Profiles.JointCollection
            Get
                Return _Joints
            End Get
        End Property

#End Region

#Region " Private Event Handlers "

        ''' <summary>
        ''' Only crack inclusion, segment length, joint window and leave-out inclusion invalidate
        ''' results. ClearFaultingAnalysis itself sets the two faulting keys and SelectedView, which
        ''' raises this event again with IDs outside this list; adding those IDs here would re-enter
        ''' the clear.
        ''' </summary>
        Private Sub Properties_ValueChanged(aiID As Integer)
            Select Case aiID
                Case eProperty.IncludeCracks, eProperty.SegmentLength, eProperty.JointWindow, eProperty.IncludeJointsInLeaveOuts
                    ClearFaultingAnalysis()
            End Select
        End Sub

#Region " File Event Handlers "

        ''' <summary>
        ''' The selection entries for the removed file are dropped before clearing. ActualSelections
        ''' is not rebuilt here, so the next Analyze or LoadFromFile refreshes it.
        ''' </summary>
        Private Sub Files_FileRemoved(ByVal asFileKey As String, ByVal asName As String)
            If SelectedProfiles.ContainsFile(asFileKey) = True Then
                SelectedProfiles.RemoveByFile(asFileKey)
                ClearFaultingAnalysis()
            End If
        End Sub

        ''' <summary>
        ''' A data change in any file that is not selected leaves the current results in place.
        ''' </summary>
        Private Sub Files_FileDataChanged(ByVal asFileKey As String)
            If SelectedProfiles.ContainsFile(asFileKey) = True Then
                ClearFaultingAnalysis()
            End If
        End Sub

        ''' <summary>
        ''' Clears only when a selection uses exactly this file and section; edits to other sections
        ''' of the same file keep the results.
        ''' </summary>
        Private Sub Files_SectionDataChanged(asFileKey As String, asSectionKey As String)
            If SelectedProfiles.Any(Function(item) item.FileKey.GetValue() = asFileKey AndAlso item.SectionKey.GetValue() = asSectionKey) = True Then
                ClearFaultingAnalysis()
            End If
        End Sub

        ''' <summary>
        ''' Unlike a section data change, a type change in any section of a selected file clears the
        ''' results, whichever section is selected.
        ''' </summary>
        Private Sub Files_SectionTypeChanged(asFileKey As String, asSectionKey As String)
            If SelectedProfiles.ContainsFile(asFileKey) Then
                ClearFaultingAnalysis()
            End If
        End Sub

        ''' <summary>
        ''' A selection that uses the removed section is switched to the file's total section
        ''' instead of being dropped. Results are cleared only if at least one selection was
        ''' switched.
        ''' </summary>
        Private Sub Files_SectionRemoved(ByVal asFileKey As String, ByVal asSectionKey As String, ByVal aiType As LORDATIX.Profiles.eSectionType)
            Dim bCleared As Boolean

            For Each selected In SelectedProfiles
                If selected.FileKey.GetValue() = asFileKey AndAlso selected.SectionKey.GetValue() = asSectionKey Then
                    selected.SectionKey.SetValue(Files(selected.FileKey.GetValue).Sections.TotalSectionKey)
                    bCleared = True
                End If
            Next

            If bCleared Then
                ClearFaultingAnalysis()
            End If
        End Sub

#End Region

#Region " Selection Event Handlers "

        ''' <summary>
        ''' ActualSelections is rebuilt first so that it no longer refers to the removed entry when
        ''' listeners react to StateChanged.
        ''' </summary>
        Private Sub Selections_ItemRemoved(sender As Object, e As EventArgs)
            UpdateActualSelections()
            ClearFaultingAnalysis()
        End Sub

#End Region
#End Region

#Region " Constructors "

        ''' <summary>
        ''' Each setting is created with its eProperty ID, given a default and added to Properties.
        ''' Event handlers are attached only at the end, so the default SetValue calls never trigger
        ''' ClearFaultingAnalysis. A Nothing file collection is tolerated, but then no file events
        ''' reach this analysis.
        ''' </summary>
        Public Sub New(ByVal abUsingMetric As Boolean, ByVal aoFiles As LORDATIX.Profiles.DataFileCollection)
            MyBase.New(abUsingMetric, aoFiles)
            AnalysisType.SetValue(eAnalysisType.AutomatedFaulting)
            _Filename = "AnalysisAFM.xml"

            _TemplateKey = New TGString(eProperty.TemplateKey, "TemplateKey")
            Call TemplateKey.SetValue("C756AA17-153C-4933-BFF1-8372EC68B898")
            Call Properties.Add(TemplateKey)

            _JointSpacing = New TGSingle(eProperty.JointSpacing, "JointSpacing")
            Call JointSpacing.InitializeUnits(LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
            JointSpacing.SetValue(20.0)
            Call Properties.Add(JointSpacing)

            _SegmentLength = New TGSingle(eProperty.SegmentLength, "SegmentLength")
            Call SegmentLength.InitializeUnits(LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
            SegmentLength.SetValue(528.0)
            Call Properties.Add(SegmentLength)

            _JointWindow = New TGSingle(eProperty.JointWindow, "JointWindow")
            Call JointWindow.InitializeUnits(LORDATIX.Units.eUnit.Inches, LORDATIX.Units.eUnit.Inches, LORDATIX.Units.eUnit.Centimeters)
            ' Two decimal digits are shown for the joint window; the other lengths keep the
            ' property's own default.
            JointWindow.NumberDecimalDigits = 2
            JointWindow.SetValue(2.0)
            Call Properties.Add(JointWindow)

            _UseSkewedJoints = New TGBoolean(eProperty.UseSkewedJoints, "UseSkewedJoints")
            UseSkewedJoints.SetValue(False)
            Call Properties.Add(UseSkewedJoints)

            _IncludeCracks = New TGBoolean(eProperty.IncludeCracks, "IncludeCracks")
            IncludeCracks.SetValue(False)
            Call Properties.Add(IncludeCracks)

            _IncludeJointsInLeaveOuts = New TGBoolean(eProperty.IncludeJointsInLeaveOuts, "IncludeJointsInLeaveOuts")
            IncludeJointsInLeaveOuts.SetValue(False)
            Call Properties.Add(IncludeJointsInLeaveOuts)

            _SelectedView = New ViewType(eProperty.SelectedView)
            SelectedView.SetValue(ViewType.eViewType.Inputs)
            Call Properties.Add(SelectedView)

            _SelectedJointKey = New TGString(eProperty.SelectedJointKey, "SelectedJointKey")
            Call Properties.Add(SelectedJointKey)

            _JointsSelectedProfileKey = New TGString(eProperty.JointsSelectedProfileKey, "JointsSelectedProfileKey")
            Call Properties.Add(JointsSelectedProfileKey)

            _JointsSelectedSegmentKey = New TGString(eProperty.JointsSelectedSegmentKey, "JointsSelectedSegmentKey")
            Call Properties.Add(JointsSelectedSegmentKey)

            _FaultingSelectedProfileKey = New TGString(eProperty.FaultingSelectedProfileKey, "FaultingSelectedProfileKey")
            Call Properties.Add(FaultingSelectedProfileKey)

            _FaultingSelectedSegmentKey = New TGString(eProperty.FaultingSelectedSegmentKey, "FaultingSelectedSegmentKey")
            Call Properties.Add(FaultingSelectedSegmentKey)

            _JointIDMethod = New ZaldaTix.Common.JointIDMethod(eProperty.JointIDMethod)
            JointIDMethod.SetValue(eJointIDMethod.MSDot)
            Call Properties.Add(JointIDMethod)

            ' Selection, joint and segment containers are created empty; they are filled by
            ' AddSelection, UpdateActualSelections and Analyze.
            _ActualSelections = New SelectedProfileCollection(UsingMetric)

            _Joints = New LORDATIX.Profiles.JointCollection

            _moSegments = New Dictionary(Of String, SegmentCollection)
            _Segments = New ReadOnlyDictionary(Of String, SegmentCollection)(moSegments)

            If aoFiles Is Nothing = False Then
                AddHandler aoFiles.FileRemoved, AddressOf Files_FileRemoved
                AddHandler aoFiles.FileDataChanged, AddressOf Files_FileDataChanged
                AddHandler aoFiles.SectionDataChanged, AddressOf Files_SectionDataChanged
                AddHandler aoFiles.SectionTypeChanged, AddressOf Files_SectionTypeChanged
                AddHandler aoFiles.SectionRemoved, AddressOf Files_SectionRemoved

            End If

            ' Both handlers are attached after every property and container exists, because each
            ' handler ends up in ClearFaultingAnalysis, which touches SelectedView and the
            ' faulting keys.
            AddHandler SelectedProfiles.ItemRemoved, AddressOf Selections_ItemRemoved
            AddHandler Properties.ValueChanged, AddressOf Properties_ValueChanged
        End Sub

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Turns one file selection into two profile selections, one each for the left and right
        ''' channel, each carrying the selection's section key. A file that lacks either channel
        ''' adds nothing here; Validate reports such files with ValidationLeftRight.
        ''' </summary>
        Private Sub AddActualSelection(ByVal aoSelection As SelectedProfile)
            Dim oFile As DataFile

            oFile = Files(aoSelection.FileKey.GetValue)
            If oFile.Profiles.Contains(eChannelType.Left) = True AndAlso oFile.Profiles.Contains(eChannelType.Right) = True Then
                ' ActualSelections.Add returns the new entry, so its SectionKey is set in the same
                ' statement.
                ActualSelections.Add(aoSelection.FileKey.GetValue, oFile.Profiles.ItemByType(LORDATIX.Profiles.eChannelType.Left).Key).SectionKey.SetValue(aoSelection.SectionKey.GetValue)
                ActualSelections.Add(aoSelection.FileKey.GetValue, oFile.Profiles.ItemByType(LORDATIX.Profiles.eChannelType.Right).Key).SectionKey.SetValue(aoSelection.SectionKey.GetValue)
            End If
        End Sub

#End Region

#Region " Public Methods "

#Region " Selection Methods "

        ''' <summary>
        ''' A new selection starts on the file's default section. Its left and right profile entries
        ''' are appended to ActualSelections directly, without a full rebuild.
        ''' </summary>
        Public Sub AddSelection(ByVal aoFile As DataFile)
            Dim oSelection As SelectedProfile = SelectedProfiles.Add(aoFile.Key.GetValue)

            oSelection.SectionKey.SetValue(aoFile.DefaultSectionKey.GetValue)
            AddActualSelection(oSelection)
        End Sub

        ''' <summary>
        ''' Adds each file in order through AddSelection; an empty sequence adds nothing.
        ''' </summary>
        Public Sub AddSelectionAll(ByVal aoFiles As IEnumerable(Of DataFile))
            For Each oFile As DataFile In aoFiles
                AddSelection(oFile)
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Reads the embedded resource named "ZaldaTix.Common." followed by Filename, that is
        ''' "ZaldaTix.Common.AnalysisAFM.xml". If no resource has that name,
        ''' GetManifestResourceStream returns Nothing and XmlReader.Create throws.
        ''' </summary>
        Public Overrides Function GetXmlDocument() As System.Xml.XmlDocument
            Dim oAssembly As Reflection.Assembly
            Dim oStream As System.IO.Stream
            Dim oDoc As Xml.XmlDocument
            Dim settings As Xml.XmlReaderSettings

            oAssembly = GetType(Analysis).Assembly
            oDoc = New Xml.XmlDocument
            oStream = oAssembly.GetManifestResourceStream(String.Format("ZaldaTix.Common.{0}", Filename))

            settings = New Xml.XmlReaderSettings

            Using oStream
                Using oReader As Xml.XmlReader = Xml.XmlReader.Create(oStream, settings)
                    oDoc.Load(oReader)
                End Using
            End Using
            Return oDoc
        End Function

        ''' <summary>
        ''' Recomputes every result in a fixed order: sort the selections, rebuild the profile
        ''' selections, cut segments, then for each profile add joints, run the filter and total the
        ''' faulting. Returns False and leaves Analyzed False as soon as one RunFilter call fails.
        ''' On success it also picks a default faulting profile and segment, then raises
        ''' StateChanged.
        ''' </summary>
        Public Function Analyze() As Boolean
            Dim bErrors As Boolean
            Dim oFilter As Filter
            Dim oFile As DataFile
            Dim oSegments As Collection(Of ZaldaTix.Common.Segment)
            Dim xValue As Single = 0.0,
                xMaxValue As Single = 0.0,
                xSum As Single = 0.0

            oFilter = New Filter(UsingMetric, Files.AsReadOnlyDictionary)

            ' Cleared first, so an exception or a failing filter part way through never leaves
            ' stale results marked as analyzed.
            Analyzed = False

            ' Sorting comes before UpdateActualSelections, so ActualSelections and its First entry
            ' follow the sorted file order.
            SelectedProfiles.Sort(Files.AsReadOnlyDictionary())

            UpdateActualSelections()

            ' Old segment collections are dropped before rebuilding; otherwise Add would throw on
            ' keys that already exist.
            moSegments.Clear()

            For Each selected In ActualSelections
                oSegments = New Collection(Of ZaldaTix.Common.Segment)

                ' The segment length is passed in meters because CreateSegments measures sample
                ' interval and distance in meters too.
                CreateSegments(selected, SegmentLength.GetValue(LORDATIX.Units.eUnit.Meters), oSegments)

                Dim oSegmentsCollection = New SegmentCollection
                moSegments.Add(selected.Key, oSegmentsCollection)

                For Each item In oSegments
                    Dim oSegment As New Segment(UsingMetric)
                    oSegment.Read(item)
                    oSegmentsCollection.Add(oSegment)
                Next

                ' The temporary Segment objects are only a source for Segment.Read, so the list is
                ' emptied once copied.
                oSegments.Clear()
            Next

            For Each oSelection As SelectedProfile In ActualSelections
                oFile = Files(oSelection.FileKey.GetValue)
                ' The segment lookup key is built as file key and profile key joined by "|". It
                ' must equal the selection Key used when _moSegments was filled, or the lookup
                ' throws.
                AddJointsToSegments(oFile, oSelection.ProfileKey.GetValue, oSelection.SectionKey.GetValue, Segments(String.Format("{0}|{1}", oFile.Key.GetValue, oSelection.ProfileKey.GetValue())))

                ' The filter object is shared across profiles, so its interval, start index and
                ' joint window (in centimeters) are set again for each profile's file before
                ' RunFilter.
                oFilter.SampleInterval = oFile.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
                oFilter.StartLocationIndex = oFile.Sections(oSelection.SectionKey.GetValue).StartIndex
                oFilter.JointWindow = JointWindow.GetValue(LORDATIX.Units.eUnit.Centimeters)

                If oFilter.RunFilter(oSelection, Segments(oSelection.Key)) = False Then
                    bErrors = True
                    Exit For
                End If

                Dim oSegmentCollection = Segments(oSelection.Key)

                ' For each segment, sums and takes the maximum of absolute joint faulting, then
                ' resets both for the next segment. Example: faulting -0.3, 0.5 and 0.2 give an
                ' accumulated value of 1.0 and a maximum of 0.5; a segment with no joints gets 0
                ' and 0.
                For Each item In oSegmentCollection
                    For Each oJoint In item.Joints
                        xValue = System.Math.Abs(CType(oJoint, AfmJoint).Faulting.GetValue)

                        xSum += xValue
                        If xValue > System.Math.Abs(xMaxValue) Then xMaxValue = xValue
                    Next

                    item.AccumulatedFaulting.SetValue(xSum)
                    item.MaximumFaulting.SetValue(xMaxValue)
                    xSum = 0.0
                    xMaxValue = 0.0
                Next
            Next

            Analyzed = (bErrors = False)

            If Analyzed = True Then
                ' Keeps the user's faulting profile if it still exists among ActualSelections;
                ' otherwise falls back to the first actual selection.
                If FaultingSelectedProfileKey.Length = 0 OrElse ActualSelections.Contains(FaultingSelectedProfileKey.GetValue) = False Then FaultingSelectedProfileKey.SetValue(ActualSelections.First.Key)
                ' Likewise keeps the faulting segment key only if the chosen profile's segment
                ' collection still has a segment with that key; otherwise takes that collection's
                ' first segment.
                If FaultingSelectedSegmentKey.Length = 0 OrElse Segments(ActualSelections(FaultingSelectedProfileKey.GetValue).Key).Any(Function(s) s.Key = FaultingSelectedSegmentKey.GetValue) = False Then FaultingSelectedSegmentKey.SetValue(Segments(ActualSelections(FaultingSelectedProfileKey.GetValue).Key).First.Key)
                RaiseEvent StateChanged()
            End If

            Return Analyzed
        End Function

        ''' <summary>
        ''' Copies into aSegments the joints of one profile that qualify. A joint must lie in the
        ''' section and must not be a crack unless IncludeCracks is set. It must also lie outside
        ''' exclusion areas unless IncludeJointsInLeaveOuts is set. Each joint lands in at most one
        ''' segment.
        ''' </summary>
        Private Sub AddJointsToSegments(aFile As DataFile, aProfileKey As String, aSectionKey As String, aSegments As SegmentCollection)
            Dim oProfile As LORDATIX.Profiles.Profile = aFile.Profiles(aProfileKey),
                oSection As LORDATIX.Profiles.Section = aFile.Sections(aSectionKey),
                bNoCracks As Boolean = (IncludeCracks.GetValue = False),
                bNoLeaveOuts As Boolean = (IncludeJointsInLeaveOuts.GetValue = False),
                lLocation As Double

            For Each oJoint As LORDATIX.Profiles.Joint In oProfile.Joints
                lLocation = oJoint.LocationIndex.GetValue

                ' Joints outside the selected section are ignored even if a segment index range
                ' would contain them.
                If oSection.Contains(lLocation) = False Then Continue For

                If oJoint.JointNote.GetValue = LORDATIX.Profiles.eJointNote.Crack AndAlso bNoCracks Then Continue For

                If bNoLeaveOuts AndAlso aFile.Sections.IsLocationInExclusion(lLocation) Then Continue For

                ' Scans segments in order and puts the joint in the first one whose index range
                ' holds it.
                For Each oSegment In aSegments
                    If lLocation < oSegment.StartIndex.GetValue Then
                        Continue For
                    End If

                    ' CreateSegments makes neighbours share a boundary index, so a joint exactly
                    ' on a StopIndex is passed to the next segment, which starts at that index.
                    ' Only the last segment keeps a joint on its own StopIndex. Example: with
                    ' segments 100–1100 and 1100–2100, a joint at 1100 goes to the second.
                    If lLocation > oSegment.StopIndex.GetValue OrElse (lLocation = oSegment.StopIndex.GetValue AndAlso oSegment.Key <> aSegments.Last.Key) Then
                        Continue For
                    End If

                    ' The new AfmJoint copies only location and note from the profile joint.
                    ' Analyze reads its Faulting after RunFilter has run on this segment
                    ' collection.
                    Dim joint As New AfmJoint(MyBase.UnitInfo.UsingMetric)
                    joint.LocationIndex.SetValue(lLocation)
                    joint.JointNote.SetValue(oJoint.JointNote.GetValue)
                    oSegment.Joints.Add(joint)
                    Exit For

                Next
            Next
        End Sub

        ''' <summary>
        ''' Marks results stale without discarding the segment data. It blanks the faulting profile
        ''' and segment keys, so FaultingSelectedSegment cannot be used until the next Analyze. It
        ''' also returns the view to Inputs and always raises StateChanged.
        ''' </summary>
        Public Sub ClearFaultingAnalysis()
            Analyzed = False

            FaultingSelectedProfileKey.SetValue("")
            FaultingSelectedSegmentKey.SetValue("")

            ' Setting the view only when it differs avoids an extra ValueChanged notification.
            If SelectedView.GetValue() <> ViewType.eViewType.Inputs Then
                SelectedView.SetValue(ViewType.eViewType.Inputs)
            End If

            RaiseEvent StateChanged()
        End Sub

        ''' <summary>
        ''' Properties are read first, then selections are read against the current files, then the
        ''' left and right profile selections are rebuilt from them.
        ''' </summary>
        Public Overrides Sub LoadFromFile(ByVal aoNode As System.Xml.XmlNode)
            XMLReader.LoadData(Properties, aoNode)

            ' Save stores only properties and selections, not segments or joints, so a loaded
            ' analysis has no results and must open on the inputs view.
            If SelectedView.GetValue() <> ViewType.eViewType.Inputs Then
                SelectedView.SetValue(ViewType.eViewType.Inputs)
            End If

            SelectedProfiles.Read(aoNode, Files.AsReadOnlyDictionary)

            UpdateActualSelections()
        End Sub

        Public Overrides Function LoadFromPV2(aoNode As Xml.XmlNode) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' A Nothing template leaves everything unchanged. Otherwise properties are loaded from the
        ''' template, results are cleared, and the given unit system is applied last so it overrides
        ''' the template's units.
        ''' </summary>
        Public Overrides Sub LoadFromTemplate(ByVal aTemplate As AnalysisTemplate, ByVal aoUnitInfo As UnitInformation)
            If aTemplate Is Nothing Then Exit Sub

            XMLReader.LoadData(Properties, aTemplate.AnalysisNode)
            ClearFaultingAnalysis()
            SetUnitSystem(aoUnitInfo)
        End Sub

        ''' <summary>
        ''' Writing a template omits the selected files, so a template carries settings only.
        ''' </summary>
        Public Overrides Sub Save(ByVal aoNode As System.Xml.XmlNode, ByVal abAsTemplate As Boolean)
            Call XMLWriter.Write(Properties, aoNode)

            If abAsTemplate = False Then SelectedProfiles.Save(aoNode)
        End Sub

        ''' <summary>
        ''' Pushes the unit system to the base, to every existing result segment and to the selected
        ''' profiles, so results already computed display in the new units.
        ''' </summary>
        Public Overrides Sub SetUnitSystem(ByVal aoUnitInfo As UnitInformation)
            MyBase.SetUnitSystem(aoUnitInfo)

            For Each loSegments In moSegments.Values
                For Each loSegment In loSegments
                    loSegment.SetUnitSystem(aoUnitInfo.UsingMetric)
                Next
            Next

            SelectedProfiles.SetUnitSystem(aoUnitInfo.UsingMetric)
        End Sub

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Rebuilds ActualSelections from scratch, in the current order of SelectedProfiles.
        ''' </summary>
        Private Sub UpdateActualSelections()
            ActualSelections.Clear()

            For Each oSelection As SelectedProfile In SelectedProfiles
                AddActualSelection(oSelection)
            Next
        End Sub

        ''' <summary>
        ''' Runs checks in stages, each only if the previous ones passed: at least one selection,
        ''' both channels per file, the base filter checks, section length, then sample interval.
        ''' ValidationMessages is cleared first, and each failing stage stops at its first bad file
        ''' and adds one message.
        ''' </summary>
        Public Overrides Function Validate() As Boolean
            Dim bValid As Boolean
            Dim xBaseLength As Single
            Dim xLength As Single

            ValidationMessages.Clear()

            If SelectedProfiles.Count = 0 Then
                AddValidationMessage(ZaldaTix.Languages.Strings.ValidationSelectFile)
            Else
                bValid = True
            End If

            Dim LayoutInfo As ExpandedSelection

            If bValid Then
                For Each selected In SelectedProfiles
                    LayoutInfo = selected.Expand(FilesReadOnly)

                    ' A selected file lacking either the left or the right profile fails here,
                    ' because AddActualSelection would silently skip it during Analyze.
                    bValid = (LayoutInfo.File.Profiles.Contains(eChannelType.Left) And LayoutInfo.File.Profiles.Contains(eChannelType.Right))

                    If bValid = False Then
                        AddValidationMessage(ZaldaTix.Languages.Strings.ValidationLeftRight)
                        Exit For
                    End If
                Next
            End If

            ' ValidateSelectionsFilters supplies its own result for this stage.
            If bValid Then bValid = ValidateSelectionsFilters()

            If bValid Then
                For Each selected In SelectedProfiles
                    LayoutInfo = selected.Expand(FilesReadOnly)

                    ' Length counts samples inclusively and converts to meters. Example: indices 0
                    ' to 999 at 0.1 m give 1000 × 0.1 = 100 m.
                    xLength = (LayoutInfo.Section.StopIndex - LayoutInfo.Section.StartIndex) + 1

                    xLength *= LayoutInfo.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)

                    If xLength <= xBaseLength Then
                        bValid = False
                        AddValidationMessage(ZaldaTix.Languages.Strings.BaselengthTooLong)
                        Exit For
                    End If

                Next
            End If

            If bValid Then
                For Each selected In SelectedProfiles
                    LayoutInfo = selected.Expand(FilesReadOnly)

                    ' The sample interval limit follows JointSpacing's unit system: metric
                    ' compares the interval in centimeters with 38.0, otherwise the interval in
                    ' inches is compared with 1.5, each with its own message.
                    If JointSpacing.Unit.Metric Then
                        xLength = LayoutInfo.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Centimeters)
                        If xLength > 38.0 Then
                            bValid = False
                            AddValidationMessage(ZaldaTix.Languages.Strings.ValidationAFMIntervalMetric)
                            Exit For
                        End If
                    Else
                        xLength = LayoutInfo.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Inches)
                        If xLength > 1.5 Then
                            bValid = False
                            AddValidationMessage(ZaldaTix.Languages.Strings.ValidationAFMIntervalUS)
                            Exit For
                        End If
                    End If
                Next
            End If

            Return bValid
        End Function

        ''' <summary>
        ''' Splits one selection's section into segments of afSegmentLength meters. Each segment
        ''' ends where the next begins, and a final segment covers the remainder up to StopIndex. If
        ''' the section is shorter than one segment length, one segment spans it all.
        ''' </summary>
        Private Sub CreateSegments(ByVal aoSelection As SelectedProfile, ByVal afSegmentLength As Single, ByVal aoSegments As Collection(Of ZaldaTix.Common.Segment))
            Dim xSampleInt As Double,
                xStartDistance As Double,
                xEndLocation As Double
            Dim liEndLocations As New List(Of Integer)
            Dim liSectLength As Integer
            Dim oExpanded As ExpandedSelection = aoSelection.Expand(Files.AsReadOnlyDictionary)

            With oExpanded

                xSampleInt = .File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
                xStartDistance = .File.Distance.GetValue(.Section.StartIndex, LORDATIX.Units.eUnit.Meters)

                ' Number of whole segments, from the distance between the section's start and
                ' stop. Example: 250 m with 100 m segments gives Floor(2.5) = 2.
                Dim count As Integer = CInt(Math.Floor((.File.Distance.GetValue(.Section.StopIndex, LORDATIX.Units.eUnit.Meters) - xStartDistance) / afSegmentLength))

                For index = 1 To count
                    xEndLocation = (index * afSegmentLength)

                    ' End index = section start + segment length / sample interval, rounded by
                    ' CInt. Example: start 100, interval 0.1 m and 100 m segments give ends 1100
                    ' and 2100.
                    liEndLocations.Add(.Section.StartIndex + CInt(xEndLocation / xSampleInt))

                    ' Rounding can put the last end beyond the section, so that end is dropped and
                    ' the remainder is left to the tail segment.
                    If liEndLocations(liEndLocations.Count - 1) > .Section.StopIndex Then
                        liEndLocations.RemoveAt(liEndLocations.Count - 1)
                        Exit For
                    End If
                Next
                ' Running end of the previous segment; the first segment starts at the section's
                ' StartIndex.
                liSectLength = .Section.StartIndex
            End With

            Dim loSegment As ZaldaTix.Common.Segment

            ' No whole segment fits, so a single segment spans the full section.
            If liEndLocations.Count = 0 Then
                loSegment = New ZaldaTix.Common.Segment

                aoSegments.Add(loSegment)

                loSegment.StartIndex.SetValue(oExpanded.Section.StartIndex)
                loSegment.StopIndex.SetValue(oExpanded.Section.StopIndex)

                Exit Sub
            End If

            Dim liEnd As Integer

            For index As Integer = 0 To liEndLocations.Count - 1
                loSegment = New ZaldaTix.Common.Segment

                aoSegments.Add(loSegment)

                If liEndLocations(index) < oExpanded.Section.StartIndex Then
                    loSegment.StartIndex.SetValue(0)
                    loSegment.StopIndex.SetValue(0)
                Else
                    If liEndLocations(index) > oExpanded.Section.StopIndex Then
                        loSegment.StartIndex.SetValue(liSectLength + 1)
                        loSegment.StopIndex.SetValue(oExpanded.Section.StopIndex)
                        Exit Sub
                    End If

                    ' Each segment runs from the previous end to this end, so neighbours share one
                    ' index. With stop 2600, the example ends give 100–1100 and 1100–2100.
                    liEnd = liSectLength
                    liSectLength = liEndLocations(index)

                    loSegment.StartIndex.SetValue(liEnd)
                    loSegment.StopIndex.SetValue(liSectLength)
                End If

                ' After the last whole segment, a tail segment runs from its end to StopIndex,
                ' giving 2100–2600 in the example. When the length is an exact multiple, the last
                ' end equals StopIndex and this segment covers that single index.
                If index = liEndLocations.Count - 1 Then
                    loSegment = New ZaldaTix.Common.Segment

                    aoSegments.Add(loSegment)

                    loSegment.StartIndex.SetValue(liSectLength)
                    loSegment.StopIndex.SetValue(oExpanded.Section.StopIndex)
                End If
            Next
        End Sub

#End Region

    End Class
End Namespace
