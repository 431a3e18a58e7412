' Runs the APS analysis: it cross-correlates one reference (basis) profile against each comparison
' profile and turns the best correlation offsets into distance offsets that can be written back to
' the data files. Settings live in the base class's property collection, under the IDs of
' eProperty, and the two wavelength filter input sets are held beside them. Selections are mapped
' to concrete profiles at ProfileLocation, and Analyze feeds them through a CrossCorrelationFilter
' into a Results dictionary keyed by comparison file. Changes to analysis-relevant settings,
' filters, files or sections call ClearResults, so stale results are dropped. ApplyOffsets needs a
' successful Analyze first.
Imports LORDATIX.Properties
Imports LORDATIX.Profiles
Imports LORDATIX.Units
Imports ZaldaTix.Languages
Imports System.Xml

Namespace Analyses.APS
    ''' <summary>
    ''' APS analysis state and workflow: it holds the settings and the selections, runs Analyze, and
    ''' applies the offsets it finds.
    ''' </summary>
    Public NotInheritable Class Analysis
        Inherits IAnalysis

#Region " Public Events "

        ''' <summary>
        ''' Raised by ClearResults on every call, including when nothing had been analyzed.
        ''' </summary>
        Public Event StateChanged()

#End Region

#Region " Enums "

        ''' <summary>
        ''' IDs of the entries in the base property collection. The numbering starts at 1 and each
        ''' later member takes the next value, so for example DecimationFactor is 12. The
        ''' constructor registers each ID with its persisted name.
        ''' </summary>
        Private Enum eProperty
            TemplateKey = 1
            MaximumOffset
            SelectedChart
            ProfileLocation
            SelectedResultKey
            SelectedView
            UseDecimation
            UseIntervalAdjustment
            UsePadding
            UseUpsampling
            IntervalAdjustment
            DecimationFactor
        End Enum
#End Region

#Region " Properties "

        ''' <summary>
        ''' Each typed getter below converts this IProperty to its declared type. The type
        ''' registered for that ID in the constructor must therefore match.
        ''' </summary>
        Private ReadOnly Property [Property](ByVal aiID As eProperty) As IProperty
            Get
                Return MyBase.Properties.Item(aiID)
            End Get
        End Property

#End Region

#Region " Public Properties "

#Region " Private Fields "

        ''' <summary>
        ''' True only while ApplyOffsets runs. Files_FileDataChanged reads it so that rewriting file
        ''' distances does not clear the results being applied.
        ''' </summary>
        Private _ApplyingOffsets As Boolean
        ''' <summary>
        ''' Sentinel start values, so the first Math.Min or Math.Max in Analyze takes the filter's
        ''' index. They stay at these extremes if no comparison produced a result.
        ''' </summary>
        Private _BasisMinStartIndex As Integer = Integer.MaxValue
        Private _BasisMaxStopIndex As Integer = Integer.MinValue
        ''' <summary>
        ''' Set only by Analyze on success, and reset by ClearResults and at the start of Analyze.
        ''' </summary>
        Private mbAnalyzed As Boolean

        Private _Filename As String
        Private _BasisFilter As WavelengthFilterInputs
        Private _CompFilter As WavelengthFilterInputs

        Private _ActualSelections As SelectedProfileCollection
        ''' <summary>
        ''' Keyed by the comparison selection's file key. The basis has no entry.
        ''' </summary>
        Private _Results As Dictionary(Of String, Results)

#End Region

