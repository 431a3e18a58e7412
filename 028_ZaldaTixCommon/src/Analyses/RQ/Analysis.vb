' Runs a ride-quality analysis over profile data files. It holds the analysis settings as numbered
' properties, a list of selected profiles, and one index calculator per ride-quality index, kept
' in a dictionary keyed by index. Handlers on the shared file collection, on its own properties
' and on each calculator call ClearResults whenever a change could make stored results stale.
' Analyze sets Analyzed, and ClearResults resets it. Settings come from an embedded XML resource
' at construction and can be replaced from a saved file, an older-format import or a template; the
' file and template paths rebuild the calculators, and Save writes them back. Validate checks the
' selection against the chosen index and interval type and collects messages.
Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports LORDATIX.Units

Namespace Analyses.RQ
	Public NotInheritable Class Analysis
		Inherits IAnalysis
		'*******************************************************************************
		'	Events
		Public Event StateChanged()

		'*******************************************************************************
		'	Public Properties

		Public Overrides ReadOnly Property Filename() As String
			Get
				Return _Filename
			End Get
		End Property
		''' <summary>
		''' Used by GetXmlDocument to build the embedded resource name.
		''' </summary>
		Private _Filename As String = "AnalysisRQ.xml"

        Public Overrides ReadOnly Property TemplateKey() As LORDATIX.Properties.TGString
            Get
                Return _TemplateKey
            End Get
        End Property
        ''' <summary>
        ''' Each property is created with an eProperty ID, which Properties_ValueChanged receives
        ''' back to decide whether results must be cleared.
        ''' </summary>
        Private _TemplateKey As New LORDATIX.Properties.TGString(CInt(eProperty.TemplateKey), "TemplateKey")

        Public ReadOnly Property SelectedResultKey() As LORDATIX.Properties.TGString
            Get
                Return _SelectedResultKey
            End Get
        End Property
        Private _SelectedResultKey As New LORDATIX.Properties.TGString(CInt(eProperty.SelectedResultKey), "SelectedResultKey")

        Public ReadOnly Property SelectedFixedResultKey() As LORDATIX.Properties.TGString
            Get
                Return _SelectedFixedResultKey
            End Get
        End Property
        Private _SelectedFixedResultKey As New LORDATIX.Properties.TGString(CInt(eProperty.SelectedFixedResultKey), "SelectedFixedResultKey")

        Public ReadOnly Property RQIndex() As ZaldaTix.Common.RQIndexType
            Get
                Return _RQIndex
            End Get
        End Property
        ''' <summary>
        ''' Changing this ID clears results, because it selects which calculator CurrentRQIndex
        ''' returns.
        ''' </summary>
        Private _RQIndex As New ZaldaTix.Common.RQIndexType(CInt(eProperty.RQIndexType))

        Public ReadOnly Property RQInterval() As RQIntervalType
            Get
                Return _RQInterval
            End Get
        End Property
        ''' <summary>
        ''' Changing the interval type also clears results; Analyze passes it to the calculator, and
        ''' Validate uses it to choose its checks.
        ''' </summary>
        Private _RQInterval As New RQIntervalType(CInt(eProperty.IntervalType))

        Public ReadOnly Property ExcludeLeaveOuts() As Boolean
            Get
                Return _ExcludeLeaveOuts
            End Get
        End Property
        ''' <summary>
        ''' Initialized to True. Analyze copies it to the current calculator, and several file
        ''' handlers consult it to decide whether a change to an Ignore section clears results.
        ''' </summary>
        Private _ExcludeLeaveOuts As Boolean = True

        Public ReadOnly Property MapZoomLevel() As LORDATIX.Properties.TGInt32
            Get
                Return _MapZoomLevel
            End Get
        End Property
        Private _MapZoomLevel As New LORDATIX.Properties.TGInt32(CInt(eProperty.MapZoomLevel), "MapZoomLevel")

        Public ReadOnly Property CenterLatitude() As LORDATIX.Properties.TGDouble
            Get
                Return _CenterLatitude
            End Get
        End Property
        Private _CenterLatitude As New LORDATIX.Properties.TGDouble(CInt(eProperty.CenterLatitude), "CenterLatitude")

        Public ReadOnly Property CenterLongitude() As LORDATIX.Properties.TGDouble
            Get
                Return _CenterLongitude
            End Get
        End Property
        Private _CenterLongitude As New LORDATIX.Properties.TGDouble(CInt(eProperty.CenterLongitude), "CenterLongitude")

        '*******************************************************************************
        '	Private Properties
        Private Enum eProperty
            ''' <summary>
            ''' These values are the IDs given to the property constructors; 4 and 7 are not
            ''' assigned here.
            ''' </summary>
            TemplateKey = 1
            RQIndexType = 2
            IntervalType = 3
            SelectedResultKey = 5
            SelectedFixedResultKey = 6
            MapZoomLevel = 8
            CenterLatitude = 9
            CenterLongitude = 10
        End Enum

        '*******************************************************************************
        '	Private Members
        Private ReadOnly moRQIndexes As Dictionary(Of ZaldaTix.Common.RideQualityIndex, IRQIndex) = New Dictionary(Of ZaldaTix.Common.RideQualityIndex, IRQIndex)

        ''' <summary>
        ''' Looks up the calculator for the selected index. The lookup throws if the dictionary
        ''' lacks that key, so AddRQIndexes must have filled it first.
        ''' </summary>
        Public ReadOnly Property CurrentRQIndex() As IRQIndex
            Get
                Return moRQIndexes(Me.RQIndex.GetValue)
            End Get
        End Property

        Public Property Analyzed() As Boolean
            Get
                Return mbAnalyzed
            End Get
            Private Set(ByVal abValue As Boolean)
                mbAnalyzed = abValue
            End Set
        End Property
        ''' <summary>
        ''' Set only through Analyze and ClearResults; ClearResults writes the field directly.
        ''' </summary>
        Private mbAnalyzed As Boolean

		'*******************************************************************************
		'	Functions and Subs

		Private Sub Properties_ValueChanged(ByVal aiID As Integer)
			' The listed IDs are display or bookkeeping values, so they fall through without
			' effect; any other ID, such as the index or interval type, invalidates results.
			Select Case CType(aiID, eProperty)
				Case eProperty.TemplateKey, _
						eProperty.SelectedResultKey, _
						eProperty.SelectedFixedResultKey, _
						eProperty.MapZoomLevel, _
						eProperty.CenterLatitude, _
						eProperty.CenterLongitude
				Case Else
					Me.ClearResults()
			End Select
		End Sub

		Private Sub Files_FileRemoved(ByVal asFileKey As String, ByVal asName As String)
			' Only a removed file that has selections matters; its selections are dropped before
			' results are cleared.
			If Me.SelectedProfiles.ContainsFile(asFileKey) Then
				Me.SelectedProfiles.RemoveByFile(asFileKey)
				Me.ClearResults()
			End If
		End Sub

        Private Sub Files_FileDataChanged(ByVal asFileKey As String)
            If Me.SelectedProfiles.ContainsFile(asFileKey) Then
                Me.ClearResults()
            End If
        End Sub

        Private Sub Files_ProfileLocationChanged(ByVal asFileKey As String, ByVal asProfileKey As String)
            ' With the IRI index a profile type change never clears results. For other indexes,
            ' each selection in the affected file calls ClearResults, so one event can clear
            ' several times.
            If Me.RQIndex.GetValue = RideQualityIndex.IRI Then
                'do nothing
            Else
                For Each oItem In Me.SelectedProfiles
                    If oItem.FileKey.GetValue = asFileKey Then
                        Me.ClearResults()
                    End If
                Next
            End If
        End Sub

        Private Sub Files_SectionDataChanged(ByVal asFileKey As String, ByVal asSectionKey As String)
            For Each oItem In Me.SelectedProfiles
                If oItem.FileKey.GetValue = asFileKey Then
                    ' A data change in the section a selection uses clears results. A change in an
                    ' Ignore section of the same file also clears them while ExcludeLeaveOuts is
                    ' set. The first match ends the scan.
                    If oItem.SectionKey.GetValue = asSectionKey Then
                        Me.ClearResults()
                        Exit Sub
                    ElseIf Me.ExcludeLeaveOuts = True AndAlso Me.Files(oItem.FileKey.GetValue).Sections(asSectionKey).Type.GetValue = eSectionType.Ignore Then
                        Me.ClearResults()
                        Exit Sub
                    End If
                End If
            Next
        End Sub

        Private Sub Files_SectionTypeChanged(ByVal asFileKey As String, ByVal asSectionKey As String)
            ' Section types matter only when leave-outs are excluded, so any type change in a
            ' selected file then clears results.
            If Me.ExcludeLeaveOuts = True AndAlso Me.SelectedProfiles.ContainsFile(asFileKey) = True Then
                Me.ClearResults()
            End If
        End Sub

        Private Sub Files_SectionRemoved(ByVal asFileKey As String, ByVal asSectionKey As String, ByVal aiType As LORDATIX.Profiles.eSectionType)
            For Each oItem In Me.SelectedProfiles
                ' A selection on the removed section is moved to the file's TotalSectionKey so it
                ' still points at an existing section.
                If oItem.FileKey.GetValue = asFileKey AndAlso oItem.SectionKey.GetValue = asSectionKey Then
                    oItem.SectionKey.SetValue(Me.Files(oItem.FileKey.GetValue).Sections.TotalSectionKey)
                    Me.ClearResults()
                ElseIf Me.ExcludeLeaveOuts AndAlso aiType = eSectionType.Ignore Then
                    Me.ClearResults()
                    Exit Sub
                End If
            Next
        End Sub

        Public Sub New(ByVal abUsingMetric As Boolean, ByVal aoFiles As LORDATIX.Profiles.DataFileCollection)
            MyBase.New(abUsingMetric, aoFiles)
            Me.AnalysisType.SetValue(eAnalysisType.RideQuality)

            ' Defaults are set before the properties are added and before the ValueChanged handler
            ' is attached, so this setup never calls ClearResults.
            Me.RQIndex.SetValue(RideQualityIndex.IRI)
            Me.RQInterval.SetValue(RQIntervalType.eRQIntervalType.Full)
            Me.TemplateKey.SetValue("441ECF4C-FDC8-4144-99E0-E738D81DF8CB")
            Me.MapZoomLevel.SetValue(15)

            Me.Properties.Add(Me.TemplateKey)
            Me.Properties.Add(Me.RQIndex)
            Me.Properties.Add(Me.RQInterval)
            Me.Properties.Add(Me._SelectedResultKey)
            Me.Properties.Add(Me._SelectedFixedResultKey)
            Me.Properties.Add(Me._MapZoomLevel)
            Me.Properties.Add(Me.CenterLatitude)
            Me.Properties.Add(Me.CenterLongitude)

            ' The calculators take their initial settings from the AnalysisProperties/RQIndexes
            ' node of the embedded resource.
            Dim loRQIndexes As XmlNode = Me.GetXmlDocument.DocumentElement.SelectSingleNode("AnalysisProperties/RQIndexes")
            Me.AddRQIndexes(loRQIndexes)

            ' Without a file collection no file events are hooked, so only property and calculator
            ' changes clear results.
            If aoFiles Is Nothing = False Then
                AddHandler aoFiles.FileRemoved, AddressOf Me.Files_FileRemoved
                AddHandler aoFiles.FileDataChanged, AddressOf Me.Files_FileDataChanged
                ' The ProfileTypeChanged event is routed to Files_ProfileLocationChanged.
                AddHandler aoFiles.ProfileTypeChanged, AddressOf Me.Files_ProfileLocationChanged
                AddHandler aoFiles.SectionDataChanged, AddressOf Me.Files_SectionDataChanged
                AddHandler aoFiles.SectionTypeChanged, AddressOf Me.Files_SectionTypeChanged
                AddHandler aoFiles.SectionRemoved, AddressOf Me.Files_SectionRemoved
            End If
            AddHandler Me.Properties.ValueChanged, AddressOf Me.Properties_ValueChanged
        End Sub

		Public Overrides Function GetXmlDocument() As System.Xml.XmlDocument
			Dim loAssembly As Assembly = GetType(Analysis).Assembly
			Dim loXmlDoc As New XmlDocument
			' The resource name must match "ZaldaTix.Common." plus Filename.
			Using loStream As Stream = loAssembly.GetManifestResourceStream(String.Format("ZaldaTix.Common.{0}", Me.Filename))
				Using loReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(loStream, New XmlReaderSettings)
					loXmlDoc.Load(loReader)
				End Using
			End Using
			Return loXmlDoc
		End Function

		''' <summary>
		''' Attached to every calculator's ValueChanged in AddRQIndexes, so any calculator setting
		''' change clears all results.
		''' </summary>
		Private Sub RQIndex_ValueChanged()
			Me.ClearResults()
		End Sub

		Public Function AddSelection(ByVal asKey As String) As SelectedProfile
			' Selects the whole file with its default section and applies the current filter
			' template to the new selection.
			Dim lsSectionKey As String = Me.Files(asKey).DefaultSectionKey.GetValue
			Dim loSelection As SelectedProfile = Me.SelectedProfiles.Add(asKey)
			loSelection.SectionKey.SetValue(lsSectionKey)
			Me.ApplyFilterTemplate(loSelection)
			Return loSelection
		End Function

		''' <summary>
		''' Selects one profile of the file, starting on the file's default section.
		''' </summary>
		Public Function AddSelection(ByVal asFileKey As String, ByVal asProfileKey As String) As SelectedProfile
			Dim lsSectionKey As String = Me.Files(asFileKey).DefaultSectionKey.GetValue
			Dim loSelection As SelectedProfile = Me.SelectedProfiles.Add(asFileKey, asProfileKey, lsSectionKey)
			Me.ApplyFilterTemplate(loSelection)
			Return loSelection
		End Function

		''' <summary>
		''' Adds one selection for each profile whose Type equals the given channel type, across all
		''' given files.
		''' </summary>
		Public Sub AddSelection(ByVal aiProfileLocation As LORDATIX.Profiles.eChannelType, ByVal aoFiles As IEnumerable(Of LORDATIX.Profiles.DataFile))
			For Each loFileItem In aoFiles
				For Each loProfileItem In loFileItem.Profiles
					If loProfileItem.Type.GetValue = aiProfileLocation Then
						Me.AddSelection(loFileItem.Key.GetValue, loProfileItem.Key)
					End If
				Next
			Next
		End Sub

		Public Overloads Sub AddSelectionAll(ByVal aoFiles As IEnumerable(Of LORDATIX.Profiles.DataFile))
			For Each loFileItem In aoFiles
				' IRI gets one selection per profile. Every other index gets one whole-file
				' selection per file.
				If Me.RQIndex.GetValue = RideQualityIndex.IRI Then
					For Each loProfileItem In loFileItem.Profiles
						Me.AddSelection(loFileItem.Key.GetValue, loProfileItem.Key)
					Next
				Else
					Me.AddSelection(loFileItem.Key.GetValue)
				End If
			Next
		End Sub

		Public Function Analyze(ByVal aoFiles As DataFileCollection) As Boolean
			' Selections are sorted against the file dictionary before the calculator sees them.
			Me.SelectedProfiles.Sort(Me.Files.AsReadOnlyDictionary)
			Me.CurrentRQIndex.ExcludeLeaveOuts = Me.ExcludeLeaveOuts
			' The calculator's result decides Analyzed. The unit system is pushed afterwards so
			' results are reported in the current units.
			Me.Analyzed = Me.CurrentRQIndex.Analyze(Me.SelectedProfiles, CType(Me.RQInterval.GetValue, RQIntervalType.eRQIntervalType))
			Me.CurrentRQIndex.SetUnitSystem(Me.UsingMetric)
			If Me.Analyzed = True Then
				' The map is centred on the section start of the first selection, in sorted order,
				' whose file has a route. Without routes the centre keeps its previous value.
				If Me.SelectedProfiles.HasRoutes(aoFiles) Then
					For Each loSelectedProfile In Me.SelectedProfiles
						Dim loSelection As ZaldaTix.Common.ExpandedSelection = loSelectedProfile.Expand(Me.Files.AsReadOnlyDictionary)
						If Me.Files(loSelectedProfile.FileKey.GetValue).HasRoute Then
							Me.CenterLatitude.SetValue(loSelection.Section.StartLatitude)
							Me.CenterLongitude.SetValue(loSelection.Section.StartLongitude)
							Exit For
						End If
					Next
				End If
			End If
			Return Me.Analyzed
		End Function

		''' <summary>
		''' Resets the analysed state and result selections, then empties all seven result lists of
		''' every calculator, not only the current one. StateChanged is raised before OnChanged.
		''' </summary>
		Public Sub ClearResults()
			Me.mbAnalyzed = False
			Me.SelectedResultKey.SetValue("")
			Me.SelectedFixedResultKey.SetValue("")
			For Each loItem In Me.moRQIndexes
				loItem.Value.ResultsContinuous.Clear()
				loItem.Value.ResultsFixed1.Clear()
				loItem.Value.ResultsFixed2.Clear()
				loItem.Value.ResultsFixed3.Clear()
				loItem.Value.ResultsFull1.Clear()
				loItem.Value.ResultsFull2.Clear()
				loItem.Value.ResultsFull3.Clear()
			Next
			RaiseEvent StateChanged()
			Me.OnChanged()
		End Sub

		''' <summary>
		''' Dictionary.Add throws on a duplicate key, so callers must clear moRQIndexes before
		''' calling this. Each calculator reads its own settings from aoNode and is hooked so its
		''' changes clear results.
		''' </summary>
		Private Sub AddRQIndexes(ByVal aoNode As XmlNode)
			Me.moRQIndexes.Add(RideQualityIndex.HRI, New RQIndexHRI(Me.Files))
			Me.moRQIndexes.Add(RideQualityIndex.IRI, New RQIndexIRI(Me.Files))
			Me.moRQIndexes.Add(RideQualityIndex.MRI, New RQIndexMRI(Me.Files))
			Me.moRQIndexes.Add(RideQualityIndex.RN, New RQIndexRN(Me.Files))
			Me.moRQIndexes.Add(RideQualityIndex.HRIandIRI, New RQIndexHRIandIRI(Me.Files))
			Me.moRQIndexes.Add(RideQualityIndex.MRIandIRI, New RQIndexMRIandIRI(Me.Files))

			For Each oItem In Me.moRQIndexes.Values
				oItem.Read(aoNode)
				AddHandler oItem.ValueChanged, AddressOf Me.RQIndex_ValueChanged
			Next
		End Sub

        Public Overrides Sub LoadFromFile(ByVal aoNode As XmlNode)
            ' Files below version 2 have their data types converted, for the analysis node and for
            ' each RQIndex node, before any value is loaded.
            If CInt(aoNode.SelectSingleNode("@Version").InnerText) < 2 Then
                LORDATIX.Properties.XMLReader.ConvertDataTypes(aoNode)
                For Each oNode As XmlNode In aoNode.SelectNodes("RQIndexes/RQIndex")
                    LORDATIX.Properties.XMLReader.ConvertDataTypes(oNode)
                Next
            End If
            LORDATIX.Properties.XMLReader.LoadData(Me.Properties, aoNode)
            ' Selections are read against the current file dictionary, so the files must already
            ' be loaded.
            Me.SelectedProfiles.Read(aoNode, Me.Files.AsReadOnlyDictionary)
            Dim loNode As XmlNode = aoNode.SelectSingleNode("RQIndexes")
            ' Handlers are removed from the old calculators before the dictionary is cleared, so
            ' discarded instances no longer call ClearResults.
            For Each item In Me.moRQIndexes.Values
                RemoveHandler item.ValueChanged, AddressOf Me.RQIndex_ValueChanged
            Next
            Me.moRQIndexes.Clear()
            Me.AddRQIndexes(loNode)
        End Sub

        Public Overrides Function LoadFromPV2(ByVal aoNode As System.Xml.XmlNode) As Boolean
            ' Property events are suppressed while importing, so setting RQIndex here does not
            ' clear results.
            Me.Properties.AllowEvents = False
            ' The property with iID 13 picks the index. The following imports copy numbered
            ' properties into that calculator's continuous threshold and segment length; property
            ' 12 is the segment length for all three cases.
            Dim liValue As Integer = CInt(aoNode.SelectSingleNode("Property[@iID=13]/vValue").InnerText)
            Select Case liValue
                Case RideQualityIndex.HRI
                    Me.RQIndex.SetValue(RideQualityIndex.HRI)
                    Zaldatix2Helpers.ImportProperty(aoNode, 17, Me.moRQIndexes(RideQualityIndex.HRI).ContinuousThreshold)
                    Zaldatix2Helpers.ImportProperty(aoNode, 12, Me.moRQIndexes(RideQualityIndex.HRI).ContinuousSegmentLength)
                Case RideQualityIndex.IRI
                    Me.RQIndex.SetValue(RideQualityIndex.IRI)
                    Zaldatix2Helpers.ImportProperty(aoNode, 14, Me.moRQIndexes(RideQualityIndex.IRI).ContinuousThreshold)
                    Zaldatix2Helpers.ImportProperty(aoNode, 12, Me.moRQIndexes(RideQualityIndex.IRI).ContinuousSegmentLength)
                ' The value 3 maps to RN. Any other value leaves the index and its settings
                ' unchanged, and True is still returned.
                Case 3
                    Me.RQIndex.SetValue(RideQualityIndex.RN)
                    Zaldatix2Helpers.ImportProperty(aoNode, 16, Me.moRQIndexes(RideQualityIndex.RN).ContinuousThreshold)
                    Zaldatix2Helpers.ImportProperty(aoNode, 12, Me.moRQIndexes(RideQualityIndex.RN).ContinuousSegmentLength)
                Case Else
            End Select
            Me.Properties.AllowEvents = True
            Return True
        End Function

        Public Overrides Sub LoadFromTemplate(ByVal aTemplate As ZaldaTix.Common.AnalysisTemplate, ByVal aoUnitInfo As ZaldaTix.Common.UnitInformation)
            If Not aTemplate Is Nothing Then
                ' The previous index is kept so selections are dropped only when the template
                ' switches to a different index.
                Dim lePreviousIndex As RideQualityIndex = Me.RQIndex.GetValue
                Dim loNode As XmlNode = aTemplate.AnalysisNode
                LORDATIX.Properties.XMLReader.LoadData(Me.Properties, loNode)
                Me.FilterTemplate.Read(aTemplate.FilterInputs)
                If lePreviousIndex <> Me.RQIndex.GetValue Then
                    Me.SelectedProfiles.Clear()
                End If
                ' Every selection that remains gets the template's filter settings.
                For Each item In Me.SelectedProfiles
                    Call Me.ApplyFilterTemplate(item)
                Next
                loNode = loNode.SelectSingleNode("RQIndexes")
                ' The calculators are rebuilt from the template's RQIndexes node. Their old
                ' handlers are not removed first.
                Me.moRQIndexes.Clear()
                Me.AddRQIndexes(loNode)
                Me.ClearResults()
                Me.SetUnitSystem(aoUnitInfo)
            End If
        End Sub

        Public Overrides Sub Save(ByVal aoNode As XmlNode, ByVal abAsTemplate As Boolean)
            LORDATIX.Properties.XMLWriter.Write(Me.Properties, aoNode)
            ' The filter template is written to the WavelengthFilterInputs sibling under the
            ' parent node, not under aoNode.
            Me.FilterTemplate.Save(aoNode.ParentNode.SelectSingleNode("WavelengthFilterInputs"))
            ' Templates keep settings but no file selections.
            If Not abAsTemplate Then
                Me.SelectedProfiles.Save(aoNode)
            End If
            ' All six calculators are saved into the same RQIndexes child, each tagged with its
            ' own index key.
            Me.moRQIndexes(RideQualityIndex.IRI).Save(aoNode.SelectSingleNode("RQIndexes"), RideQualityIndex.IRI)
            Me.moRQIndexes(RideQualityIndex.HRI).Save(aoNode.SelectSingleNode("RQIndexes"), RideQualityIndex.HRI)
            Me.moRQIndexes(RideQualityIndex.MRI).Save(aoNode.SelectSingleNode("RQIndexes"), RideQualityIndex.MRI)
            Me.moRQIndexes(RideQualityIndex.RN).Save(aoNode.SelectSingleNode("RQIndexes"), RideQualityIndex.RN)
            Me.moRQIndexes(RideQualityIndex.HRIandIRI).Save(aoNode.SelectSingleNode("RQIndexes"), RideQualityIndex.HRIandIRI)
            Me.moRQIndexes(RideQualityIndex.MRIandIRI).Save(aoNode.SelectSingleNode("RQIndexes"), RideQualityIndex.MRIandIRI)
        End Sub

        Public Overrides Sub SetUnitSystem(ByVal aoUnitInfo As ZaldaTix.Common.UnitInformation)
            MyBase.SetUnitSystem(aoUnitInfo)
            ' Every calculator is switched, not only the current one, so switching index later
            ' shows consistent units.
            For Each oItem In Me.moRQIndexes
                oItem.Value.SetUnitSystem(aoUnitInfo.UsingMetric)
            Next
        End Sub

        ''' <summary>
        ''' Upgrades a template's properties node in place to version 3. Newer versions return False
        ''' untouched. A version of exactly 3 also returns False, through Visual Basic's default
        ''' return value. Example: version 1 gets its data types converted, its property 3 retyped,
        ''' and its version set to 3, and True is returned.
        ''' </summary>
        Friend Shared Function UpdateTemplate(ByVal aoPropertiesNode As System.Xml.XmlNode) As Boolean
            Dim liTemplateVersion As Integer = CInt(aoPropertiesNode.SelectSingleNode("@Version").InnerText)
            If liTemplateVersion > 3 Then
                Return False
            ElseIf liTemplateVersion < 3 Then
                If liTemplateVersion < 2 Then
                    LORDATIX.Properties.XMLReader.ConvertDataTypes(aoPropertiesNode)
                    For Each oNode As XmlNode In aoPropertiesNode.SelectNodes("RQIndexes/RQIndex")
                        LORDATIX.Properties.XMLReader.ConvertDataTypes(oNode)
                    Next
                End If
                ' For each RQIndex node, the DataType attribute of the property with ID 3 is
                ' overwritten with "6".
                For Each oNode As XmlNode In aoPropertiesNode.SelectNodes("RQIndexes/RQIndex/Property[@ID=3]/@DataType")
                    oNode.InnerText = "6"
                Next
                aoPropertiesNode.SelectSingleNode("@Version").InnerText = CInt(3).ToString(System.Globalization.CultureInfo.InvariantCulture)
                Return True
            End If
        End Function

		Public Overrides Function Validate() As Boolean
			' lbRet carries through the checks in order. Each later block runs only while it is
			' still True, and each failure adds a validation message.
			Dim lbRet As Boolean
			Dim liRQIntervalType As RQIntervalType.eRQIntervalType = Me.RQInterval.GetValue
			Me.ValidationMessages.Clear()

			' Indexes needing both wheel paths require every selected file to contain both a Left
			' and a Right profile; only the first failing file adds a message. With no selections
			' lbRet stays False and a select-file message is added.
			If Me.CurrentRQIndex.RequiresLeftRight = True Then
				For Each item In Me.SelectedProfiles
					Dim loSelection As ZaldaTix.Common.ExpandedSelection = item.Expand(Me.Files.AsReadOnlyDictionary)
					lbRet = loSelection.File.Profiles.Contains(eChannelType.Left) And loSelection.File.Profiles.Contains(eChannelType.Right)
					If lbRet = False Then
						Me.AddValidationMessage(ZaldaTix.Languages.Strings.ValidationLeftRight)
						Exit For
					End If
				Next
				If Me.SelectedProfiles.Count = 0 Then
					Me.AddValidationMessage(ZaldaTix.Languages.Strings.ValidationSelectFile)
				End If
			Else
				If Me.SelectedProfiles.Count = 0 Then
					Me.AddValidationMessage(ZaldaTix.Languages.Strings.ValidationSelectProfile)
				Else
					lbRet = True
				End If
			End If

			If lbRet = True AndAlso (liRQIntervalType = RQIntervalType.eRQIntervalType.Continuous OrElse liRQIntervalType = RQIntervalType.eRQIntervalType.Fixed) Then
				For Each lsFileKey As String In Me.SelectedProfiles.FileKeys
					' Continuous and Fixed intervals need all selections from one file to share
					' one section. Example: file A selected twice, on sections S1 and S2, gives
					' two distinct keys and fails. Each failing file adds its own message.
					If Me.SelectedProfiles.Where(Function(item As SelectedProfile) item.FileKey.GetValue = lsFileKey).Select(Function(item As SelectedProfile) item.SectionKey.GetValue).Distinct.Count <> 1 Then
						lbRet = False
						Me.AddValidationMessage(ZaldaTix.Languages.Strings.ValidationFileSameSection)
					End If
				Next
			End If

			If lbRet = True AndAlso liRQIntervalType = RQIntervalType.eRQIntervalType.Fixed Then
				' The fixed segment length and the section length are both taken in feet so they
				' compare directly.
				Dim lsngThreshold As Single = Me.CurrentRQIndex.FixedSegmentLength.GetValue(eUnit.Feet)
				For Each oSel As SelectedProfile In Me.SelectedProfiles
					Dim loExp As ExpandedSelection = oSel.Expand(Me.Files.AsReadOnlyDictionary)
					If loExp.Section Is Nothing Then
						lbRet = False
						Me.AddValidationMessage(ZaldaTix.Languages.Strings.ValidationMissingSection)
						Exit For
					Else
						' Section length is sample count times sample interval. Example: indexes 0
						' to 1000 at 0.5 ft give 500 ft, which fails against a 528 ft segment
						' because the section must be strictly longer.
						Dim lsngLength As Single = (loExp.Section.StopIndex - loExp.Section.StartIndex) * loExp.File.SampleInterval.GetValue(eUnit.Feet)
						If lsngLength <= lsngThreshold Then
							lbRet = False
							Me.AddValidationMessage(ZaldaTix.Languages.Strings.BaselengthTooLong)
							Exit For
						End If
					End If
				Next
			End If

			If lbRet = True AndAlso liRQIntervalType = RQIntervalType.eRQIntervalType.Continuous Then
				Dim liNumberOfPoints As Integer
				Dim lsngThreshold As Single = Me.CurrentRQIndex.ContinuousSegmentLength.GetValue(eUnit.Feet)
				For Each oSel As SelectedProfile In Me.SelectedProfiles
					Dim loExp As ExpandedSelection = oSel.Expand(Me.Files.AsReadOnlyDictionary)
					' Continuous mode compares point counts. Example: a 25 ft threshold at 0.25 ft
					' spacing with the 250 filter gives (25 + 0.25) / 0.25 = 101 points, so the
					' section needs more than 101 points. CInt rounds the quotient to the nearest
					' integer.
					liNumberOfPoints = loExp.Section.StopIndex - loExp.Section.StartIndex + 1
					Dim lsngLength As Single
					If oSel.WavelengthFilterInputs.Apply250Filter.GetValue Then
						lsngLength = (lsngThreshold + 0.25F) / loExp.File.SampleInterval.GetValue(eUnit.Feet)
					Else
						lsngLength = lsngThreshold / loExp.File.SampleInterval.GetValue(eUnit.Feet)
					End If
					If liNumberOfPoints <= CInt(lsngLength) Then
						lbRet = False
						Me.AddValidationMessage(ZaldaTix.Languages.Strings.BaselengthTooLong)
						Exit For
					End If
				Next
			End If

			Return lbRet
		End Function

	End Class

End Namespace
