' Configures and runs one ride-quality index, HRI, over the left and right elevation channels of
' each selected profile, in three modes: continuous, fixed-length segments and normal. Read must
' run before any analysis. It registers the four threshold and segment-length settings with their
' units and loads saved values from the RQIndex node keyed by HRI. For settings below version 2,
' it also copies the continuous values into the fixed ones. Each Analyze method clears its own
' result collection, then for each selection reads both channels in meters, passes them with the
' sample interval and filter flag to a filter object, and stores the result under the selection's
' key.
Namespace Analyses.RQ
Public NotInheritable Class RQIndexHRI
    Inherits IRQIndex

#Region " Constructors "

    Friend Sub New(ByVal aoFiles As LORDATIX.Profiles.DataFileCollection)
        MyBase.New(aoFiles)
    End Sub

#End Region

#Region " Protected Methods "

    Protected Friend Overrides Sub Read(ByVal aoParentNode As System.Xml.XPath.IXPathNavigable)
        ' Marks this index as needing both left and right channels, matching the paired
        ' GetElevationArray calls in every Analyze method below.
        Me.RequiresLeftRight = True
        ' The settings are registered before LoadData so the loader has slots to fill. Each is a
        ' Single keyed by its eProperty value, and CStr turns that enum value into its number as
        ' the name.
        Me.Properties.Add(eProperty.ContinuousThreshold, CStr(eProperty.ContinuousThreshold), LORDATIX.Properties.eDataType.DTSingle)
        Me.Properties.Add(eProperty.ContinuousSegmentLength, CStr(eProperty.ContinuousSegmentLength), LORDATIX.Properties.eDataType.DTSingle)
        Me.Properties.Add(eProperty.FixedThreshold, CStr(eProperty.FixedThreshold), LORDATIX.Properties.eDataType.DTSingle)
        Me.Properties.Add(eProperty.FixedSegmentLength, CStr(eProperty.FixedSegmentLength), LORDATIX.Properties.eDataType.DTSingle)
        ' Thresholds get slope units and lengths get distance units, each with an imperial and a
        ' metric unit. The Analyze methods ask for meters or millimeters per meter explicitly when
        ' they read them.
        Me.ContinuousThreshold.InitializeUnits(False, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MillimeterPerMeter)
        Me.ContinuousSegmentLength.InitializeUnits(False, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
        Me.FixedThreshold.InitializeUnits(False, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MillimeterPerMeter)
        Me.FixedSegmentLength.InitializeUnits(False, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)

        Dim oRoot As System.Xml.XPath.XPathNavigator = aoParentNode.CreateNavigator

        ' Only the child RQIndex node whose Key attribute equals the numeric HRI value is loaded.
        ' The Version attribute below is read from the parent node instead.
        LORDATIX.Properties.XMLReader.LoadData(Me.Properties, oRoot.SelectSingleNode("RQIndex[@Key=" & CStr(ZaldaTix.Common.RideQualityIndex.HRI) & "]"))

        ' A missing Version attribute counts as version 1. A present one must parse as an integer,
        ' or CInt throws.
        Dim iVer As Integer = 1
        If oRoot.SelectSingleNode("@Version") IsNot Nothing Then
            iVer = CInt(oRoot.SelectSingleNode("@Version").Value)
        End If

        ' At version 1, or with no version, the fixed settings are overwritten by the continuous
        ' ones whatever was loaded for them. For example, a continuous segment length of 100 m
        ' gives a fixed segment length of 100 m.
        If iVer < 2 Then
            ' Events are held off while the two fixed settings are overwritten and turned back on
            ' afterwards.
            Me.Properties.AllowEvents = False
            ' Units are copied before the value, so the number from GetValue is stored against the
            ' same unit setup it came from.
            Me.FixedSegmentLength.InitializeUnits(Me.ContinuousSegmentLength)
            Me.FixedSegmentLength.SetValue(Me.ContinuousSegmentLength.GetValue)
            Me.FixedThreshold.InitializeUnits(Me.ContinuousThreshold)
            Me.FixedThreshold.SetValue(Me.ContinuousThreshold.GetValue)
            Me.Properties.AllowEvents = True
        End If

    End Sub

    ''' <summary>
    ''' Filters each selection continuously, finds stretches of output above the continuous
    ''' threshold, and routes them. It returns False on the first Nothing result and keeps entries
    ''' already added for earlier selections. With no selections, oResult stays Nothing and the
    ''' result is also False.
    ''' </summary>
    Protected Overrides Function AnalyzeContinuous(ByVal aoSelections As ZaldaTix.Common.SelectedProfileCollection) As Boolean

        Dim oFilterInputs As FilterContinuous = New FilterContinuous
        Dim oResult As ResultsContinuous = Nothing
        Dim aiLeaveOutStatuses() As Integer
        Dim adLeftElevations() As Single
        Dim adRightElevations() As Single

        Me.ResultsContinuous.Clear()
        oFilterInputs.RQIndex = ZaldaTix.Common.RideQualityIndex.HRI

        ' Converted once before the loop. The threshold is in millimeters per meter, the same unit
        ' FindContinuousDeviations reads the filter output in.
        oFilterInputs.SegmentLength = Me.ContinuousSegmentLength.GetValue(LORDATIX.Units.eUnit.Meters)
        oFilterInputs.Threshold = Me.ContinuousThreshold.GetValue(LORDATIX.Units.eUnit.MillimeterPerMeter)

        For Each oSelection As SelectedProfile In aoSelections
            Dim oSection As ZaldaTix.Common.ExpandedSelection = oSelection.Expand(Me.Files.AsReadOnlyDictionary)
            If Me.ExcludeLeaveOuts Then
                ' Leave-outs are marked using the continuous segment length in meters, whereas
                ' AnalyzeNormal passes 0.
                aiLeaveOutStatuses = ZaldaTix.Common.Utils.MarkLeaveOutsForAnalysis(oSection, Me.ContinuousSegmentLength.GetValue(LORDATIX.Units.eUnit.Meters))
            Else
                ' Without exclusion, every sample gets status 0. For example, a 500-sample section
                ' gives a 500-entry zero array.
                aiLeaveOutStatuses = New Integer(oSection.Section.Length - 1) {}
            End If

            adLeftElevations = oSection.File.GetElevationArray(LORDATIX.Profiles.eChannelType.Left, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)
            adRightElevations = oSection.File.GetElevationArray(LORDATIX.Profiles.eChannelType.Right, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)

            ' Set per selection because each expanded section starts at its own index within its
            ' file.
            oFilterInputs.LocationOffset = oSection.Section.StartIndex
            oFilterInputs.SampleInterval = oSection.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            oFilterInputs.Use250Filter = oSelection.WavelengthFilterInputs.Apply250Filter.GetValue
            oResult = oFilterInputs.RunFilter(adLeftElevations, adRightElevations, aiLeaveOutStatuses)
            If oResult Is Nothing Then
                Return False
            End If


            'Defect count
            FindContinuousDeviations(oResult, oFilterInputs.Threshold)

            'Output segment sets
            ZaldaTix.Common.Globals.CreateSegmentRoutes(oSection.File, oResult.DeviationSegments)

            ' Stored only after the deviation search and route creation have both run on this
            ' result.
            Me.ResultsContinuous.Add(oSelection.Key, oResult)
        Next

        Return Not oResult Is Nothing

    End Function

    ''' <summary>
    ''' Cuts each selection into fixed-length segments, runs the fixed filter on both channels, then
    ''' checks the segments against FixedThreshold and routes them. The result is added to
    ''' ResultsFixed1 before filtering, so a failed run leaves that entry in place, stops the loop
    ''' and returns False. An empty selection set returns True.
    ''' </summary>
    Protected Overrides Function AnalyzeFixed(ByVal aoSelections As ZaldaTix.Common.SelectedProfileCollection) As Boolean

        Dim bFailed As Boolean

        Dim oFilterInputs As FilterFixed = New FilterFixed
        Dim adLeftElevations() As Single
        Dim adRightElevations() As Single
        Dim oResult As ResultsFixed

        Me.ResultsFixed1.Clear()

        oFilterInputs.RQIndex = ZaldaTix.Common.RideQualityIndex.HRI
        Dim oFile As LORDATIX.Profiles.DataFile
        For Each oSelection As SelectedProfile In aoSelections
            oFile = Me.Files.Item(oSelection.FileKey.GetValue)

            oResult = New ResultsFixed
            Me.ResultsFixed1.Add(oSelection.Key, oResult)
            ' Segments are built first, so the filter receives oResult with its SegmentStats
            ' already split at the fixed length in meters. Leave-outs are excluded when
            ' ExcludeLeaveOuts is set.
            ZaldaTix.Common.Globals.CreateSegments(oFile, oSelection.SectionKey.GetValue, Me.FixedSegmentLength.GetValue(LORDATIX.Units.eUnit.Meters), Me.ExcludeLeaveOuts, oResult.SegmentStats)

            adLeftElevations = oFile.GetElevationArray(LORDATIX.Profiles.eChannelType.Left, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)
            adRightElevations = oFile.GetElevationArray(LORDATIX.Profiles.eChannelType.Right, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)

            oFilterInputs.SampleInterval = oFile.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            oFilterInputs.Use250Filter = oSelection.WavelengthFilterInputs.Apply250Filter.GetValue
            If oFilterInputs.RunFilter(adLeftElevations, adRightElevations, oResult) Then
                ' The threshold check and route creation run only after a successful filter pass.
                CheckThreshold(oResult.SegmentStats, Me.FixedThreshold.GetValue)
                ZaldaTix.Common.Globals.CreateSegmentRoutes(oFile, oResult.SegmentStats)
            Else
                bFailed = True
                Exit For
            End If

        Next

        Return Not bFailed

    End Function

    ''' <summary>
    ''' Runs the full filter over each whole selection, with no segmenting, threshold or routing. It
    ''' returns False on the first Nothing result, or when there are no selections.
    ''' </summary>
    Protected Overrides Function AnalyzeNormal(ByVal aoSelections As ZaldaTix.Common.SelectedProfileCollection) As Boolean

        Dim aiLeaveOutStatuses() As Integer
        Dim adLeftElevations() As Single
        Dim adRightElevations() As Single

        Dim oFilterInputs As FilterFull = New FilterFull
        Dim oResult As ResultsFull = Nothing

        Me.ResultsFull1.Clear()
        oFilterInputs.ExcludeLeaveOuts = Me.ExcludeLeaveOuts
        oFilterInputs.RQIndex = ZaldaTix.Common.RideQualityIndex.HRI

        For Each oSelection As SelectedProfile In aoSelections
            Dim oSection As ZaldaTix.Common.ExpandedSelection = oSelection.Expand(Me.Files.AsReadOnlyDictionary)
            If Me.ExcludeLeaveOuts Then
                ' Passes 0 where continuous mode passes its segment length.
                aiLeaveOutStatuses = ZaldaTix.Common.Utils.MarkLeaveOutsForAnalysis(oSection, 0)
            Else
                aiLeaveOutStatuses = New Integer(oSection.Section.Length - 1) {}
            End If

            adLeftElevations = oSection.File.GetElevationArray(LORDATIX.Profiles.eChannelType.Left, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)
            adRightElevations = oSection.File.GetElevationArray(LORDATIX.Profiles.eChannelType.Right, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)

            oFilterInputs.SampleInterval = oSection.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            oFilterInputs.Use250Filter = oSelection.WavelengthFilterInputs.Apply250Filter.GetValue
            oResult = oFilterInputs.RunFilter(adLeftElevations, adRightElevations, aiLeaveOutStatuses)
            If oResult Is Nothing Then
                Return False
            End If

            Me.ResultsFull1.Add(oSelection.Key, oResult)
        Next

        Return Not oResult Is Nothing
    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Searches the cropped filter output, read in millimeters per meter, against a threshold that
    ''' callers pass in the same unit. UncroppedStartIndex and the cropped leave-out statuses are
    ''' passed so found segments line up with that output; they are collected in DeviationSegments.
    ''' Each segment's Value then gets slope units, so it can be read in inches per mile or
    ''' millimeters per meter.
    ''' </summary>
    Private Shared Sub FindContinuousDeviations(ByVal aResult As ResultsContinuous, ByVal aThreshold As Single)
        ZaldaTix.Common.Utils.FindDefectsPeak(aResult.OutputCropped.GetValues(LORDATIX.Units.eUnit.MillimeterPerMeter), aThreshold, True, aResult.UncroppedStartIndex.GetValue, aResult.LeaveOutStatusCropped.GetValues, aResult.DeviationSegments)
        For Each oSegment As ZaldaTix.Common.SegmentStats In aResult.DeviationSegments
            oSegment.Value.InitializeUnits(LORDATIX.Units.eUnit.MillimeterPerMeter, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MillimeterPerMeter)
        Next
    End Sub

#End Region

End Class

End Namespace