#Region " Private Properties "

        Private Property ApplyingOffsets() As Boolean
            Get
                Return _ApplyingOffsets
            End Get
            Set(ByVal Value As Boolean)
                _ApplyingOffsets = Value
            End Set
        End Property

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Smallest basis start index over all comparisons in the last Analyze. It is written only
        ''' by Analyze.
        ''' </summary>
        Public Property BasisMinStartIndex() As Integer
            Get
                Return _BasisMinStartIndex
            End Get
            Private Set(ByVal Value As Integer)
                _BasisMinStartIndex = Value
            End Set
        End Property

        ''' <summary>
        ''' Largest basis stop index over all comparisons in the last Analyze.
        ''' </summary>
        Public Property BasisMaxStopIndex() As Integer
            Get
                Return _BasisMaxStopIndex
            End Get
            Private Set(ByVal Value As Integer)
                _BasisMaxStopIndex = Value
            End Set
        End Property

        Public ReadOnly Property Analyzed() As Boolean
            Get
                Return mbAnalyzed
            End Get
        End Property

        Public Overrides ReadOnly Property TemplateKey() As TGString
            Get
                Return [Property](eProperty.TemplateKey)
            End Get
        End Property

        Public Overrides ReadOnly Property Filename() As String
            Get
                Return _Filename
            End Get
        End Property

        Public ReadOnly Property SelectedChart() As ChartType
            Get
                Return [Property](eProperty.SelectedChart)
            End Get
        End Property

        Public ReadOnly Property ProfileLocation() As ProfileLocation
            Get
                Return [Property](eProperty.ProfileLocation)
            End Get
        End Property

        Public ReadOnly Property SelectedResultKey() As TGString
            Get
                Return [Property](eProperty.SelectedResultKey)
            End Get
        End Property

        Public ReadOnly Property SelectedView() As ViewType
            Get
                Return [Property](eProperty.SelectedView)
            End Get
        End Property

        Public ReadOnly Property UseDecimation() As LORDATIX.Properties.TGBoolean
            Get
                Return [Property](eProperty.UseDecimation)
            End Get
        End Property
        Public ReadOnly Property UseIntervalAdjustment() As LORDATIX.Properties.TGBoolean
            Get
                Return [Property](eProperty.UseIntervalAdjustment)
            End Get
        End Property
        Public ReadOnly Property UsePadding() As LORDATIX.Properties.TGBoolean
            Get
                Return [Property](eProperty.UsePadding)
            End Get
        End Property
        Public ReadOnly Property UseUpsampling() As LORDATIX.Properties.TGBoolean
            Get
                Return [Property](eProperty.UseUpsampling)
            End Get
        End Property

        Public ReadOnly Property IntervalAdjustment() As LORDATIX.Properties.TGSingle
            Get
                Return [Property](eProperty.IntervalAdjustment)
            End Get
        End Property
        Public ReadOnly Property DecimationFactor() As LORDATIX.Properties.TGInt32
            Get
                Return [Property](eProperty.DecimationFactor)
            End Get
        End Property
        Public ReadOnly Property MaximumOffset() As LORDATIX.Properties.TGSingle
            Get
                Return [Property](eProperty.MaximumOffset)
            End Get
        End Property

        Public ReadOnly Property BasisFilter() As WavelengthFilterInputs
            Get
                Return _BasisFilter
            End Get
        End Property
        Public ReadOnly Property CompFilter() As WavelengthFilterInputs
            Get
                Return _CompFilter
            End Get
        End Property

        Public ReadOnly Property ActualSelections() As SelectedProfileCollection
            Get
                Return _ActualSelections
            End Get
        End Property

        Public ReadOnly Property Results() As Dictionary(Of String, Results)
            Get
                Return _Results
            End Get
        End Property

#End Region

#End Region

#Region " Public Methods "

#Region " Event Handling Methods "

        ''' <summary>
        ''' Any change to the basis filter invalidates both the template link and the results.
        ''' </summary>
        Private Sub moBasisFilter_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            MyBase.ClearTemplate()
            ClearResults()
        End Sub

        Private Sub moCompFilter_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            MyBase.ClearTemplate()
            ClearResults()
        End Sub

        ''' <summary>
        ''' Only settings that alter the correlation clear the template and the results.
        ''' TemplateKey, SelectedChart, SelectedResultKey and SelectedView are display or
        ''' bookkeeping values and leave results intact.
        ''' </summary>
        Private Sub Properties_ValueChanged(ByVal aiID As Integer)

            Dim lbClearResults As Boolean
            Select Case CType(aiID, eProperty)
                Case eProperty.DecimationFactor, eProperty.IntervalAdjustment, eProperty.MaximumOffset, eProperty.ProfileLocation, eProperty.UseDecimation, eProperty.UseIntervalAdjustment, eProperty.UsePadding, eProperty.UseUpsampling
                    lbClearResults = True
            End Select
            If lbClearResults Then
                MyBase.ClearTemplate()
                ClearResults()
            End If
        End Sub

        ''' <summary>
        ''' Drops every selection of the removed file. Results are cleared only if one existed.
        ''' </summary>
        Private Sub Files_FileRemoved(ByVal asFileKey As String, ByVal asName As String)
            If MyBase.SelectedProfiles.ContainsFile(asFileKey) Then
                MyBase.SelectedProfiles.RemoveByFile(asFileKey)
                ClearResults()
            End If
        End Sub

        Private Sub Files_FileDataChanged(ByVal asFileKey As String)
            ' ApplyOffsets changes file distance data, which reaches this handler. The flag keeps
            ' those changes from discarding the results while they are still being applied.
            If Me.ApplyingOffsets Then Exit Sub

            If MyBase.SelectedProfiles.ContainsFile(asFileKey) Then
                ClearResults()
            End If
        End Sub

        ''' <summary>
        ''' Clears only when the changed section is the exact file and section pair of some
        ''' selection.
        ''' </summary>
        Private Sub Files_SectionDataChanged(ByVal asFileKey As String, ByVal asSectionKey As String)
            If MyBase.SelectedProfiles.Any(Function(item As SelectedProfile) item.FileKey.GetValue = asFileKey AndAlso item.SectionKey.GetValue = asSectionKey) Then
                ClearResults()
            End If
        End Sub

        ''' <summary>
        ''' Selections on a removed section are not deleted. They fall back to the file's total
        ''' section key and stay selected, and results are cleared once if any selection was
        ''' redirected.
        ''' </summary>
        Private Sub Files_SectionRemoved(ByVal asFileKey As String, ByVal asSectionKey As String, ByVal aiType As eSectionType)

            Dim lbClear As Boolean
            For Each loSelection As SelectedProfile In MyBase.SelectedProfiles
                If loSelection.FileKey.GetValue = asFileKey AndAlso loSelection.SectionKey.GetValue = asSectionKey Then
                    loSelection.SectionKey.SetValue(MyBase.Files.Item(loSelection.FileKey.GetValue).Sections.TotalSectionKey)
                    lbClear = True
                End If
            Next
            If lbClear Then
                ClearResults()
            End If
        End Sub

#End Region

#Region " Construction "

        ''' <summary>
        ''' Registers the properties, sets their defaults, creates the collections and filters, then
        ''' subscribes to file, property and filter events.
        ''' </summary>
        Public Sub New(ByVal abUsingMetric As Boolean, ByVal aoFiles As DataFileCollection)
            MyBase.New(abUsingMetric, aoFiles)

            ' The Filename set here also names the embedded resource that GetXmlDocument loads.
            MyBase.AnalysisType.SetValue(eAnalysisType.APS)
            _Filename = "AnalysisAPS.xml"

            MyBase.Properties.Add(eProperty.TemplateKey, "TemplateKey", eDataType.DTString)
            MyBase.Properties.Add(eProperty.MaximumOffset, "MaximumOffset", eDataType.DTSingle)
            MyBase.Properties.Add(New ChartType(eProperty.SelectedChart))
            MyBase.Properties.Add(New ProfileLocation(eProperty.ProfileLocation))
            MyBase.Properties.Add(eProperty.SelectedResultKey, "SelectedResultKey", eDataType.DTString)
            MyBase.Properties.Add(New ViewType(eProperty.SelectedView))

            MyBase.Properties.Add(eProperty.DecimationFactor, "DecimationFactor", eDataType.DTInt32)
            MyBase.Properties.Add(eProperty.IntervalAdjustment, "IntervalAdjustment", eDataType.DTSingle)
            MyBase.Properties.Add(eProperty.UseIntervalAdjustment, "UseIntervalAdjustment", eDataType.DTBoolean)
            MyBase.Properties.Add(eProperty.UsePadding, "UsePadding", eDataType.DTBoolean)
            MyBase.Properties.Add(eProperty.UseUpsampling, "UseUpsampling", eDataType.DTBoolean)
            MyBase.Properties.Add(eProperty.UseDecimation, "UseDecimation", eDataType.DTBoolean)


            ' Defaults are assigned while AllowEvents is off, and the handler that clears results
            ' is attached only later at the AddHandler below. Setting the defaults therefore does
            ' not clear the template or results.
            MyBase.Properties.AllowEvents = False

            ProfileLocation.SetValue(eChannelType.Left)
            SelectedView.SetValue(ViewType.eViewType.Inputs)
            ' MaximumOffset is kept in feet (meters for metric). Validate checks its
            ' upper bound in feet.
            MaximumOffset.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
            MaximumOffset.SetValue(5.0F)
            DecimationFactor.SetValue(10)
            IntervalAdjustment.SetValue(1.0F)

            MyBase.Properties.AllowEvents = True

            ' Uses the unit system chosen when the base class was constructed.
            _ActualSelections = New SelectedProfileCollection(MyBase.UsingMetric)

            _Results = New Dictionary(Of String, Results)

            ' With no file collection, file and section changes never reach this analysis.
            If aoFiles Is Nothing = False Then
                AddHandler aoFiles.FileRemoved, AddressOf Files_FileRemoved
                AddHandler aoFiles.FileDataChanged, AddressOf Files_FileDataChanged
                AddHandler aoFiles.SectionDataChanged, AddressOf Files_SectionDataChanged
                AddHandler aoFiles.SectionRemoved, AddressOf Files_SectionRemoved
            End If

            AddHandler MyBase.Properties.ValueChanged, AddressOf Properties_ValueChanged

            ' The filters are created after the property handlers are attached. Their ValueChanged
            ' events clear the template and results just as analysis settings do.
            _BasisFilter = New WavelengthFilterInputs
            AddHandler BasisFilter.ValueChanged, AddressOf moBasisFilter_ValueChanged

            _CompFilter = New WavelengthFilterInputs
            AddHandler CompFilter.ValueChanged, AddressOf moCompFilter_ValueChanged
        End Sub

#End Region

#Region " Load File/Template "

        ''' <summary>
        ''' Builds an XmlDocument from the embedded template resource that belongs to this analysis
        ''' type.
        ''' </summary>
        Public Overrides Function GetXmlDocument() As XmlDocument

            Dim loAssembly As Reflection.Assembly
            Dim loXmlDocument As XmlDocument

            loAssembly = GetType(Analysis).Assembly
            loXmlDocument = New XmlDocument
            ' The resource name is "ZaldaTix.Common." plus Filename. If no such resource exists, the
            ' stream is Nothing and XmlReader.Create throws.
            Using loStream As System.IO.Stream = loAssembly.GetManifestResourceStream(String.Format("ZaldaTix.Common.{0}", Me.Filename))
                Using loReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(loStream, New XmlReaderSettings())
                    loXmlDocument.Load(loReader)
                End Using
            End Using

            Return loXmlDocument
        End Function

#End Region

#Region " Selection Methods "

        ''' <summary>
        ''' Adds a selection for the file and points it at that file's default section. The file key
        ''' must exist in Files, or the indexer lookup fails.
        ''' </summary>
        Public Sub AddSelection(ByVal asFileKey As String)
            Dim loSelection As SelectedProfile

            loSelection = MyBase.SelectedProfiles.Add(asFileKey)
            loSelection.SectionKey.SetValue(MyBase.Files(loSelection.FileKey.GetValue).DefaultSectionKey.GetValue)
        End Sub

        ''' <summary>
        ''' Selects each file in turn, with the default-section rule of AddSelection.
        ''' </summary>
        Public Sub AddSelectionAll(ByVal aoFiles As IEnumerable(Of DataFile))

            For Each loFile As DataFile In aoFiles
                AddSelection(loFile.Key.GetValue)
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds ActualSelections from SelectedProfiles by resolving each file to its profile at
        ''' the current ProfileLocation. Files without a profile at that location are skipped
        ''' without a message. The reference flag is copied only when it is True, and the section
        ''' key is copied as is.
        ''' </summary>
        Private Sub UpdateActualSelections()

            Dim loProfile As Profile
            Dim loSelection As SelectedProfile

            ActualSelections.Clear()

            For Each loPSelect As SelectedProfile In MyBase.SelectedProfiles
                loProfile = Files.Item(loPSelect.FileKey.GetValue).Profiles.ItemByType(ProfileLocation.GetValue)
                If loProfile Is Nothing = False Then
                    loSelection = ActualSelections.Add(loPSelect.FileKey.GetValue, loProfile.Key)
                    loSelection.SectionKey.SetValue(loPSelect.SectionKey.GetValue)
                    If loPSelect.IsReference.GetValue = True Then
                        loSelection.IsReference.SetValue(True)
                    End If
                End If
            Next
        End Sub

