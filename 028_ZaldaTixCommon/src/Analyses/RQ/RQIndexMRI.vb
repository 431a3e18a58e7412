' Implements three ride-quality index analyzers on the IRQIndex base, plus an integer-backed
' property that records which interval mode is in use. Each analyzer's Read registers four
' single-precision properties: a threshold and a segment length for continuous mode and another
' pair for fixed mode. It then loads their stored values from the RQIndex child that carries its
' key, and if the parent node's Version is below 2 it copies the continuous settings into the
' fixed ones. The continuous, fixed and normal analyses each clear their result collections first.
' For every selected profile they read left and right elevation arrays in meters, configure a
' filter and run it, store the result under the selection key, and stop at the first failure. The
' continuous and fixed modes also find threshold deviations and build segment routes, while
' RQIndexMRIandIRI keeps three separate result sets per mode.
Imports LORDATIX.Common
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports LORDATIX.Units
Imports System.Xml.XPath

Namespace Analyses.RQ
    ''' <summary>
    ''' Computes the MRI index from the left and right elevation channels in all three interval
    ''' modes. Continuous thresholds are compared in meters per meter, and the deviation values
    ''' found are then given display units.
    ''' </summary>
    Public NotInheritable Class RQIndexMRI
        Inherits IRQIndex

#Region "Constructors"
        Friend Sub New(ByVal aoFiles As DataFileCollection)
            MyBase.New(aoFiles)
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Registers the four properties before giving them units and loading stored values, so the
        ''' threshold and segment-length members exist and have units by the time any analysis reads
        ''' them.
        ''' </summary>
        Protected Friend Overrides Sub Read(ByVal aoParentNode As IXPathNavigable)
            ' Defaults to 1, so a parent node with no Version attribute is treated as an old
            ' project and takes the copy branch below.
            Dim liVersion As Integer = 1
            ' Every analysis here reads both the left and the right elevation channel.
            RequiresLeftRight = True
            Properties.Add(eProperty.ContinuousThreshold, CStr(eProperty.ContinuousThreshold), eDataType.DTSingle)
            Properties.Add(eProperty.ContinuousSegmentLength, CStr(eProperty.ContinuousSegmentLength), eDataType.DTSingle)
            Properties.Add(eProperty.FixedThreshold, CStr(eProperty.FixedThreshold), eDataType.DTSingle)
            Properties.Add(eProperty.FixedSegmentLength, CStr(eProperty.FixedSegmentLength), eDataType.DTSingle)
            ' Thresholds are set up with the inches-per-mile and meters-per-km pair, and segment
            ' lengths with the feet and meters pair.
            ContinuousThreshold.InitializeUnits(False, eUnit.InchesPerMile, eUnit.MetersPerKM)
            ContinuousSegmentLength.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
            FixedThreshold.InitializeUnits(False, eUnit.InchesPerMile, eUnit.MetersPerKM)
            FixedSegmentLength.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
            Dim loNav As XPathNavigator = aoParentNode.CreateNavigator()
            ' Only the RQIndex child whose Key attribute equals this index's key is loaded.
            XMLReader.LoadData(Properties, loNav.SelectSingleNode("RQIndex[@Key=" & RideQualityIndex.MRI & "]"))
            ' Version is read from the parent node itself, not from the RQIndex child. CInt throws
            ' if the attribute text is not numeric.
            If loNav.SelectSingleNode("@Version") IsNot Nothing Then
                liVersion = CInt(loNav.SelectSingleNode("@Version").Value)
            End If
            If liVersion < 2 Then
                'if a pre- ZaldaTix 2.0 project is read in, use the file's segment length for both fixed and continuous
                FixedSegmentLength.InitializeUnits(ContinuousSegmentLength)
                ' The value is copied after the unit setup above, so the fixed property holds the
                ' continuous number under the same units. The threshold follows the same two-step
                ' order.
                FixedSegmentLength.SetValue(ContinuousSegmentLength.GetValue)
                FixedThreshold.InitializeUnits(ContinuousThreshold)
                FixedThreshold.SetValue(ContinuousThreshold.GetValue)
            End If
        End Sub

        ''' <summary>
        ''' Runs the continuous filter over each selection, then finds where its output passes the
        ''' threshold and turns those stretches into routes. Returns False when no selections are
        ''' given or when the filter returns Nothing. On failure, results already added for earlier
        ''' selections stay in ResultsContinuous.
        ''' </summary>
        Protected Overrides Function AnalyzeContinuous(ByVal aoSelections As SelectedProfileCollection) As Boolean
            Dim lafX As Single()
            Dim lafY As Single()
            Dim loFilter As New FilterContinuous
            Dim loResults As ResultsContinuous = Nothing
            Dim laiLeaveOutStatus As Integer() 'Leave out segments, created for the current profile.
            Dim loExpanded As ExpandedSelection
            ' Earlier results are dropped, so the collection holds only this run's selections,
            ' keyed by selection key.
            ResultsContinuous.Clear()
            loFilter.RQIndex = RideQualityIndex.MRI
            ' Settings that do not depend on the profile are set once, outside the loop.
            loFilter.SegmentLength = ContinuousSegmentLength.GetValue(eUnit.Meters)
            ' Converted to meters per meter, the unit in which FindContinuousDeviations later
            ' reads the filter output.
            loFilter.Threshold = ContinuousThreshold.GetValue(eUnit.MeterPerMeter)
            For Each sc As SelectedProfile In aoSelections
                ' Expand resolves the selection's file and section through the read-only file
                ' dictionary.
                loExpanded = sc.Expand(Files.AsReadOnlyDictionary)
                'Mark which points will be excluded because of header or footer exclusions
                'or because they are part of a segment that is too short

                If ExcludeLeaveOuts Then
                    ' Returns one status entry per section point. Here the continuous segment
                    ' length is passed as the minimum length, whereas the normal analysis passes
                    ' 0.
                    laiLeaveOutStatus = Utils.MarkLeaveOutsForAnalysis(loExpanded, ContinuousSegmentLength.GetValue(eUnit.Meters))
                Else
                    ' An upper bound of Length - 1 gives one entry per section point, for example
                    ' 500 entries for a 500-point section.
                    ReDim laiLeaveOutStatus(loExpanded.Section.Length - 1) 'All zeroes, so no flags.
                End If

                ' The left and right channels of the same section, both in meters, feed the
                ' two-channel filter.
                lafX = loExpanded.File.GetElevationArray(eChannelType.Left, sc.SectionKey.GetValue, eUnit.Meters)
                lafY = loExpanded.File.GetElevationArray(eChannelType.Right, sc.SectionKey.GetValue, eUnit.Meters)
                loFilter.LocationOffset = loExpanded.Section.StartIndex
                ' Set inside the loop because each selection may come from a file with a different
                ' sample interval.
                loFilter.SampleInterval = loExpanded.File.SampleInterval.GetValue(eUnit.Meters)
                loFilter.Use250Filter = sc.WavelengthFilterInputs.Apply250Filter.GetValue
                loResults = loFilter.RunFilter(lafX, lafY, laiLeaveOutStatus)
                ' A Nothing result ends the loop with loResults still Nothing, so the method
                ' returns False.
                If loResults Is Nothing Then
                    Exit For
                End If
                FindContinuousDeviations(loResults, loFilter.Threshold)
                ' Routes are built from the segments that FindContinuousDeviations just appended,
                ' so this call must come after it.
                CreateSegmentRoutes(loExpanded.File, loResults.DeviationSegments)
                ResultsContinuous.Add(sc.Key, loResults)
            Next
            ' Only the last filter run decides the result: True when every selection succeeded,
            ' False when none were given or one failed.
            Return loResults IsNot Nothing
        End Function

        ''' <summary>
        ''' Splits each selection into fixed-length segments and lets the filter fill their
        ''' statistics. CheckThreshold then compares them with the fixed threshold, and routes are
        ''' built. The result object is added to ResultsFixed1 before the filter runs, so a failed
        ''' selection still leaves its entry in the collection. An empty selection list returns
        ''' True.
        ''' </summary>
        Protected Overrides Function AnalyzeFixed(ByVal aoSelections As SelectedProfileCollection) As Boolean
            Dim lbError As Boolean
            Dim lafX() As Single
            Dim lafY() As Single
            Dim loResults As ResultsFixed
            Dim loFilter As New FilterFixed
            ResultsFixed1.Clear()
            loFilter.RQIndex = RideQualityIndex.MRI
            For Each sc As SelectedProfile In aoSelections
                Dim loFile As DataFile = Files(sc.FileKey.GetValue)
                loResults = New ResultsFixed
                ResultsFixed1.Add(sc.Key, loResults)
                ' Segments must exist in loResults.SegmentStats before RunFilter, which receives
                ' the same loResults to fill.
                CreateSegments(loFile, sc.SectionKey.GetValue, FixedSegmentLength.GetValue(eUnit.Meters), ExcludeLeaveOuts, loResults.SegmentStats)
                lafX = loFile.GetElevationArray(eChannelType.Left, sc.SectionKey.GetValue, eUnit.Meters)
                lafY = loFile.GetElevationArray(eChannelType.Right, sc.SectionKey.GetValue, eUnit.Meters)
                ' Set per file, because consecutive selections may point at different files.
                loFilter.SampleInterval = loFile.SampleInterval.GetValue(eUnit.Meters)
                loFilter.Use250Filter = sc.WavelengthFilterInputs.Apply250Filter.GetValue
                If loFilter.RunFilter(lafX, lafY, loResults) Then
                    CheckThreshold(loResults.SegmentStats, FixedThreshold.GetValue)
                    CreateSegmentRoutes(loFile, loResults.SegmentStats)
                Else
                    ' lbError is only ever set here, so it stays False for an empty selection list
                    ' and that case returns True.
                    lbError = True
                    Exit For
                End If
            Next
            Return Not lbError
        End Function

        ''' <summary>
        ''' Runs the full-length filter over each whole section, with no segmenting or threshold
        ''' step, and stores one ResultsFull per selection in ResultsFull1. Leave-outs are marked
        ''' with a minimum length of 0, and the ExcludeLeaveOuts flag is also handed to the filter
        ''' itself.
        ''' </summary>
        Protected Overrides Function AnalyzeNormal(ByVal aoSelections As SelectedProfileCollection) As Boolean
            Dim lafX() As Single
            Dim lafY() As Single
            Dim loFilter As New FilterFull
            Dim loResults As ResultsFull = Nothing
            Dim loExpanded As ExpandedSelection
            Dim laiLeaveOutStatus() As Integer
            ResultsFull1.Clear()
            loFilter.RQIndex = RideQualityIndex.MRI
            ' Set once, because the flag does not change between selections.
            loFilter.ExcludeLeaveOuts = ExcludeLeaveOuts
            For Each sc As SelectedProfile In aoSelections
                loExpanded = sc.Expand(Files.AsReadOnlyDictionary)
                If ExcludeLeaveOuts Then
                    ' A minimum length of 0, unlike the continuous analysis, which passes its
                    ' segment length.
                    laiLeaveOutStatus = Utils.MarkLeaveOutsForAnalysis(loExpanded, 0)
                Else
                    ReDim laiLeaveOutStatus(loExpanded.Section.Length - 1)
                End If
                lafX = loExpanded.File.GetElevationArray(eChannelType.Left, sc.SectionKey.GetValue, eUnit.Meters)
                lafY = loExpanded.File.GetElevationArray(eChannelType.Right, sc.SectionKey.GetValue, eUnit.Meters)
                loFilter.SampleInterval = loExpanded.File.SampleInterval.GetValue(eUnit.Meters)
                loFilter.Use250Filter = sc.WavelengthFilterInputs.Apply250Filter.GetValue
                loResults = loFilter.RunFilter(lafX, lafY, laiLeaveOutStatus)
                If loResults Is Nothing Then
                    Exit For
                End If
                ResultsFull1.Add(sc.Key, loResults)
            Next
            ' As in the continuous analysis, an empty selection list or any Nothing result gives
            ' False.
            Return loResults IsNot Nothing
        End Function

        ''' <summary>
        ''' Passes the cropped filter output in meters per meter, True as the third argument, the
        ''' uncropped start index and the cropped leave-out flags to FindDefectsPeak, which appends
        ''' what it finds to DeviationSegments. RQIndexRN passes False at the same position.
        ''' </summary>
        Private Shared Sub FindContinuousDeviations(ByVal aResult As ResultsContinuous, ByVal aThreshold As Single)
            Utils.FindDefectsPeak(aResult.OutputCropped.GetValues(eUnit.MeterPerMeter), aThreshold, True, aResult.UncroppedStartIndex.GetValue, aResult.LeaveOutStatusCropped.GetValues, aResult.DeviationSegments)
            ' Each value is tagged as meters per meter, the unit the output was read in, along
            ' with the inches-per-mile and meters-per-km pair used by the thresholds.
            For Each lo As SegmentStats In aResult.DeviationSegments
                lo.Value.InitializeUnits(eUnit.MeterPerMeter, eUnit.InchesPerMile, eUnit.MetersPerKM)
            Next
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Computes MRI from both channels, plus IRI separately for the left and the right channel,
    ''' keeping three result sets per mode. Only the fixed and normal modes produce results.
    ''' </summary>
    Public NotInheritable Class RQIndexMRIandIRI
        Inherits IRQIndex

