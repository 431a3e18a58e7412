' Configures, validates and runs a profiler certification analysis over the data files chosen in
' SelectedProfiles. It compares Left and Right channel profiles by cross-correlation, and it fills
' four Result sets: accuracy, which pits one reference against each run, and repeatability, which
' compares every pair of runs. Setting changes, filter edits and file events all funnel into
' ClearResults, so stale results are dropped and listeners are told through StateChanged and
' OnChanged. Within this class only ValidateSelections sets the Selected flag of each Result, and
' Analyze only processes Result sets whose flag is set, so Validate is expected to run before
' Analyze. AnalyzePair stores one ComparisonStats per pair, and CreateStats reduces them to
' summary figures against the minimum percent levels.
Imports ZaldaTix.Common.CCV
Imports ZaldaTix.Common.CSV
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Linq
Imports System.Reflection
Imports System.Xml
Imports LORDATIX
Imports LORDATIX.Collections
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports LORDATIX.Properties
Imports LORDATIX.Units

Namespace Analyses.PC

    ''' <summary>
    ''' Sealed analysis type; its settings live in the base Properties collection and are keyed by
    ''' the eProperty values below.
    ''' </summary>
    Public NotInheritable Class Analysis
        Inherits IAnalysis

#Region "Events"

        ''' <summary>
        ''' Raised by ClearResults and whenever a minimum percent level is changed, so a view can
        ''' refresh its pass/fail display.
        ''' </summary>
        Public Event StateChanged()

#End Region