#End Region

#Region " Calculation Methods "

        ''' <summary>
        ''' Returns True only if every comparison correlated. Any single filter failure clears all
        ''' results, stops at that comparison and leaves Analyzed False.
        ''' </summary>
        Public Function Analyze() As Boolean

            Dim loFilter As CrossCorrelationFilter
            Dim lbRtn As Boolean
            Dim loEvent As FortranEvent
            Dim loResults As Results
            Dim loExComp As ExpandedSelection
            Dim loBasis As SelectedProfile = Nothing
            Dim loExBasis As ExpandedSelection = Nothing
            Dim lrDistanceDifference As Double

            loFilter = New CrossCorrelationFilter
            lbRtn = True
            loEvent = Nothing

            'Reset Analysis/Filter

            Me.mbAnalyzed = False
            ' Starts from a clean state so results from an earlier run cannot mix with this run.
            Me.Results.Clear()
            Me.BasisMinStartIndex = Integer.MaxValue
            Me.BasisMaxStopIndex = Integer.MinValue

            ' Sorts the user's selections before the actual selections are rebuilt from them, so
            ' ActualSelections follows the sorted order.
            MyBase.SelectedProfiles.Sort(MyBase.Files.AsReadOnlyDictionary)
            Me.UpdateActualSelections()

            'Set basis filter and get/expand basis
            For Each loSelect As SelectedProfile In ActualSelections
                ' Reference selections get the basis filter and become loBasis. If more than one
                ' selection is marked as reference, the last one in order wins. Every other
                ' selection gets the comparison filter.
                If loSelect.IsReference.GetValue = True Then

                    loSelect.WavelengthFilterInputs.CopyFrom(BasisFilter)
                    loBasis = loSelect
                    loExBasis = loBasis.Expand(MyBase.Files.AsReadOnlyDictionary)
                Else
                    loSelect.WavelengthFilterInputs.CopyFrom(CompFilter)
                End If
            Next

            'Set other filter properties
            loFilter.CalledByAPS = True
            loFilter.DecimationFactor = Me.DecimationFactor.GetValue
            ' The filter is always given the offset window in feet, whatever unit MaximumOffset is
            ' displayed in.
            loFilter.MaxScanOffset = Me.MaximumOffset.GetValue(eUnit.Feet)
            loFilter.MaxAdjustment = Me.IntervalAdjustment.GetValue
            loFilter.AdjustSampleInterval = Me.UseIntervalAdjustment.GetValue
            loFilter.UseDecimation = Me.UseDecimation.GetValue
            loFilter.UsePadding = Me.UsePadding.GetValue
            loFilter.UseUpsampling = Me.UseUpsampling.GetValue

            'Return the filtered Profiles
            loFilter.ReturnFilteredProfiles = eLORDATIXYesNo.eLORDATIXYes

            For Each loCompSelection As SelectedProfile In ActualSelections
                ' Each non-reference selection is correlated against the same basis, with the
                ' filter object reused between comparisons.
                If loCompSelection.IsReference.GetValue = False Then
                    If loFilter.RunFilter(loBasis, loCompSelection, loEvent, Me.Files.AsReadOnlyDictionary) Then
                        loExComp = loCompSelection.Expand(MyBase.Files.AsReadOnlyDictionary)

                        loResults = New Results(MyBase.UsingMetric)

                        ' Values that came from the filter in feet are stored with eUnit.Feet. The
                        ' Results object then converts them to its own unit system.
                        loResults.CorrelationOffsets.SetValues(loFilter.CorrelationOffsets, eUnit.Feet)
                        loResults.CorrelationValues.SetValues(loFilter.CorrelationValues)
                        loResults.CompStartIndex.SetValue(loFilter.CompStartIndex)
                        loResults.CompStopIndex.SetValue(loFilter.CompStopIndex)
                        loResults.BasisFilteredStartIndex.SetValue(loFilter.BasisFilteredStartIndex)
                        loResults.BasisFilteredStopIndex.SetValue(loFilter.BasisFilteredStopIndex)
                        loResults.CompFilteredStartIndex.SetValue(loFilter.CompFilteredStartIndex)
                        loResults.CompFilteredStopIndex.SetValue(loFilter.CompFilteredStopIndex)
                        loResults.FilteredBasisCropped.SetValues(loFilter.BasisFiltered, eUnit.Feet)
                        loResults.FilteredComparisonCropped.SetValues(loFilter.ComparisonFiltered, eUnit.Feet)
                        loResults.MaxCorrelationValue.SetValue(loFilter.MaximumCorrelationValue)
                        loResults.AdjustedInterval.SetValue(loFilter.AdjustedInterval, eUnit.Feet)
                        loResults.RelativeOffset.SetValue(loFilter.MaximumCorrelationOffset, eUnit.Feet)

                        ' Absolute offset = distance at the basis section start + best correlation
                        ' offset. Example: basis section starts at 100 ft and the best offset is
                        ' 2.5 ft, giving 102.5 ft.
                        lrDistanceDifference = loExBasis.File.Distance.GetValue(loExBasis.Section.StartIndex, eUnit.Feet)
                        loResults.AbsoluteOffset.SetValue(lrDistanceDifference + loFilter.MaximumCorrelationOffset, eUnit.Feet)

                        ' Difference offset = best offset + (basis section start − comparison
                        ' section start). Continuing the example with the comparison section
                        ' starting at 96 ft: 2.5 + (100 − 96) = 6.5 ft.
                        lrDistanceDifference -= loExComp.File.Distance.GetValue(loExComp.Section.StartIndex, eUnit.Feet)
                        loResults.DifferenceOffset.SetValue(loFilter.MaximumCorrelationOffset + lrDistanceDifference, eUnit.Feet)
                        Me.Results.Add(loCompSelection.FileKey.GetValue, loResults)
                        ' These two indexes widen across comparisons to the union of the basis
                        ' ranges the filter used.
                        Me.BasisMinStartIndex = Math.Min(Me.BasisMinStartIndex, loFilter.BasisStartIndex)
                        Me.BasisMaxStopIndex = Math.Max(Me.BasisMaxStopIndex, loFilter.BasisStopIndex)
                    Else
                        lbRtn = False

                        Me.Results.Clear()

                        Exit For
                    End If
                End If
            Next

            ' A stale or empty SelectedResultKey is replaced by the first result key, so the
            ' selected result always names an existing comparison after success.
            If lbRtn AndAlso Me.Results.ContainsKey(Me.SelectedResultKey.GetValue) = False Then
                Me.SelectedResultKey.SetValue(Me.Results.First.Key)
            End If
            Me.mbAnalyzed = lbRtn
            Return Me.mbAnalyzed

        End Function