#Region "Constructors"
        Friend Sub New(ByVal aoFiles As DataFileCollection)
            MyBase.New(aoFiles)
        End Sub
#End Region

#Region "Methods"
        Protected Friend Overrides Sub Read(ByVal aoParentNode As IXPathNavigable)
            Dim liVersion As Integer = 1
            RequiresLeftRight = True
            Properties.Add(eProperty.ContinuousThreshold, CStr(eProperty.ContinuousThreshold), eDataType.DTSingle)
            Properties.Add(eProperty.ContinuousSegmentLength, CStr(eProperty.ContinuousSegmentLength), eDataType.DTSingle)
            Properties.Add(eProperty.FixedThreshold, CStr(eProperty.FixedThreshold), eDataType.DTSingle)
            Properties.Add(eProperty.FixedSegmentLength, CStr(eProperty.FixedSegmentLength), eDataType.DTSingle)
            ContinuousThreshold.InitializeUnits(False, eUnit.InchesPerMile, eUnit.MetersPerKM)
            ContinuousSegmentLength.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
            FixedThreshold.InitializeUnits(False, eUnit.InchesPerMile, eUnit.MetersPerKM)
            FixedSegmentLength.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
            Dim loNav As XPathNavigator = aoParentNode.CreateNavigator()
            ' Same property setup as RQIndexMRI, but stored values are read from the RQIndex child
            ' keyed MRIandIRI.
            XMLReader.LoadData(Properties, loNav.SelectSingleNode("RQIndex[@Key=" & RideQualityIndex.MRIandIRI & "]"))
            If loNav.SelectSingleNode("@Version") IsNot Nothing Then
                liVersion = CInt(loNav.SelectSingleNode("@Version").Value)
            End If
            If liVersion < 2 Then
                'if a pre- ZaldaTix 2.0 project is read in, use the file's segment length for both fixed and continuous
                FixedSegmentLength.InitializeUnits(ContinuousSegmentLength)
                FixedSegmentLength.SetValue(ContinuousSegmentLength.GetValue)
                FixedThreshold.InitializeUnits(ContinuousThreshold)
                FixedThreshold.SetValue(ContinuousThreshold.GetValue)
            End If
        End Sub

        ''' <summary>
        ''' ResultsContinuous is not cleared here, so it keeps whatever it held before.
        ''' </summary>
        Protected Overrides Function AnalyzeContinuous(ByVal aoSelections As SelectedProfileCollection) As Boolean
            'Continuous analysis not implemented for these ride quality indices
            Return False
        End Function

        ''' <summary>
        ''' For each selection, builds three separate segment sets of the same fixed length. MRI
        ''' from both channels goes to ResultsFixed1, left-channel IRI to ResultsFixed2 and
        ''' right-channel IRI to ResultsFixed3. The same fixed threshold is applied to all three,
        ''' and any failed run stops every remaining run and selection.
        ''' </summary>
        Protected Overrides Function AnalyzeFixed(ByVal aoSelections As SelectedProfileCollection) As Boolean
            Dim lbError As Boolean
            Dim lafX() As Single
            Dim lafY() As Single
            Dim loFile As DataFile
            Dim loFixed As ResultsFixed
            Dim loFilter As New FilterFixed
            ResultsFixed1.Clear()
            ResultsFixed2.Clear()
            ResultsFixed3.Clear()
            For Each sc As SelectedProfile In aoSelections
                loFile = Files(sc.FileKey.GetValue)
                ' The elevation arrays are fetched once per selection and shared by all three
                ' filter runs.
                lafX = loFile.GetElevationArray(eChannelType.Left, sc.SectionKey.GetValue, eUnit.Meters)
                lafY = loFile.GetElevationArray(eChannelType.Right, sc.SectionKey.GetValue, eUnit.Meters)
                loFilter.SampleInterval = loFile.SampleInterval.GetValue(eUnit.Meters)
                loFilter.Use250Filter = sc.WavelengthFilterInputs.Apply250Filter.GetValue

                ' A fresh ResultsFixed is used for each run, because each run needs its own
                ' segment list and statistics.
                loFixed = New ResultsFixed
                ResultsFixed1.Add(sc.Key, loFixed)
                CreateSegments(loFile, sc.SectionKey.GetValue, FixedSegmentLength.GetValue(eUnit.Meters), ExcludeLeaveOuts, loFixed.SegmentStats)
                ' Set inside the loop because the IRI step below switches the index. If it were
                ' set once before the loop, the second selection would run its first pass as IRI.
                loFilter.RQIndex = RideQualityIndex.MRI
                If loFilter.RunFilter(lafX, lafY, loFixed) Then
                    CheckThreshold(loFixed.SegmentStats, FixedThreshold.GetValue)
                    CreateSegmentRoutes(loFile, loFixed.SegmentStats)
                Else
                    lbError = True
                    Exit For
                End If

                ' Stays IRI for the right-channel run as well; both IRI runs use the
                ' single-channel RunFilter overload.
                loFilter.RQIndex = RideQualityIndex.IRI
                loFixed = New ResultsFixed
                ResultsFixed2.Add(sc.Key, loFixed)
                CreateSegments(loFile, sc.SectionKey.GetValue, FixedSegmentLength.GetValue(eUnit.Meters), ExcludeLeaveOuts, loFixed.SegmentStats)
                ' The left channel only.
                If loFilter.RunFilter(lafX, loFixed) Then
                    CheckThreshold(loFixed.SegmentStats, FixedThreshold.GetValue)
                    CreateSegmentRoutes(loFile, loFixed.SegmentStats)
                Else
                    lbError = True
                    Exit For
                End If

                loFixed = New ResultsFixed
                ResultsFixed3.Add(sc.Key, loFixed)
                CreateSegments(loFile, sc.SectionKey.GetValue, FixedSegmentLength.GetValue(eUnit.Meters), ExcludeLeaveOuts, loFixed.SegmentStats)
                ' The right channel only, still with the IRI setting.
                If loFilter.RunFilter(lafY, loFixed) Then
                    CheckThreshold(loFixed.SegmentStats, FixedThreshold.GetValue)
                    CreateSegmentRoutes(loFile, loFixed.SegmentStats)
                Else
                    lbError = True
                    Exit For
                End If
            Next
            Return Not lbError
        End Function

        ''' <summary>
        ''' The same three-way split for the full-length mode. The leave-out flags are computed once
        ''' per selection and shared by all three runs.
        ''' </summary>
        Protected Overrides Function AnalyzeNormal(ByVal aoSelections As SelectedProfileCollection) As Boolean
            Dim lafX() As Single
            Dim lafY() As Single
            Dim loFilter As New FilterFull
            Dim loResults As ResultsFull = Nothing
            Dim laiLeaveOutStatus() As Integer
            Dim loExpanded As ExpandedSelection
            ResultsFull1.Clear()
            ResultsFull2.Clear()
            ResultsFull3.Clear()
            loFilter.ExcludeLeaveOuts = ExcludeLeaveOuts
            For Each sc As SelectedProfile In aoSelections
                loExpanded = sc.Expand(Files.AsReadOnlyDictionary)
                ' Filter settings are updated per selection before the three runs, which all use
                ' the same file.
                loFilter.SampleInterval = loExpanded.File.SampleInterval.GetValue(eUnit.Meters)
                loFilter.Use250Filter = sc.WavelengthFilterInputs.Apply250Filter.GetValue
                If ExcludeLeaveOuts Then
                    laiLeaveOutStatus = Utils.MarkLeaveOutsForAnalysis(loExpanded, 0)
                Else
                    ReDim laiLeaveOutStatus(loExpanded.Section.Length - 1)
                End If
                lafX = loExpanded.File.GetElevationArray(eChannelType.Left, sc.SectionKey.GetValue, eUnit.Meters)
                lafY = loExpanded.File.GetElevationArray(eChannelType.Right, sc.SectionKey.GetValue, eUnit.Meters)

                ' Reset for each selection, because the IRI runs below leave the filter set to
                ' IRI.
                loFilter.RQIndex = RideQualityIndex.MRI
                loResults = loFilter.RunFilter(lafX, lafY, laiLeaveOutStatus)
                If loResults Is Nothing Then
                    Exit For
                End If
                ResultsFull1.Add(sc.Key, loResults)

                loFilter.RQIndex = RideQualityIndex.IRI
                ' Left-channel IRI through the single-channel overload, with the same leave-out
                ' flags.
                loResults = loFilter.RunFilter(lafX, laiLeaveOutStatus)
                If loResults Is Nothing Then
                    Exit For
                End If
                ResultsFull2.Add(sc.Key, loResults)

                ' Right-channel IRI; the index is still IRI from the step above.
                loResults = loFilter.RunFilter(lafY, laiLeaveOutStatus)
                If loResults Is Nothing Then
                    Exit For
                End If
                ResultsFull3.Add(sc.Key, loResults)
            Next
            ' A failure in any of the three runs leaves loResults Nothing and gives False, and an
            ' empty selection list also gives False.
            Return loResults IsNot Nothing
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Computes the RN index from both channels in all three modes. Only its segment lengths get
    ''' units, its thresholds are read without a unit argument, and ExceedsThreshold is overridden
    ''' with an inverted comparison.
    ''' </summary>
    Public NotInheritable Class RQIndexRN
        Inherits IRQIndex