#Region "Enumerations"

        ''' <summary>
        ''' Keys under which the constructor registers each setting and the IDs that
        ''' Properties_ValueChanged switches on. LoadFromPV2 reads an older XML layout whose
        ''' property IDs use a separate numbering.
        ''' </summary>
        Friend Enum eProperty
            TemplateKey = 1
            MaximumOffset
            MinRepeatability
            MinAccuracy
            UsePadding
            UseUpsampling
            SelectedView
            UseDecimation
            UseIntervalAdjustment
            IntervalAdjustment
            DecimationFactor
        End Enum

#End Region

#Region "Fields"

        ''' <summary>
        ''' Set once in the constructor; GetXmlDocument builds the embedded resource name from it.
        ''' </summary>
        Private _Filename As String
        ''' <summary>
        ''' Backing field for Analyzed; Analyze also returns it directly.
        ''' </summary>
        Private mbAnalyzed As Boolean
        Private Const kboolCalledByAPS As Boolean = False ' Hard-coded false since PCM does not use Auto Pass/Fail

#End Region

#Region "Properties"

        ''' <summary>
        ''' Looks up a registered setting by its eProperty key. The typed accessors below return
        ''' this IProperty as their declared type, so each key must have been added in the
        ''' constructor with the matching data type.
        ''' </summary>
        Friend Default ReadOnly Property Item(aiID As eProperty) As IProperty
            Get
                Return MyBase.Properties(aiID)
            End Get
        End Property

        Public Overrides ReadOnly Property TemplateKey As TGString
            Get
                Return Me(eProperty.TemplateKey)
            End Get
        End Property

        Public Overrides ReadOnly Property Filename As String
            Get
                Return _Filename
            End Get
        End Property

        ''' <summary>
        ''' Largest scan offset handed to the correlation filter; AnalyzePair and Validate read it
        ''' converted to feet whatever unit it is shown in.
        ''' </summary>
        Public ReadOnly Property MaximumOffset As TGSingle
            Get
                Return Me(eProperty.MaximumOffset)
            End Get
        End Property

        ''' <summary>
        ''' Percent level that each repeatability correlation must reach to count as passing, and
        ''' that the rounded mean must reach for the set to pass.
        ''' </summary>
        Public ReadOnly Property MinRepeatability As TGSingle
            Get
                Return Me(eProperty.MinRepeatability)
            End Get
        End Property

        ''' <summary>
        ''' Percent level used by CreateStats for both accuracy Result sets, in the same way as
        ''' MinRepeatability.
        ''' </summary>
        Public ReadOnly Property MinAccuracy As TGSingle
            Get
                Return Me(eProperty.MinAccuracy)
            End Get
        End Property

        ''' <summary>
        ''' Passed straight to CrossCorrelationFilter.UsePadding for every pair; changing it clears
        ''' results.
        ''' </summary>
        Public ReadOnly Property UsePadding As TGBoolean
            Get
                Return Me(eProperty.UsePadding)
            End Get
        End Property

        ''' <summary>
        ''' Passed straight to CrossCorrelationFilter.UseUpsampling for every pair; changing it
        ''' clears results.
        ''' </summary>
        Public ReadOnly Property UseUpsampling As TGBoolean
            Get
                Return Me(eProperty.UseUpsampling)
            End Get
        End Property

        ''' <summary>
        ''' Which tab is shown. Loading, template loading and ClearResults force it back to Inputs,
        ''' and changing it never clears results.
        ''' </summary>
        Public ReadOnly Property SelectedView As ViewType
            Get
                Return Me(eProperty.SelectedView)
            End Get
        End Property

        ''' <summary>
        ''' Only gates the 1 to 100 range check in Validate; AnalyzePair hands DecimationFactor to
        ''' the filter whether this is set or not.
        ''' </summary>
        Public ReadOnly Property UseDecimation As TGBoolean
            Get
                Return Me(eProperty.UseDecimation)
            End Get
        End Property

        ''' <summary>
        ''' Gates the 0 to 1 range check on IntervalAdjustment and tells the filter whether to
        ''' adjust the sample interval.
        ''' </summary>
        Public ReadOnly Property UseIntervalAdjustment As TGBoolean
            Get
                Return Me(eProperty.UseIntervalAdjustment)
            End Get
        End Property

        ''' <summary>
        ''' Upper limit of sample interval adjustment given to the filter as MaxAdjustment.
        ''' </summary>
        Public ReadOnly Property IntervalAdjustment As TGSingle
            Get
                Return Me(eProperty.IntervalAdjustment)
            End Get
        End Property

        ''' <summary>
        ''' Decimation factor for the filter; Validate requires 1 to 100 inclusive when
        ''' UseDecimation is on.
        ''' </summary>
        Public ReadOnly Property DecimationFactor As TGInt32
            Get
                Return Me(eProperty.DecimationFactor)
            End Get
        End Property

        ''' <summary>
        ''' True only after an Analyze pass in which every attempted pair succeeded; reset at the
        ''' start of Analyze and by ClearResults.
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
        ''' Wavelength filter settings copied onto every reference selection by Analyze and
        ''' Validate. Its ValueChanged event clears template and results.
        ''' </summary>
        Public ReadOnly Property BasisFilter As WavelengthFilterInputs

        ''' <summary>
        ''' Wavelength filter settings copied onto every non-reference selection, handled the same
        ''' way as BasisFilter.
        ''' </summary>
        Public ReadOnly Property CompFilter As WavelengthFilterInputs

        ''' <summary>
        ''' Left channel repeatability results: one ComparisonStats for each pair of run-numbered
        ''' selections that both have a Left profile.
        ''' </summary>
        Public ReadOnly Property ResultsRepeatLeft As New Result

        Public ReadOnly Property ResultsRepeatRight As New Result

        ''' <summary>
        ''' Left channel accuracy results: one ComparisonStats for the single Left reference against
        ''' each run-numbered selection with a Left profile.
        ''' </summary>
        Public ReadOnly Property ResultsAccuracyLeft As New Result

        Public ReadOnly Property ResultsAccuracyRight As New Result

#End Region

#Region "Methods"

#Region "Public"

        ''' <summary>
        ''' Registers every setting, applies defaults with events suppressed, creates both filters,
        ''' and then wires handlers. Because the Properties handler is attached last, the default
        ''' values never trigger ClearResults. With aoFiles Nothing, no file events are watched.
        ''' </summary>
        Public Sub New(abUsingMetric As Boolean, aoFiles As DataFileCollection)
            MyBase.New(abUsingMetric, aoFiles)

            ' Tags the base analysis so callers can tell which analysis kind this object is.
            AnalysisType.SetValue(eAnalysisType.ProfilerCertification)
            _Filename = "AnalysisPCM.xml"

            Me.Properties.Add(eProperty.TemplateKey, "TemplateKey", eDataType.DTString)

            Me.Properties.Add(eProperty.MaximumOffset, "MaximumOffset", eDataType.DTSingle)
            Me.Properties.Add(eProperty.MinRepeatability, "MinRepeatability", eDataType.DTSingle)
            Me.Properties.Add(eProperty.MinAccuracy, "MinAccuracy", eDataType.DTSingle)
            Me.Properties.Add(eProperty.UsePadding, "UsePadding", eDataType.DTBoolean)
            Me.Properties.Add(eProperty.UseUpsampling, "UseUpsampling", eDataType.DTBoolean)
            Me.Properties.Add(eProperty.UseDecimation, "UseDecimation", eDataType.DTBoolean)
            Me.Properties.Add(eProperty.DecimationFactor, "DecimationFactor", eDataType.DTInt32)
            Me.Properties.Add(eProperty.IntervalAdjustment, "IntervalAdjustment", eDataType.DTSingle)
            Me.Properties.Add(eProperty.UseIntervalAdjustment, "UseIntervalAdjustment", eDataType.DTBoolean)

            ' Input View, Repeatability View, Accuracy View
            Me.Properties.Add(New ViewType(eProperty.SelectedView))

            ' Suppresses property change events while defaults are written, so setting values such
            ' as 92 or 90 does not fire ValueChanged.
            Me.Properties.AllowEvents = False

            ' Initialize Values & Units
            MaximumOffset.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
            ' Default scan offset of 5 in the unit set up by the line above.
            MaximumOffset.SetValue(5.0F)

            MinRepeatability.InitializeUnits(eUnit.Percent)
            MinRepeatability.SetValue(92.0F)
            ' Percent thresholds are shown without decimals, for example 92 rather than 92.0.
            MinRepeatability.NumberDecimalDigits = 0

            MinAccuracy.InitializeUnits(eUnit.Percent)
            MinAccuracy.SetValue(90.0F)
            MinAccuracy.NumberDecimalDigits = 0

            ' Constant initial state of Inputs: Set to Inputs tab when creating new analysis
            SelectedView.SetValue(ViewType.eViewType.Inputs)

            ' Events are turned back on so that later user edits reach Properties_ValueChanged.
            Me.Properties.AllowEvents = True

            ' Create filters with default minimum wavelength values
            _BasisFilter = New WavelengthFilterInputs
            ' Both filters must exist before their ValueChanged handlers are attached further
            ' down.
            _CompFilter = New WavelengthFilterInputs

            ' Assign file collection events
            If aoFiles IsNot Nothing Then

                ' Each of these file events ends in ClearResults when the affected file is part of
                ' the selection, so results never outlive the data they came from.
                AddHandler aoFiles.FileRemoved, AddressOf Files_FileRemoved
                AddHandler aoFiles.FileDataChanged, AddressOf Files_FileDataChanged
                AddHandler aoFiles.ProfileTypeChanged, AddressOf Files_ProfileTypeChanged
                AddHandler aoFiles.SectionDataChanged, AddressOf Files_SectionDataChanged

            End If

            ' Routes every setting change through one handler that decides whether results must be
            ' cleared or only re-scored.
            AddHandler Properties.ValueChanged, AddressOf Properties_ValueChanged

            ' Assign FilterInputs EventHandlers
            AddHandler BasisFilter.ValueChanged, AddressOf moBasisFilter_ValueChanged
            AddHandler CompFilter.ValueChanged, AddressOf moCompFilter_ValueChanged

        End Sub

        ''' <summary>
        ''' Loads the embedded XML resource named ZaldaTix.Common plus Filename from this assembly.
        ''' If no resource has that name, GetManifestResourceStream returns Nothing and
        ''' XmlReader.Create throws. Renaming the resource or _Filename therefore breaks this
        ''' method.
        ''' </summary>
        Public Overrides Function GetXmlDocument() As XmlDocument
            Dim loAssembly As Assembly = GetType(Analysis).Assembly
            Dim loDocument As New XmlDocument

            ' Set resource path name for template file
            Dim lsPath = $"ZaldaTix.Common.{Filename}"

            ' Locate template file to create template node
            Using loStream As System.IO.Stream = loAssembly.GetManifestResourceStream(lsPath)
                Using loReader = System.Xml.XmlReader.Create(loStream, New XmlReaderSettings)
                    loDocument.Load(loReader)
                End Using
            End Using

            Return loDocument
        End Function

        ''' <summary>
        ''' Adds a selection keyed by the file's key and points it at the file's TotalSectionKey
        ''' section, so the comparison covers the section kept under that key. The caller must pass
        ''' an existing file, because aoFile is dereferenced at once.
        ''' </summary>
        Public Function AddSelection(aoFile As DataFile) As SelectedProfile

            Dim loSelection = Me.SelectedProfiles.Add(aoFile.Key.GetValue)
            loSelection.SectionKey.SetValue(aoFile.Sections.TotalSectionKey)

            Return loSelection

        End Function

        ''' <summary>
        ''' Adds one selection per file through AddSelection, in enumeration order.
        ''' </summary>
        Public Sub AddSelectionAll(aoFiles As IEnumerable(Of DataFile))
            For Each loFile In aoFiles
                AddSelection(loFile)
            Next
        End Sub

        ''' <summary>
        ''' Runs the four comparisons in a fixed order: Accuracy Left, Accuracy Right, Repeatability
        ''' Left, then Repeatability Right. Each runs only if ValidateSelections marked it Selected.
        ''' A failed pair stops its loop and leaves bSuccess False. The repeatability blocks test
        ''' bSuccess first and are skipped after any earlier failure. Accuracy Right still runs
        ''' after a Left failure, but with bSuccess False it is not marked analyzed. Returns the
        ''' final Analyzed state.
        ''' </summary>
        Public Function Analyze() As Boolean
            Dim laRunNumbers As Integer()
            Dim loRefSelection As SelectedProfile = Nothing
            Dim loCompSelection As SelectedProfile
            Dim loCompFile As DataFile
            Dim loRefFile As DataFile

            ' Assume success
            Dim bSuccess As Boolean = True

            ' Clear any cached analysis results
            Analyzed = False

            ' All four sets are marked unanalyzed first, so a partial run never leaves old flags
            ' looking current.
            ResultsAccuracyLeft.Analyzed.SetValue(False)
            ResultsAccuracyRight.Analyzed.SetValue(False)
            ResultsRepeatLeft.Analyzed.SetValue(False)
            ResultsRepeatRight.Analyzed.SetValue(False)

            ' Stats from an earlier run are removed here; AnalyzePair adds fresh entries under the
            ' same reference and candidate key pattern.
            ResultsRepeatLeft.ComparisonStats.Clear()
            ResultsRepeatLeft.ComparisonStats.Clear()

            ResultsRepeatRight.ComparisonStats.Clear()
            ResultsRepeatRight.ComparisonStats.Clear()

            ResultsAccuracyLeft.ComparisonStats.Clear()
            ResultsAccuracyLeft.ComparisonStats.Clear()

            ResultsAccuracyRight.ComparisonStats.Clear()
            ResultsAccuracyRight.ComparisonStats.Clear()

            ' The run number list is read once and drives the candidate order of every comparison
            ' block below.
            laRunNumbers = SelectedProfiles.GetRunNumbers

            ' Set the wavelength filter inputs for each profile
            For Each loItem In SelectedProfiles
                ' Each selection receives the current basis or candidate wavelength inputs before
                ' any filter runs, so edits made since the last Validate also apply.
                If loItem.IsReference.GetValue Then
                    loItem.WavelengthFilterInputs.CopyFrom(BasisFilter)
                Else
                    loItem.WavelengthFilterInputs.CopyFrom(CompFilter)
                End If
            Next

            ' Clear cached sorting profile keys on SelectedProfiles
            For Each loItem In SelectedProfiles
                ' ProfileKey chooses which profile of a file the filter uses. It is blanked so
                ' that no channel choice from a previous run carries over.
                loItem.ProfileKey.SetValue("")
            Next

            ' Perform PCM analysis for 'Accuracy Left' if selected
            If ResultsAccuracyLeft.Selected.GetValue Then
                ' Set reference profile
                For Each loFileSelection In SelectedProfiles
                    ' Takes the first selection flagged IsReference whose file has a Left profile
                    ' and points its ProfileKey at that profile. ValidateSelections only selects
                    ' this block when exactly one reference has a Left profile.
                    loRefSelection = loFileSelection
                    loRefFile = Files(loRefSelection.FileKey.GetValue)

                    If loRefSelection.IsReference.GetValue AndAlso loRefFile.Profiles.Contains(eChannelType.Left) Then
                        loRefSelection.ProfileKey.SetValue(loRefFile.Profiles.ItemByType(eChannelType.Left).Key)
                        ' Found reference
                        Exit For
                    End If
                Next

                ' Compares the reference with each run in run number order. Runs whose file has no
                ' Left profile are skipped, a run number with no matching selection ends the loop,
                ' and the first failing pair stops it with bSuccess False.
                For Each liRunNumber In laRunNumbers
                    loCompSelection = SelectedProfiles.GetItemByRunNumber(liRunNumber)
                    If loCompSelection Is Nothing Then Exit For

                    ' Set comp profile
                    loCompFile = Files(loCompSelection.FileKey.GetValue)
                    If loCompFile.Profiles.Contains(eChannelType.Left) Then
                        loCompSelection.ProfileKey.SetValue(loCompFile.Profiles.ItemByType(eChannelType.Left).Key)

                        If Not AnalyzePair(loRefSelection, loCompSelection, ResultsAccuracyLeft) Then
                            bSuccess = False
                            Exit For
                        End If

                        ' Clear cached sorting profile key
                        loCompSelection.ProfileKey.SetValue("")
                    End If
                Next

                ' Clear reference profile key
                loRefSelection.ProfileKey.SetValue("")

                ' Statistics are created only when every attempted pair succeeded, because
                ' CreateStats does nothing for an unanalyzed Result.
                If bSuccess Then
                    ' Update analyzed flag and calculate statistics
                    ResultsAccuracyLeft.Analyzed.SetValue(True)
                    CreateStats(ResultsAccuracyLeft, MinAccuracy.GetValue)
                End If
            End If


            ' Perform PCM analysis for 'Accuracy Right' if selected
            If ResultsAccuracyRight.Selected.GetValue Then
                ' Set reference profile
                For Each loFileSelection In SelectedProfiles
                    ' Same reference search as the Left block, but for the first reference file
                    ' that has a Right profile.
                    loRefSelection = loFileSelection
                    loRefFile = Files(loRefSelection.FileKey.GetValue)

                    If loRefSelection.IsReference.GetValue AndAlso loRefFile.Profiles.Contains(eChannelType.Right) Then
                        loRefSelection.ProfileKey.SetValue(loRefFile.Profiles.ItemByType(eChannelType.Right).Key)
                        ' Found reference
                        Exit For
                    End If
                Next

                ' Same per-run comparison as the Left block, using Right profiles and writing to
                ' ResultsAccuracyRight.
                For Each liRunNumber In laRunNumbers
                    loCompSelection = SelectedProfiles.GetItemByRunNumber(liRunNumber)
                    If loCompSelection Is Nothing Then Exit For

                    ' Set comp profile
                    loCompFile = Files(loCompSelection.FileKey.GetValue)
                    If loCompFile.Profiles.Contains(eChannelType.Right) Then
                        loCompSelection.ProfileKey.SetValue(loCompFile.Profiles.ItemByType(eChannelType.Right).Key)

                        If Not AnalyzePair(loRefSelection, loCompSelection, ResultsAccuracyRight) Then
                            bSuccess = False
                            Exit For
                        End If

                        ' Clear sorting profile key
                        loCompSelection.ProfileKey.SetValue("")
                    End If
                Next

                ' Clear reference profile key
                loRefSelection.ProfileKey.SetValue("")

                ' Right accuracy statistics are built only if no pair has failed so far in this
                ' Analyze call, including the Left block.
                If bSuccess Then
                    ' Update analyzed flag and calculate statistics
                    ResultsAccuracyRight.Analyzed.SetValue(True)
                    CreateStats(ResultsAccuracyRight, MinAccuracy.GetValue)
                End If
            End If

            ' Perform PCM analysis for 'Repeatability Left' if selected
            If bSuccess AndAlso ResultsRepeatLeft.Selected.GetValue Then
                ' Compares each run with every later run, so each unordered pair is done once.
                ' With runs 1, 2 and 3 the pairs are (1,2), (1,3) and (2,3), giving three stats; n
                ' runs give n(n-1)/2. A run whose file has no Left profile is skipped both as
                ' basis and as candidate.
                For liBasisIndex As Integer = 0 To laRunNumbers.Length - 1
                    loRefSelection = SelectedProfiles.GetItemByRunNumber(laRunNumbers(liBasisIndex))
                    If loRefSelection Is Nothing Then Continue For

                    ' Set basis profile
                    Dim loRefProfile = GetProfile(loRefSelection.FileKey.GetValue, eChannelType.Left)

                    If loRefProfile IsNot Nothing Then
                        loRefSelection.ProfileKey.SetValue(loRefProfile.Key)

                        ' The candidate index starts after the basis index, so no run is compared
                        ' with itself or compared twice.
                        For liCompIndex As Integer = liBasisIndex + 1 To laRunNumbers.Length - 1
                            loCompSelection = SelectedProfiles.GetItemByRunNumber(laRunNumbers(liCompIndex))
                            If loCompSelection Is Nothing Then Continue For

                            ' Set comp profile
                            Dim loCompProfile = GetProfile(loCompSelection.FileKey.GetValue, eChannelType.Left)

                            If loCompProfile IsNot Nothing Then
                                loCompSelection.ProfileKey.SetValue(loCompProfile.Key)

                                ' The candidate key is cleared before checking for failure, so an
                                ' early exit leaves no cached ProfileKey behind.
                                If Not AnalyzePair(loRefSelection, loCompSelection, ResultsRepeatLeft) Then bSuccess = False
                                ' Clear sorting cached profile
                                loCompSelection.ProfileKey.SetValue("")

                                If Not bSuccess Then Exit For
                            End If
                        Next

                        ' Clear sorting profile key
                        loRefSelection.ProfileKey.SetValue("")
                    End If
                Next

                ' Statistics use the repeatability level, not the accuracy one.
                If bSuccess Then
                    ' Update analyzed flag
                    ResultsRepeatLeft.Analyzed.SetValue(True)
                    ' Create statistics
                    CreateStats(ResultsRepeatLeft, MinRepeatability.GetValue)
                End If

            End If

            ' Perform PCM analysis for 'Repeatability Right' if selected
            If bSuccess AndAlso ResultsRepeatRight.Selected.GetValue Then
                ' Right channel version of the pairwise repeatability loop, with the same skipping
                ' and stop-on-failure rules.
                For liBasisIndex As Integer = 0 To laRunNumbers.Length - 1
                    loRefSelection = SelectedProfiles.GetItemByRunNumber(laRunNumbers(liBasisIndex))
                    If loRefSelection Is Nothing Then Continue For

                    ' Set basis profile
                    Dim loRefProfile = GetProfile(loRefSelection.FileKey.GetValue, eChannelType.Right)

                    If loRefProfile IsNot Nothing Then
                        loRefSelection.ProfileKey.SetValue(loRefProfile.Key)

                        For liCompIndex As Integer = liBasisIndex + 1 To laRunNumbers.Length - 1
                            loCompSelection = SelectedProfiles.GetItemByRunNumber(laRunNumbers(liCompIndex))
                            If loCompSelection Is Nothing Then Continue For

                            ' Set comp profile
                            Dim loCompProfile = GetProfile(loCompSelection.FileKey.GetValue, eChannelType.Right)

                            If loCompProfile IsNot Nothing Then
                                loCompSelection.ProfileKey.SetValue(loCompProfile.Key)

                                ' As on the Left side, the key is reset before a failure ends the
                                ' inner loop.
                                If Not AnalyzePair(loRefSelection, loCompSelection, ResultsRepeatRight) Then bSuccess = False
                                ' Clear sorting cached profile
                                loCompSelection.ProfileKey.SetValue("")

                                If Not bSuccess Then Exit For
                            End If
                        Next

                        ' Clear sorting profile key
                        loRefSelection.ProfileKey.SetValue("")
                    End If
                Next

                ' Right repeatability statistics follow the same rule as the Left set.
                If bSuccess Then
                    ' Update analyzed flag
                    ResultsRepeatRight.Analyzed.SetValue(True)
                    ' Create statistics
                    CreateStats(ResultsRepeatRight, MinRepeatability.GetValue)
                End If

            End If

            ' Clear cached sorting profile keys on SelectedProfiles
            For Each loItem In SelectedProfiles
                ' Final sweep so that no selection keeps a channel-specific ProfileKey after
                ' Analyze, whichever path it took.
                loItem.ProfileKey.SetValue("")
            Next

            ' Any failed pair in any block leaves Analyzed False, even if other Result sets were
            ' marked analyzed.
            Analyzed = bSuccess

            Return mbAnalyzed

        End Function

        ''' <summary>
        ''' Builds a fresh CrossCorrelationFilter for one pair, loads it from the current settings,
        ''' and runs it against the selections' current ProfileKey values. On success it stores one
        ''' ComparisonStats under the key made of the reference file key, a bar and the candidate
        ''' file key, for example "A|B". Returns False without storing anything when RunFilter
        ''' fails.
        ''' </summary>
        Private Function AnalyzePair(aoRefSelection As SelectedProfile, aoCompSelection As SelectedProfile, aoResults As Result) As Boolean
            ' Create new index-based filter for the pair of profile selections
            Dim loFilter As New CrossCorrelationFilter
            Dim loEvent As FortranEvent = Nothing
            Dim loStats As ComparisonStats

            ' Set filter properties
            loFilter.CalledByAPS = kboolCalledByAPS
            ' DecimationFactor and the interval settings are always copied; the Use flags below
            ' tell the filter whether to apply them.
            loFilter.DecimationFactor = DecimationFactor.GetValue
            ' The filter takes its offset in feet, so a value entered in meters is converted here.
            loFilter.MaxScanOffset = MaximumOffset.GetValue(eUnit.Feet)
            ' Only the filter's scalar outputs are read below, so filtered profiles are not
            ' requested.
            loFilter.ReturnFilteredProfiles = eLORDATIXYesNo.eLORDATIXNo
            loFilter.MaxAdjustment = IntervalAdjustment.GetValue
            loFilter.AdjustSampleInterval = UseIntervalAdjustment.GetValue
            loFilter.UseDecimation = UseDecimation.GetValue
            loFilter.UsePadding = UsePadding.GetValue
            loFilter.UseUpsampling = UseUpsampling.GetValue

            ' Attempt to run filter for current pair and Create comparison statistics
            If loFilter.RunFilter(aoRefSelection, aoCompSelection, loEvent, Files.AsReadOnlyDictionary) Then

                ' Create comparison statistics
                loStats = New ComparisonStats(UsingMetric)
                ' Distances come back in feet and IRI values in meters per kilometre. Each is
                ' stored with that unit so ComparisonStats can show it in the active unit system.
                loStats.OptimalDistanceOffset.SetValue(loFilter.MaximumCorrelationOffset, eUnit.Feet)
                loStats.Correlation.SetValue(LORDATIX.Math.Truncate(loFilter.MaximumCorrelationValue, 2))
                loStats.BasisIRI.SetValue(loFilter.BasisIRI, eUnit.MetersPerKM)
                loStats.CandidateIRI.SetValue(loFilter.CandidateIRI, eUnit.MetersPerKM)
                loStats.IRIPercentDifference.SetValue(loFilter.IRIPercentDifference)
                loStats.RoughnessCoefficient.SetValue(loFilter.RoughnessCoefficient)
                loStats.ShapeCoefficient.SetValue(loFilter.ShapeCoefficient)
                loStats.AdjustedInterval.SetValue(loFilter.AdjustedInterval, eUnit.Feet)

                ' The key holds file keys only, so two pairs of the same files in the same order
                ' would share a key.
                aoResults.ComparisonStats.Add(aoRefSelection.FileKey.GetValue & "|" & aoCompSelection.FileKey.GetValue, loStats)

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Resets the analyzed flags and returns the view to Inputs when results exist.
        ''' ComparisonStats entries are kept until the next Analyze clears them. StateChanged and
        ''' OnChanged are raised even when nothing was analyzed, so every caller still triggers a
        ''' refresh.
        ''' </summary>
        Public Sub ClearResults()
            If Analyzed Then
                ' Clear functional flag and results
                Analyzed = False
                ResultsRepeatLeft.Analyzed.SetValue(False)
                ResultsRepeatRight.Analyzed.SetValue(False)
                ResultsAccuracyLeft.Analyzed.SetValue(False)
                ResultsAccuracyRight.Analyzed.SetValue(False)

                ' Result views would show stale data once results are cleared, so the Inputs tab
                ' is forced.
                If SelectedView.GetValue <> ViewType.eViewType.Inputs Then
                    SelectedView.SetValue(ViewType.eViewType.Inputs)
                End If
            End If

            RaiseEvent StateChanged()

            OnChanged()
        End Sub

#End Region

#Region "Private"

        ''' <summary>
        ''' Editing the basis wavelength inputs changes what every reference profile is compared on,
        ''' so template and results are both cleared.
        ''' </summary>
        Private Sub moBasisFilter_ValueChanged(sender As System.Object, e As System.EventArgs)
            ClearTemplate()
            ClearResults()
        End Sub

        ''' <summary>
        ''' Candidate wavelength inputs invalidate results in the same way as basis inputs.
        ''' </summary>
        Private Sub moCompFilter_ValueChanged(sender As System.Object, e As System.EventArgs)
            ClearTemplate()
            ClearResults()
        End Sub

        ''' <summary>
        ''' Sorts setting changes into two kinds. A new minimum level only re-scores stored
        ''' correlations, because pass/fail depends on nothing else, and CreateStats leaves
        ''' unanalyzed sets untouched. Settings fed to the filter clear results instead. aiID is
        ''' compared with the eProperty values the constructor registered.
        ''' </summary>
        Private Sub Properties_ValueChanged(aiID As Integer)
            Select Case aiID
                Case eProperty.MinRepeatability
                    ClearTemplate()
                    ' Re-calculate percent passing statistics
                    CreateStats(ResultsRepeatLeft, MinRepeatability.GetValue)
                    CreateStats(ResultsRepeatRight, MinRepeatability.GetValue)
                    RaiseEvent StateChanged()
                    OnChanged()
                Case eProperty.MinAccuracy
                    ClearTemplate()
                    ' Re-calculate percent passing statistics
                    CreateStats(ResultsAccuracyLeft, MinAccuracy.GetValue)
                    CreateStats(ResultsAccuracyRight, MinAccuracy.GetValue)
                    RaiseEvent StateChanged()
                    OnChanged()

                ' These settings are handed to the filter in AnalyzePair, so existing correlations
                ' no longer match and are discarded.
                Case eProperty.UseDecimation,
                     eProperty.DecimationFactor,
                     eProperty.MaximumOffset

                    ClearTemplate()
                    ClearResults()

                Case eProperty.UseIntervalAdjustment,
                     eProperty.IntervalAdjustment

                    ClearTemplate()
                    ClearResults()

                Case eProperty.UsePadding,
                    eProperty.UseUpsampling
                    ClearTemplate()
                    ClearResults()

                ' Switching views is deliberately a no-op, so browsing tabs never discards
                ' results.
                Case eProperty.SelectedView

            End Select
        End Sub

        ''' <summary>
        ''' Drops every selection that used the removed file before clearing, so a later Analyze
        ''' never looks up a missing file key.
        ''' </summary>
        Private Sub Files_FileRemoved(asFileKey As String, asName As String)
            If SelectedProfiles.ContainsFile(asFileKey) Then
                SelectedProfiles.RemoveByFile(asFileKey)
                ClearResults()
            End If
        End Sub

        ''' <summary>
        ''' Any data change in a selected file invalidates results; unrelated files are ignored.
        ''' </summary>
        Private Sub Files_FileDataChanged(asFileKey As String)
            If SelectedProfiles.ContainsFile(asFileKey) Then
                ClearResults()
            End If
        End Sub

        ''' <summary>
        ''' Calls ClearResults once for each selection that uses the file, so StateChanged may be
        ''' raised several times for one event.
        ''' </summary>
        Private Sub Files_ProfileTypeChanged(asFileKey As String, asProfileKey As String)
            For Each loItem In SelectedProfiles
                ' Check if the changed profile belongs to the selection analysis
                If loItem.FileKey.GetValue = asFileKey Then
                    ClearResults()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Clears only when a selection uses both that file and that exact section; edits to other
        ''' sections of the same file are ignored.
        ''' </summary>
        Private Sub Files_SectionDataChanged(asFileKey As String, asSectionKey As String)
            If SelectedProfiles.Any(
               Function(item) item.FileKey.GetValue = asFileKey AndAlso
                              item.SectionKey.GetValue = asSectionKey) Then

                ClearResults()

            End If
        End Sub

        ''' <summary>
        ''' Summarises one Result set from its stored correlations. Example with correlations 95, 90
        ''' and 88 and level 90: two reach the level, so PercentPassing is 100 × 2/3 ≈ 66.67; the
        ''' mean is 91 and the set passes. Nothing happens unless the set is marked analyzed, which
        ''' is why threshold edits can call this safely at any time.
        ''' </summary>
        Private Shared Sub CreateStats(aoResults As Result, afPassingLevel As Single)
            Dim liPassingCount As Integer
            Dim liCount As Integer
            Dim lfMean As Single
            Dim lafCorrelationArray() As Single
            Dim lMaxValue As ArrayExtreme(Of Single)
            Dim lMinValue As ArrayExtreme(Of Single)
            Dim lfSampleStandardDeviation As Single

            If aoResults.Analyzed.GetValue Then
                ' Initialize Counters as 0
                liPassingCount = 0

                With aoResults
                    ' The array is sized to the stat count and filled in dictionary value order;
                    ' liCount starts at its default of 0.
                    ReDim lafCorrelationArray(.ComparisonStats.Count - 1)

                    ' Populate CorrelationArray along with PassingCount
                    For Each loStats In .ComparisonStats.Values
                        lafCorrelationArray(liCount) = loStats.Correlation.GetValue
                        ' The comparison is inclusive and made directly against the percent level,
                        ' so a correlation equal to the level passes.
                        If lafCorrelationArray(liCount) >= afPassingLevel Then liPassingCount += 1
                        liCount += 1
                    Next

                    ' Calculate Deviation, Mean, and Percent Passing
                    If Arrays.SampleStandardDeviation(lafCorrelationArray, lfSampleStandardDeviation) Then
                        .Deviation.SetValue(lfSampleStandardDeviation)
                    End If

                    ' Max and Min are only written when the helper reports a real index, which
                    ' leaves earlier values in place when there are no correlations.
                    lMaxValue = Arrays.Maximum(lafCorrelationArray)
                    If lMaxValue.Index <> -1 Then
                        .Max.SetValue(lMaxValue.Value)
                    End If

                    lMinValue = Arrays.Minimum(lafCorrelationArray)
                    If lMinValue.Index <> -1 Then
                        .Min.SetValue(lMinValue.Value)
                    End If

                    If Arrays.Average(lafCorrelationArray, lfMean) Then
                        .Mean.SetValue(lfMean)
                    End If

                    ' VB's / on integers yields a Double, so 2 of 3 gives 66.67 rather than 0.
                    ' Passed then compares CInt of the mean with CInt of the level, and CInt
                    ' rounds half to even: a mean of 89.6 becomes 90 and passes a level of 90,
                    ' while 89.4 becomes 89 and fails.
                    .PercentPassing.SetValue(100.0F * CSng(liPassingCount / .ComparisonStats.Count))

                    ' Pass if rounded mean value is at least the rounded min passing level
                    .Passed.SetValue(CInt(.Mean.GetValue) >= CInt(afPassingLevel))
                End With

            End If
        End Sub

        ''' <summary>
        ''' Returns the file's profile of the given channel. It returns Nothing when the file key is
        ''' not found, and passes on whatever ItemByType gives when the file has no such profile;
        ''' Analyze checks for Nothing before using the result.
        ''' </summary>
        Private Function GetProfile(aFileKey As String, aProfileType As eChannelType) As Profile
            Dim loProfile As Profile = Nothing
            Dim loFile As DataFile

            loFile = Files(aFileKey)
            If loFile IsNot Nothing Then
                loProfile = loFile.Profiles.ItemByType(aProfileType)
            End If

            Return loProfile
        End Function

        ''' <summary>
        ''' Reads the older numbered-property layout. Events are off so that loading does not clear
        ''' results or templates. Numeric values are parsed with the invariant culture, so "5.5"
        ''' reads the same on any machine, and a value that fails to parse leaves the current
        ''' default. It returns True in every case that does not throw.
        ''' </summary>
        Public Overrides Function LoadFromPV2(aoNode As XmlNode) As Boolean
            Dim tempSelection As SelectedProfile
            Dim liCandidateRunNumber As Integer = 0

            Properties.AllowEvents = False

            UsePadding.SetValue(CBool(aoNode.SelectSingleNode("Property[@ID=17]/Value").InnerText))
            UseUpsampling.SetValue(CBool(aoNode.SelectSingleNode("Property[@ID=18]/Value").InnerText))

            Dim loNode As XmlNode

            loNode = aoNode.SelectSingleNode("Property[@ID=16]")
            Dim lsngMaxOffset As Single
            If Single.TryParse(loNode.SelectSingleNode("Value").InnerText, NumberStyles.Float, CultureInfo.InvariantCulture, lsngMaxOffset) Then
                MaximumOffset.SetValue(lsngMaxOffset)
            End If
            ' The stored unit code is applied after the value, and the value is not converted,
            ' because it was saved in that unit.
            MaximumOffset.SetUnit(CInt(loNode.SelectSingleNode("Units/@Current").InnerText), False)

            loNode = aoNode.SelectSingleNode("Property[@ID=19]")
            Dim lsngMinRepeatability As Single
            If Single.TryParse(loNode.SelectSingleNode("Value").InnerText, NumberStyles.Float, CultureInfo.InvariantCulture, lsngMinRepeatability) Then
                MinRepeatability.SetValue(lsngMinRepeatability)
            End If

            loNode = aoNode.SelectSingleNode("Property[@ID=20]")
            Dim lsngMinAccuracy As Single
            If Single.TryParse(loNode.SelectSingleNode("Value").InnerText, NumberStyles.Float, CultureInfo.InvariantCulture, lsngMinAccuracy) Then
                MinAccuracy.SetValue(lsngMinAccuracy)
            End If

            ' Update Basis List
            For Each loNode In aoNode.SelectNodes("Property[@ID=14]/Array/Item")
                tempSelection = AddSelection(Files(loNode.InnerText))
                tempSelection.IsReference.SetValue(True)
            Next

            ' Update Candidate List
            For Each loNode In aoNode.SelectNodes("Property[@ID=15]/Array/Item")
                liCandidateRunNumber += 1
                Dim containingFile As DataFile = Nothing
                Dim GotFile = Files.TryGetValue(loNode.InnerText, containingFile)
                If GotFile Then
                    tempSelection = AddSelection(containingFile)
                    tempSelection.RunNumber.SetValue(CInt(aoNode.SelectSingleNode("Property[@ID=22]/Array/Item[position()=" & liCandidateRunNumber.ToString(CultureInfo.InvariantCulture) & "]").InnerText))
                End If
            Next

            Properties.AllowEvents = True

            Return True
        End Function

        ''' <summary>
        ''' Restores settings, selections and both filters from a saved analysis node, then forces
        ''' the Inputs view. The order matters: selections are read against the current Files before
        ''' the filters are applied.
        ''' </summary>
        Public Overrides Sub LoadFromFile(aoNode As XmlNode)
            ' Properties
            LORDATIX.Properties.XMLReader.LoadData(Properties, aoNode)

            ' SelectedProfiles
            SelectedProfiles.Read(aoNode, Files.AsReadOnlyDictionary)

            ' BasisFilter
            BasisFilter.Read(aoNode.SelectSingleNode("BasisFilter"))

            ' CompFilter
            CompFilter.Read(aoNode.SelectSingleNode("CompFilter"))

            If SelectedView.GetValue <> ViewType.eViewType.Inputs Then
                SelectedView.SetValue(ViewType.eViewType.Inputs)
            End If
        End Sub

        ''' <summary>
        ''' Applies a template's settings and filters but no selections, clears any results, and
        ''' then converts units to the caller's system. A Nothing template changes nothing.
        ''' </summary>
        Public Overrides Sub LoadFromTemplate(aTemplate As AnalysisTemplate, aoUnitInfo As UnitInformation)
            If aTemplate IsNot Nothing Then
                ' Properties
                LORDATIX.Properties.XMLReader.LoadData(Properties, aTemplate.AnalysisNode)
                ' Basis Filter
                BasisFilter.Read(aTemplate.AnalysisNode.SelectSingleNode("BasisFilter"))
                ' Comp Filter
                CompFilter.Read(aTemplate.AnalysisNode.SelectSingleNode("CompFilter"))

                If SelectedView.GetValue <> ViewType.eViewType.Inputs Then
                    SelectedView.SetValue(ViewType.eViewType.Inputs)
                End If

                ClearResults()

                ' Update units
                SetUnitSystem(aoUnitInfo)
            End If
        End Sub

        ''' <summary>
        ''' Writes settings and both filters, and writes selections only when abAsTemplate is False,
        ''' so templates carry settings and never file choices. aoNode must already contain
        ''' BasisFilter and CompFilter children, because SelectSingleNode only finds nodes that
        ''' exist.
        ''' </summary>
        Public Overrides Sub Save(aoNode As XmlNode, abAsTemplate As Boolean)
            ' Properties
            LORDATIX.Properties.XMLWriter.Write(Properties, aoNode)

            ' BasisFilter
            BasisFilter.Save(aoNode.SelectSingleNode("BasisFilter"))

            ' CompFilter
            CompFilter.Save(aoNode.SelectSingleNode("CompFilter"))

            If Not abAsTemplate Then
                ' SelectedProfiles
                SelectedProfiles.Save(aoNode)
            End If
        End Sub

        ''' <summary>
        ''' Base settings are converted first, then both filters and all four Result sets, so every
        ''' displayed distance uses the same unit system.
        ''' </summary>
        Public Overrides Sub SetUnitSystem(aoUnitInfo As UnitInformation)
            MyBase.SetUnitSystem(aoUnitInfo)

            BasisFilter.SetUnits(aoUnitInfo.UsingMetric)
            CompFilter.SetUnits(aoUnitInfo.UsingMetric)

            ResultsRepeatLeft.SetUnitSystem(aoUnitInfo.UsingMetric)
            ResultsRepeatRight.SetUnitSystem(aoUnitInfo.UsingMetric)
            ResultsAccuracyLeft.SetUnitSystem(aoUnitInfo.UsingMetric)
            ResultsAccuracyRight.SetUnitSystem(aoUnitInfo.UsingMetric)
        End Sub

        ''' <summary>
        ''' Runs every check and collects all messages rather than stopping at the first failure, so
        ''' the user sees each problem at once. Assigning to Validate sets the return value. Copying
        ''' the filter inputs first means selection checks use the current wavelength settings.
        ''' </summary>
        Public Overrides Function Validate() As Boolean
            ' Clear all validation messages before performing new validation.
            ValidationMessages.Clear()
            Validate = True ' Assume success

            ' Ensure profile selections match the current filter inputs
            Dim loItem As SelectedProfile
            For Each loItem In SelectedProfiles
                If loItem.IsReference.GetValue Then
                    loItem.WavelengthFilterInputs.CopyFrom(BasisFilter)
                Else
                    loItem.WavelengthFilterInputs.CopyFrom(CompFilter)
                End If
            Next

            If Not ValidateSelections() Then
                Validate = False
            End If

            ' The lower bound is tested in the current unit and the upper bound in feet. For
            ' example, 7 meters is about 22.97 feet and fails, while 6 meters, about 19.69 feet,
            ' passes.
            If MaximumOffset.GetValue < 0 OrElse MaximumOffset.GetValue(eUnit.Feet) > 20 Then
                Validate = False
                AddValidationMessage(Languages.Strings.CCVMaxOffset)
            End If

            ' Validate decimation value
            If UseDecimation.GetValue Then
                ' Both ends are inclusive, so factors of 1 and 100 are accepted.
                If DecimationFactor.GetValue < 1 OrElse DecimationFactor.GetValue > 100 Then
                    Validate = False
                    AddValidationMessage(Languages.Strings.CCVDecimation)
                End If
            End If

            ' Validate Interval Adjustment Range if needed
            If UseIntervalAdjustment.GetValue Then
                ' Both ends are inclusive, so 0 and 1 are accepted.
                If IntervalAdjustment.GetValue < 0.0F OrElse IntervalAdjustment.GetValue > 1.0F Then
                    Validate = False
                    AddValidationMessage(Languages.Strings.CCVIntervalAdjustment)
                End If
            End If

        End Function

        ''' <summary>
        ''' Decides which of the four Result sets Analyze will run and returns whether the selection
        ''' is usable. Each channel needs 3 to 12 candidates with that channel: 2 gives the minimum
        ''' error and 13 the maximum error. Accuracy is also selected only with exactly one
        ''' reference of that channel, while no reference leaves repeatability only. Failing
        ''' branches leave the implicit return value at False.
        ''' </summary>
        Private Function ValidateSelections() As Boolean
            Dim bLeftValid As Boolean = True
            Dim bRightValid As Boolean = True
            Dim msgLeft As String = ""
            Dim msgRight As String = ""
            ' All flags start False so that a failed validation never leaves an older selection
            ' active.
            ResultsRepeatLeft.Selected.SetValue(False)
            ResultsRepeatRight.Selected.SetValue(False)
            ResultsAccuracyLeft.Selected.SetValue(False)
            ResultsAccuracyRight.Selected.SetValue(False)

            ' For each Selected Profile 
            Dim leftRefs As Int32
            Dim leftCandidates As Int32
            Dim rightRefs As Int32
            Dim rightCandidates As Int32
            ' One selection is counted per channel that its file has, so a file with both channels
            ' adds to both the Left and the Right counts.
            For Each oSelection In SelectedProfiles
                Dim oFile = Files(oSelection.FileKey.GetValue)
                If oSelection.IsReference.GetValue Then
                    If oFile.Profiles.Contains(eChannelType.Left) Then
                        leftRefs += 1
                    End If

                    If oFile.Profiles.Contains(eChannelType.Right) Then
                        rightRefs += 1
                    End If
                Else
                    If oFile.Profiles.Contains(eChannelType.Left) Then
                        leftCandidates += 1
                    End If

                    If oFile.Profiles.Contains(eChannelType.Right) Then
                        rightCandidates += 1
                    End If
                End If
            Next

            ' Without a candidate on either channel nothing can be compared, so the method stops
            ' here with a single message.
            If leftCandidates = 0 AndAlso rightCandidates = 0 Then
                AddValidationMessage(Languages.Strings.CertificationMinError)
                Return False
            End If

            If leftCandidates > 0 Then
                If leftCandidates < 3 Then
                    msgLeft = Languages.Strings.CertificationMinErrorLeft
                ElseIf leftCandidates > 12 Then
                    msgLeft = Languages.Strings.CertificationMaxErrorLeft
                Else
                    'follow validation rules to determine which results are selectable
                    'rules are: need at least three left candidates
                    'repeatability selectable if there are at least 3 left candidates
                    'accuracy left is selectable if there is exactly one left profile on the basis list
                    ResultsRepeatLeft.Selected.SetValue(True)
                    If leftRefs = 1 Then
                        ResultsAccuracyLeft.Selected.SetValue(True)
                    ElseIf leftRefs > 1 Then
                        'select nothing - not valid
                        msgLeft = Languages.Strings.ValidationOneLeftBasis
                    End If
                End If

                ' A non-empty message counts as failure; in VB a non-zero Length converts to True.
                If msgLeft.Length Then
                    bLeftValid = False
                End If
                'if bLeftValid then make sure there is only one left profile in any one file
                If bLeftValid Then
                    ' Every selected file, reference or candidate, may hold at most one Left
                    ' profile. If several files break this rule, the message names the last one
                    ' found.
                    For Each filekey In SelectedProfiles.FileKeys
                        Dim oFile = Files(filekey)
                        Dim leftProfileCount = oFile.Profiles.LongCount(Function(x) x.Type.GetValue = eChannelType.Left)
                        If leftProfileCount > 1 Then
                            bLeftValid = False
                            msgLeft = $"File '{oFile.Name}' contains more than one Left profile."
                        End If
                    Next
                End If
            End If

            If rightCandidates > 0 Then
                If rightCandidates < 3 Then
                    msgRight = Languages.Strings.CertificationMinErrorRight
                ElseIf rightCandidates > 12 Then
                    msgRight = Languages.Strings.CertificationMaxErrorRight
                Else
                    'follow validation rules to determine which results are selectable
                    'rules are: need at least three right candidates
                    'repeatability selectable if there are at least 3 right candidates
                    'accuracy right is selectable if there is exactly one right profile on the basis list
                    ResultsRepeatRight.Selected.SetValue(True)
                    If rightRefs = 1 Then
                        ResultsAccuracyRight.Selected.SetValue(True)
                    ElseIf rightRefs > 1 Then
                        'select nothing - not valid
                        msgRight = Languages.Strings.ValidationOneRightBasis
                    End If
                End If

                If msgRight.Length Then
                    bRightValid = False
                End If
                'if bRightValid then make sure there is only one right profile in any one file
                If bRightValid Then
                    ' Same one-profile-per-file rule for the Right channel.
                    For Each filekey In SelectedProfiles.FileKeys
                        Dim oFile = Files(filekey)
                        Dim rightProfileCount = oFile.Profiles.LongCount(Function(x) x.Type.GetValue = eChannelType.Right)
                        If rightProfileCount > 1 Then
                            bRightValid = False
                            msgRight = $"File '{oFile.Name}' contains more than one Right profile."
                        End If
                    Next
                End If
            End If

            ' Candidate run numbers must be unique, because Analyze finds selections by run
            ' number. HashSet.Add returns False on a repeat and All stops there; run numbers 1, 2,
            ' 2 fail on the third item.
            If bLeftValid AndAlso bRightValid Then
                Dim hs As HashSet(Of Integer)
                Dim items = SelectedProfiles.Where(Function(x) x.IsReference.GetValue = False).ToList
                hs = New HashSet(Of Int32)(items.Count)
                ValidateSelections = items.All(Function(item) hs.Add(item.RunNumber.GetValue))
                If Not ValidateSelections Then
                    AddValidationMessage(Languages.Strings.ValidationPcmDuplicateRunNumbers)
                End If
            Else
                ' Both channel messages are added when both failed, and the return value stays
                ' False.
                If bLeftValid = False Then
                    AddValidationMessage(msgLeft)
                End If
                If bRightValid = False Then
                    AddValidationMessage(msgRight)
                End If
            End If

            ' Every selected file must have at least 20 points; the first shorter file adds one
            ' message and ends validation with False.
            If ValidateSelections Then
                Dim datafile As DataFile
                For Each oItem In SelectedProfiles
                    datafile = Nothing
                    Dim found = Files.TryGetValue(oItem.FileKey.GetValue, datafile)
                    If found AndAlso datafile.NumPoints.GetValue < 20 Then
                        AddValidationMessage(Languages.Strings.PcmValidationMinimumPoints)
                        Return False
                    End If
                Next
            End If

        End Function

#End Region

#End Region

    End Class

End Namespace