#End Region

#Region " Apply DistOffsets "

        ''' <summary>
        ''' Writes each comparison file's absolute offset into that file's DistanceOffset and
        ''' rebuilds its distance and milepost arrays. A history entry records the old value and the
        ''' new value.
        ''' </summary>
        Public Sub ApplyOffsets()
            Dim loFile As DataFile

            Dim leUnit As LORDATIX.Units.eUnit

            Me.ApplyingOffsets = True
            Try

            ' The history text is formatted in MaximumOffset's current unit, so it matches the
            ' unit system the user sees.
            leUnit = Me.MaximumOffset.Unit.ID

            For Each loSelect As SelectedProfile In MyBase.SelectedProfiles
                If loSelect.IsReference.GetValue() = False Then
                    loFile = MyBase.Files.Item(loSelect.FileKey.GetValue)
                    ' The history entry is added before the offset itself is changed, so the
                    ' "from" value is the file's current DistanceOffset.
                    loFile.AddHistoryItem(Strings.DistanceOffset & Strings.HistoryChangedFrom & loFile.DistanceOffset.ToString(leUnit) & Strings.HistoryTo & Me.Results.Item(loSelect.Key).AbsoluteOffset.ToString(leUnit) & UnitConversion.Units.Item(leUnit).ToString(UnitFormat.ShortNameNone))
                    Dim loR As Results = Nothing
                    If Me.Results.TryGetValue(loSelect.Key, loR) Then
                        ' Ready is held False while the offset and the derived arrays are rebuilt,
                        ' and set True again once they are consistent.
                        loFile.Ready = False
                        ' The value keeps the unit it was stored in, because the unit ID is passed
                        ' along with it.
                        loFile.DistanceOffset.SetValue(CSng(loR.AbsoluteOffset.GetValue), loR.AbsoluteOffset.Unit.ID)
                        loFile.CreateDistanceArray()
                        loFile.CreateMilepostArray()
                        loFile.Ready = True
                    End If
                End If
            Next

            Finally
                ' Reset inside Finally, so an exception during the loop cannot leave file data
                ' events ignored for good.
                Me.ApplyingOffsets = False
            End Try
        End Sub

#End Region

#Region " Clear Methods "

        ''' <summary>
        ''' Invalidates the analysis and notifies listeners. Event order is StateChanged first, then
        ''' the base OnChanged.
        ''' </summary>
        Public Sub ClearResults()
            If Me.Analyzed Then
                Me.mbAnalyzed = False

                ' The view is forced back to Inputs only when results had existed, since other
                ' views show result data.
                If Me.SelectedView.GetValue <> ViewType.eViewType.Inputs Then
                    Me.SelectedView.SetValue(ViewType.eViewType.Inputs)
                End If
            End If
            ' Runs even when nothing was analyzed. The next Analyze rebuilds it from
            ' SelectedProfiles.
            Me.ActualSelections.Clear()

            RaiseEvent StateChanged()
            MyBase.OnChanged()
        End Sub
#End Region

#End Region

#Region " Load APSTemplate "

        ''' <summary>
        ''' Restores properties, selections and both filters from a saved node. Results are not
        ''' persisted, so the view is reset to Inputs.
        ''' </summary>
        Public Overrides Sub LoadFromFile(aoNode As XmlNode)
            LORDATIX.Properties.XMLReader.LoadData(Properties, aoNode)

            ' Selections are read against the current Files, so the files must be loaded before
            ' this call.
            SelectedProfiles.Read(aoNode, Files.AsReadOnlyDictionary)
            BasisFilter.Read(aoNode.SelectSingleNode("BasisFilter"))
            CompFilter.Read(aoNode.SelectSingleNode("CompFilter"))

            If Me.SelectedView.GetValue <> ViewType.eViewType.Inputs Then
                Me.SelectedView.SetValue(ViewType.eViewType.Inputs)
            End If

        End Sub
        ''' <summary>
        ''' Always reports success and reads nothing from the node.
        ''' </summary>
        Public Overrides Function LoadFromPV2(aoNode As XmlNode) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Loads settings and filters from a template but keeps the current selections. It then
        ''' clears results and applies the caller's unit system. A Nothing template leaves
        ''' everything unchanged.
        ''' </summary>
        Public Overrides Sub LoadFromTemplate(ByVal aTemplate As AnalysisTemplate, ByVal aoUnitInfo As UnitInformation)

            If aTemplate Is Nothing Then Exit Sub

            LORDATIX.Properties.XMLReader.LoadData(Me.Properties, aTemplate.AnalysisNode)
            BasisFilter.Read(aTemplate.AnalysisNode.SelectSingleNode("BasisFilter"))
            CompFilter.Read(aTemplate.AnalysisNode.SelectSingleNode("CompFilter"))

            If Me.SelectedView.GetValue <> ViewType.eViewType.Inputs Then
                Me.SelectedView.SetValue(ViewType.eViewType.Inputs)
            End If

            Me.ClearResults()
            Me.SetUnitSystem(aoUnitInfo)

        End Sub

        ''' <summary>
        ''' Writes properties and both filters. The filter nodes must already exist under aoNode,
        ''' because they are fetched with SelectSingleNode and not created. Selections are saved
        ''' only for full files, which matches LoadFromTemplate not reading them.
        ''' </summary>
        Public Overrides Sub Save(ByVal aoNode As XmlNode, ByVal abAsTemplate As Boolean)
            LORDATIX.Properties.XMLWriter.Write(MyBase.Properties, aoNode)

            Me.BasisFilter.Save(aoNode.SelectSingleNode("BasisFilter"))
            Me.CompFilter.Save(aoNode.SelectSingleNode("CompFilter"))
            If abAsTemplate = False Then
                SelectedProfiles.Save(aoNode)
            End If
        End Sub
        ''' <summary>
        ''' Switches the base, both filters and any existing results to the same unit system, so
        ''' displayed values stay consistent.
        ''' </summary>
        Public Overrides Sub SetUnitSystem(ByVal aoUnitInfo As UnitInformation)
            MyBase.SetUnitSystem(aoUnitInfo)

            Me.BasisFilter.SetUnits(aoUnitInfo.UsingMetric)
            Me.CompFilter.SetUnits(aoUnitInfo.UsingMetric)
            For Each loResult As Results In Me.Results.Values
                loResult.SetUnitSystem(aoUnitInfo.UsingMetric)
            Next
        End Sub