#Region "Constructors"
        Friend Sub New(ByVal aoFiles As DataFileCollection)
            MyBase.New(aoFiles)
        End Sub
#End Region


#Region "Methods"

        Protected Friend Overrides Sub Read(ByVal aoParentNode As IXPathNavigable)
            Dim liVersion As Integer = 1
            RequiresLeftRight = True
            Properties.Add(eProperty.ContinuousThreshold, CStr(eProperty.ContinuousThreshold), eDataType.DTSingle)
            Properties.Add(eProperty.ContinuousSegmentLength, CStr(eProperty.ContinuousSegmentLength), eDataType.DTSingle)
            Properties.Add(eProperty.FixedThreshold, CStr(eProperty.FixedThreshold), eDataType.DTSingle)
            Properties.Add(eProperty.FixedSegmentLength, CStr(eProperty.FixedSegmentLength), eDataType.DTSingle)
            ' Only the segment lengths receive units here. The analyses below read the thresholds
            ' as plain values.
            ContinuousSegmentLength.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
            FixedSegmentLength.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
            Dim loNav As XPathNavigator = aoParentNode.CreateNavigator()
            ' Looks for the RN key first and falls back to the PTRN key, so projects stored under
            ' either key load into this index.
            Dim loRoot As XPathNavigator = loNav.SelectSingleNode("RQIndex[@Key=" & RideQualityIndex.RN & "]")

            If loRoot Is Nothing Then
                loRoot = loNav.SelectSingleNode("RQIndex[@Key=" & RideQualityIndex.PTRN & "]")
            End If
            XMLReader.LoadData(Properties, loRoot)
            If loNav.SelectSingleNode("@Version") IsNot Nothing Then
                liVersion = CInt(loNav.SelectSingleNode("@Version").Value)
            End If
            If liVersion < 2 Then
                'if a pre- ZaldaTix 2.0 project is read in, use the file's segment length for both fixed and continuous
                FixedSegmentLength.SetValue(ContinuousSegmentLength.GetValue)
                FixedThreshold.SetValue(ContinuousThreshold.GetValue)
            End If
        End Sub

        Protected Overrides Function AnalyzeContinuous(ByVal aoSelections As SelectedProfileCollection) As Boolean
            Dim lafX As Single()
            Dim lafY As Single()
            Dim loFilter As New FilterContinuous
            Dim loResults As ResultsContinuous = Nothing
            Dim laiLeaveOutStatus As Integer() 'Leave out segments, created for the current profile.
            Dim loExpanded As ExpandedSelection
            ResultsContinuous.Clear()
            loFilter.RQIndex = RideQualityIndex.RN
            loFilter.SegmentLength = ContinuousSegmentLength.GetValue(eUnit.Meters)
            ' No unit argument is given, so the threshold is passed to the filter and to
            ' FindContinuousDeviations as stored.
            loFilter.Threshold = ContinuousThreshold.GetValue
            For Each sc As SelectedProfile In aoSelections
                loExpanded = sc.Expand(Files.AsReadOnlyDictionary)
                'Mark which points will be excluded because of header or footer exclusions
                'or because they are part of a segment that is too short

                If ExcludeLeaveOuts Then
                    ' As in RQIndexMRI, the continuous segment length sets the minimum stretch
                    ' kept.
                    laiLeaveOutStatus = Utils.MarkLeaveOutsForAnalysis(loExpanded, ContinuousSegmentLength.GetValue(eUnit.Meters))
                Else
                    ReDim laiLeaveOutStatus(loExpanded.Section.Length - 1) 'All zeroes, so no flags.
                End If

                lafX = loExpanded.File.GetElevationArray(eChannelType.Left, sc.SectionKey.GetValue, eUnit.Meters)
                lafY = loExpanded.File.GetElevationArray(eChannelType.Right, sc.SectionKey.GetValue, eUnit.Meters)
                loFilter.LocationOffset = loExpanded.Section.StartIndex
                loFilter.SampleInterval = loExpanded.File.SampleInterval.GetValue(eUnit.Meters)
                loFilter.Use250Filter = sc.WavelengthFilterInputs.Apply250Filter.GetValue
                loResults = loFilter.RunFilter(lafX, lafY, laiLeaveOutStatus)

                If loResults Is Nothing Then
                    Exit For
                End If

                ' Uses the unconverted threshold set on the filter above.
                FindContinuousDeviations(loResults, loFilter.Threshold)

                CreateSegmentRoutes(loExpanded.File, loResults.DeviationSegments)
                ResultsContinuous.Add(sc.Key, loResults)
            Next
            Return loResults IsNot Nothing
        End Function

        ''' <summary>
        ''' Same flow as the MRI fixed analysis, with the filter set to RN. CheckThreshold here can
        ''' use the ExceedsThreshold override below.
        ''' </summary>
        Protected Overrides Function AnalyzeFixed(ByVal aoSelections As SelectedProfileCollection) As Boolean
            Dim lbError As Boolean
            Dim lafX() As Single
            Dim lafY() As Single
            Dim loResults As ResultsFixed
            Dim loFilter As New FilterFixed
            ResultsFixed1.Clear()
            loFilter.RQIndex = RideQualityIndex.RN
            For Each sc As SelectedProfile In aoSelections
                Dim loFile As DataFile = Files(sc.FileKey.GetValue)
                loResults = New ResultsFixed
                ResultsFixed1.Add(sc.Key, loResults)
                ' Segments are created before RunFilter fills their statistics in loResults.
                CreateSegments(loFile, sc.SectionKey.GetValue, FixedSegmentLength.GetValue(eUnit.Meters), ExcludeLeaveOuts, loResults.SegmentStats)
                lafX = loFile.GetElevationArray(eChannelType.Left, sc.SectionKey.GetValue, eUnit.Meters)
                lafY = loFile.GetElevationArray(eChannelType.Right, sc.SectionKey.GetValue, eUnit.Meters)
                loFilter.SampleInterval = loFile.SampleInterval.GetValue(eUnit.Meters)
                loFilter.Use250Filter = sc.WavelengthFilterInputs.Apply250Filter.GetValue
                If loFilter.RunFilter(lafX, lafY, loResults) Then
                    CheckThreshold(loResults.SegmentStats, FixedThreshold.GetValue)
                    CreateSegmentRoutes(loFile, loResults.SegmentStats)
                Else
                    lbError = True
                    Exit For
                End If
            Next
            Return Not lbError
        End Function

        ''' <summary>
        ''' Same flow as the MRI normal analysis, with the filter set to RN and a leave-out minimum
        ''' length of 0.
        ''' </summary>
        Protected Overrides Function AnalyzeNormal(ByVal aoSelections As SelectedProfileCollection) As Boolean
            Dim lafX() As Single
            Dim lafY() As Single
            Dim loFilter As New FilterFull
            Dim loResults As ResultsFull = Nothing
            Dim loExpanded As ExpandedSelection
            Dim laiLeaveOutStatus() As Integer
            ResultsFull1.Clear()
            loFilter.RQIndex = RideQualityIndex.RN
            loFilter.ExcludeLeaveOuts = ExcludeLeaveOuts
            For Each sc As SelectedProfile In aoSelections
                loExpanded = sc.Expand(Files.AsReadOnlyDictionary)
                If ExcludeLeaveOuts Then
                    laiLeaveOutStatus = Utils.MarkLeaveOutsForAnalysis(loExpanded, 0)
                Else
                    ReDim laiLeaveOutStatus(loExpanded.Section.Length - 1)
                End If
                lafX = loExpanded.File.GetElevationArray(eChannelType.Left, sc.SectionKey.GetValue, eUnit.Meters)
                lafY = loExpanded.File.GetElevationArray(eChannelType.Right, sc.SectionKey.GetValue, eUnit.Meters)
                loFilter.SampleInterval = loExpanded.File.SampleInterval.GetValue(eUnit.Meters)
                loFilter.Use250Filter = sc.WavelengthFilterInputs.Apply250Filter.GetValue
                loResults = loFilter.RunFilter(lafX, lafY, laiLeaveOutStatus)
                If loResults Is Nothing Then
                    Exit For
                End If
                ResultsFull1.Add(sc.Key, loResults)
            Next
            Return loResults IsNot Nothing
        End Function

        ''' <summary>
        ''' Inverts the comparison: it returns True when the test value is at or below the
        ''' threshold. For example, with a threshold of 3.0, a value of 2.5 gives True and 3.5 gives
        ''' False. A NaN test value also gives True, because a comparison with NaN is False.
        ''' </summary>
        Protected Overrides Function ExceedsThreshold(ByVal afThreshold As Single, ByVal afTestValue As Single) As Boolean
            Return Not (afTestValue > afThreshold)
        End Function

        ''' <summary>
        ''' Passes the cropped output with no unit conversion and False as the third argument, where
        ''' RQIndexMRI passes True. The deviation values get no unit setup afterward.
        ''' </summary>
        Private Shared Sub FindContinuousDeviations(ByVal aResult As ResultsContinuous, ByVal aThreshold As Single)
            Utils.FindDefectsPeak(aResult.OutputCropped.GetValues, aThreshold, False, aResult.UncroppedStartIndex.GetValue, aResult.LeaveOutStatusCropped.GetValues, aResult.DeviationSegments)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Integer-backed property that records an interval mode, with typed access through
    ''' eRQIntervalType.
    ''' </summary>
    Public NotInheritable Class RQIntervalType
        Inherits TGInt32

        Sub New(ByVal aiID As Integer)

            ID = aiID
            DataType = eDataType.DTInheritedInt32
            moReady.Push(True)

        End Sub

        ''' <summary>
        ''' Each value maps directly onto the stored integer, with 0 meaning Undefined.
        ''' </summary>
        Enum eRQIntervalType
            Undefined = 0
            Full = 1
            Fixed = 2
            Continuous = 3
        End Enum