#End Region

#Region " Validation "


        ''' <summary>
        ''' Rebuilds ValidationMessages and returns True only when a basis and a comparison are both
        ''' selected, the filters pass, and each enabled numeric setting is in range. As in Analyze,
        ''' it copies the basis and comparison filters into the selections.
        ''' </summary>
        Public Overrides Function Validate() As Boolean

            Dim lbBasisSet As Boolean
            Dim lbCompSet As Boolean
            Dim lbFiltersValid As Boolean

            ValidationMessages.Clear()
            For Each loProfileSelection As SelectedProfile In SelectedProfiles
                ' The first file lacking a profile at ProfileLocation ends validation at once with
                ' one message. No other checks run then.
                If Files.Item(loProfileSelection.FileKey.GetValue).Profiles.Contains(ProfileLocation.GetValue) = False Then
                    AddValidationMessage(String.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.APSValidationMissingProfileLocation, ProfileLocation.ToString))
                    Return False
                End If
                If loProfileSelection.IsReference.GetValue = True Then
                    lbBasisSet = True
                    loProfileSelection.WavelengthFilterInputs.CopyFrom(BasisFilter)
                Else
                    lbCompSet = True
                    loProfileSelection.WavelengthFilterInputs.CopyFrom(CompFilter)
                End If
            Next

            If lbBasisSet = False Then
                AddValidationMessage(Strings.CCVSelectBasis)
            End If

            If lbCompSet = False Then
                AddValidationMessage(Strings.CCVSelectComparison)
            End If

            ' lbFiltersValid starts False and becomes True only through this call. A missing basis
            ' or comparison therefore always fails, even if every range check passes.
            If lbBasisSet AndAlso lbCompSet Then

                lbFiltersValid = ValidateSelectionsFilters()
            End If

            ' The lower bound is checked in the displayed unit, where the sign is the same in
            ' either unit. The upper bound is checked in feet: 20 ft, about 6.1 m when metric.
            If MaximumOffset.GetValue < 0.0! OrElse MaximumOffset.GetValue(eUnit.Feet) > 20.0! Then
                lbFiltersValid = False
                AddValidationMessage(Strings.CCVMaxOffset)
            End If

            If UseDecimation.GetValue = True Then
                ' Decimation is checked only when it is enabled: factors 1 to 100 inclusive pass.
                If DecimationFactor.GetValue < 1 OrElse DecimationFactor.GetValue > 100 Then
                    lbFiltersValid = False
                    AddValidationMessage(Strings.CCVDecimation)
                End If
            End If

            If UseIntervalAdjustment.GetValue = True Then
                ' Interval adjustment is checked only when it is enabled, and must lie in 0 to 1
                ' inclusive.
                If IntervalAdjustment.GetValue < 0.0! OrElse IntervalAdjustment.GetValue > 1.0! Then
                    lbFiltersValid = False
                    AddValidationMessage(Strings.CCVIntervalAdjustment)
                End If
            End If

            Return lbFiltersValid

        End Function
#End Region


    End Class

    ''' <summary>
    ''' An integer property that stores the selected chart as an eChartType value, under the
    ''' property ID supplied by the analysis.
    ''' </summary>
    Public NotInheritable Class ChartType
        Inherits LORDATIX.Properties.TGInt32

        Public Enum eChartType
            None = 0
            Shifted = 1
            Correlation = 2
            Filtered = 3
        End Enum

        Public Sub New(ByVal aiID As Integer)

            Me.ID = aiID
            Me.DataType = LORDATIX.Properties.eDataType.DTInheritedInt32
            Me.moReady.Push(True)
        End Sub

        Public Function GetValue() As eChartType
            ' The stored integer is cast without a range check, so any integer read back comes out
            ' as an eChartType value.
            Return CType(Me.miValue, eChartType)
        End Function

        Public Sub SetValue(ByVal Value As eChartType)
            Me.miValue = CInt(Value)
        End Sub

        Public Overloads Function ToString() As String
            Return ToString(GetValue)
        End Function

        ''' <summary>
        ''' Returns the localized chart label. None and any value outside the enum give an empty
        ''' string.
        ''' </summary>
        Public Shared Overloads Function ToString(ByVal Value As eChartType) As String
            Select Case Value
                Case eChartType.None
                    Return ""
                Case eChartType.Correlation
                    Return Strings.CCChartCorrelation
                Case eChartType.Filtered
                    Return Strings.CCChartFiltered
                Case eChartType.Shifted
                    Return Strings.CCChartShifted
                Case Else
                    Return ""
            End Select
        End Function

    End Class

End Namespace