#Region "Properties"

#End Region

#Region "Methods"
        ''' <summary>
        ''' Casts without a range check, so an unlisted number comes back as an unnamed enum value
        ''' that ToString turns into an empty string.
        ''' </summary>
        Public Overloads Function GetValue() As eRQIntervalType

            Return CType(miValue, eRQIntervalType)

        End Function

        Public Overloads Sub SetValue(ByVal Value As eRQIntervalType)

            ' OnValueChanged runs only after miValue has been updated, so anything it notifies
            ' sees the new value.
            miValue = Value
            OnValueChanged()

        End Sub

        ''' <summary>
        ''' Declared Overloads rather than Overrides, so a call made through an Object reference
        ''' does not reach this version.
        ''' </summary>
        Public Overloads Function ToString() As String

            Return ToString(GetValue)

        End Function

        ''' <summary>
        ''' Returns the localized label for Continuous, Fixed or Full, and an empty string for
        ''' Undefined or any other value. Assigning to the function name sets the return value.
        ''' </summary>
        Public Overloads Shared Function ToString(ByVal Value As eRQIntervalType) As String

            Select Case Value
                Case eRQIntervalType.Continuous
                    ToString = Languages.Strings.RQIntervalContinuous
                Case eRQIntervalType.Fixed
                    ToString = Languages.Strings.RQIntervalFixed
                Case eRQIntervalType.Full
                    ToString = ZaldaTix.Languages.Strings.RQIntervalFull
                Case Else
                    ToString = ""
            End Select

        End Function

#End Region

    End Class
End Namespace
