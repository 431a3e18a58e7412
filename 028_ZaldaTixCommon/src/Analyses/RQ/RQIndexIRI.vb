' Runs IRI on one chosen elevation profile of each selection, in continuous, fixed-segment and
' normal modes. Read registers the four settings, loads them from the RQIndex node keyed by IRI,
' and below version 2 copies the continuous values into the fixed ones. Read does not set
' RequiresLeftRight. Each Analyze method reads the profile named by the selection's ProfileKey in
' meters, not a fixed left or right channel, and passes that single array to the filter's
' one-channel overload.
Namespace Analyses.RQ
Public NotInheritable Class RQIndexIRI
    Inherits IRQIndex

#Region " Constructors "

    Friend Sub New(ByVal aoFiles As LORDATIX.Profiles.DataFileCollection)
        MyBase.New(aoFiles)
    End Sub

#End Region

#Region " Protected Methods "

    Protected Friend Overrides Sub Read(ByVal aoParentNode As System.Xml.XPath.IXPathNavigable)
        ' A missing Version attribute leaves this at 1, which triggers the copy below.
        Dim iVer As Integer = 1
        Me.Properties.Add(eProperty.ContinuousThreshold, CStr(eProperty.ContinuousThreshold), LORDATIX.Properties.eDataType.DTSingle)
        Me.Properties.Add(eProperty.ContinuousSegmentLength, CStr(eProperty.ContinuousSegmentLength), LORDATIX.Properties.eDataType.DTSingle)
        Me.Properties.Add(eProperty.FixedThreshold, CStr(eProperty.FixedThreshold), LORDATIX.Properties.eDataType.DTSingle)
        Me.Properties.Add(eProperty.FixedSegmentLength, CStr(eProperty.FixedSegmentLength), LORDATIX.Properties.eDataType.DTSingle)

        Me.ContinuousThreshold.InitializeUnits(False, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MillimeterPerMeter)
        Me.ContinuousSegmentLength.InitializeUnits(False, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
        Me.FixedThreshold.InitializeUnits(False, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MillimeterPerMeter)
        Me.FixedSegmentLength.InitializeUnits(False, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)

        Dim oRoot As System.Xml.XPath.XPathNavigator = aoParentNode.CreateNavigator

        ' Only the child RQIndex node keyed by the numeric IRI value is loaded. Version comes from
        ' the parent node.
        LORDATIX.Properties.XMLReader.LoadData(Me.Properties, oRoot.SelectSingleNode("RQIndex[@Key=" & CStr(ZaldaTix.Common.RideQualityIndex.IRI) & "]"))

        If oRoot.SelectSingleNode("@Version") IsNot Nothing Then
            iVer = CInt(oRoot.SelectSingleNode("@Version").Value)
        End If

        ' Below version 2, the fixed threshold and segment length are overwritten with the
        ' continuous ones, units first, so each number is read against matching units.
        If iVer < 2 Then
            Me.FixedSegmentLength.InitializeUnits(Me.ContinuousSegmentLength)
            Me.FixedSegmentLength.SetValue(Me.ContinuousSegmentLength.GetValue)
            Me.FixedThreshold.InitializeUnits(Me.ContinuousThreshold)
            Me.FixedThreshold.SetValue(Me.ContinuousThreshold.GetValue)
        End If

    End Sub

    ''' <summary>
    ''' Filters each selection continuously, finds stretches of output above the threshold, and
    ''' routes them. It returns False on the first Nothing result, keeping entries added for earlier
    ''' selections. It also returns False when there are no selections.
    ''' </summary>
    Protected Overrides Function AnalyzeContinuous(ByVal aoSelections As ZaldaTix.Common.SelectedProfileCollection) As Boolean

        Dim adElevations() As Single
        Dim aiLeaveOutStatuses() As Integer
        Dim oFilterInputs As FilterContinuous = New FilterContinuous
        Dim oResult As ResultsContinuous = Nothing

        Me.ResultsContinuous.Clear()

        oFilterInputs.RQIndex = ZaldaTix.Common.RideQualityIndex.IRI
        ' Converted once before the loop: the length in meters and the threshold in millimeters
        ' per meter, the unit FindContinuousDeviations reads the output in.
        oFilterInputs.SegmentLength = Me.ContinuousSegmentLength.GetValue(LORDATIX.Units.eUnit.Meters)
        oFilterInputs.Threshold = Me.ContinuousThreshold.GetValue(LORDATIX.Units.eUnit.MillimeterPerMeter)

        For Each oSelection As SelectedProfile In aoSelections
            Dim oSection As ZaldaTix.Common.ExpandedSelection = oSelection.Expand(Me.Files.AsReadOnlyDictionary)
            ' The profile comes from the selection's ProfileKey, so any channel of the file can be
            ' analyzed.
            adElevations = oSection.File.GetElevationArray(oSelection.ProfileKey.GetValue, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)
            If Me.ExcludeLeaveOuts Then
                ' Leave-outs are marked with the continuous segment length in meters.
                aiLeaveOutStatuses = ZaldaTix.Common.Utils.MarkLeaveOutsForAnalysis(oSection, Me.ContinuousSegmentLength.GetValue(LORDATIX.Units.eUnit.Meters))
            Else
                ' Sized from the elevation array rather than the section. Every entry is 0, so
                ' each sample has the same status.
                aiLeaveOutStatuses = New Integer(adElevations.Length - 1) {}
            End If

            ' Set per selection because each section starts at its own index in its file.
            oFilterInputs.LocationOffset = oSection.Section.StartIndex
            oFilterInputs.SampleInterval = oSection.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            oFilterInputs.Use250Filter = oSelection.WavelengthFilterInputs.Apply250Filter.GetValue

            ' The single-array overload filters one profile. Nothing means failure, and the method
            ' stops.
            oResult = oFilterInputs.RunFilter(adElevations, aiLeaveOutStatuses)
            If oResult Is Nothing Then
                Return False
            End If

            'Defect Count
            FindContinuousDeviations(oResult, oFilterInputs.Threshold)

            'Set segments to routing database
            ZaldaTix.Common.Globals.CreateSegmentRoutes(oSection.File, oResult.DeviationSegments)

            ' Stored only after the deviations have been found and routed.
            Me.ResultsContinuous.Add(oSelection.Key, oResult)
        Next

        Return Not oResult Is Nothing
    End Function

    ''' <summary>
    ''' Cuts each selection into fixed-length segments, filters the chosen profile into their
    ''' statistics, then checks them against FixedThreshold and routes them. A failed run stops the
    ''' loop and returns False, leaving its entry in ResultsFixed1. An empty selection set returns
    ''' True.
    ''' </summary>
    Protected Overrides Function AnalyzeFixed(ByVal aoSelections As ZaldaTix.Common.SelectedProfileCollection) As Boolean

        Dim bFailed As Boolean

        Dim oFilterInputs As FilterFixed = New FilterFixed
        Dim adElevations() As Single
        Dim oOutput As ResultsFixed

        Me.ResultsFixed1.Clear()
        Dim oFile As LORDATIX.Profiles.DataFile

        oFilterInputs.RQIndex = ZaldaTix.Common.RideQualityIndex.IRI

        For Each oSelection As SelectedProfile In aoSelections
            oFile = Me.Files.Item(oSelection.FileKey.GetValue)
            oOutput = New ResultsFixed
            ' Added before filtering, so a failed selection still has an entry here.
            Me.ResultsFixed1.Add(oSelection.Key, oOutput)

            ' Segments exist before the filter runs, so it receives oOutput with SegmentStats
            ' already split at the fixed length in meters.
            ZaldaTix.Common.Globals.CreateSegments(oFile, oSelection.SectionKey.GetValue, Me.FixedSegmentLength.GetValue(LORDATIX.Units.eUnit.Meters), Me.ExcludeLeaveOuts, oOutput.SegmentStats)

            adElevations = oFile.GetElevationArray(oSelection.ProfileKey.GetValue, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)

            oFilterInputs.SampleInterval = oFile.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            oFilterInputs.Use250Filter = oSelection.WavelengthFilterInputs.Apply250Filter.GetValue
            ' The threshold check and routing run only after a successful filter pass.
            If oFilterInputs.RunFilter(adElevations, oOutput) Then
                CheckThreshold(oOutput.SegmentStats, Me.FixedThreshold.GetValue)
                ZaldaTix.Common.Globals.CreateSegmentRoutes(oFile, oOutput.SegmentStats)
            Else
                bFailed = True
                Exit For
            End If

        Next

        Return Not bFailed

    End Function

    ''' <summary>
    ''' Runs the full filter over each whole selection's chosen profile, with no segmenting or
    ''' threshold. It returns False on the first Nothing result, or when there are no selections.
    ''' </summary>
    Protected Overrides Function AnalyzeNormal(ByVal aoSelections As ZaldaTix.Common.SelectedProfileCollection) As Boolean


        Dim aiLeaveOutStatuses() As Integer
        Dim adElevations() As Single
        Dim oResult As ResultsFull = Nothing

        Me.ResultsFull1.Clear()
        Dim oFilterInputs As FilterFull = New FilterFull
        oFilterInputs.ExcludeLeaveOuts = Me.ExcludeLeaveOuts
        oFilterInputs.RQIndex = ZaldaTix.Common.RideQualityIndex.IRI

        For Each oSelection As SelectedProfile In aoSelections
            Dim oSection As ZaldaTix.Common.ExpandedSelection = oSelection.Expand(Me.Files.AsReadOnlyDictionary)
            ' The elevations are read before the statuses so their length can size the all-zero
            ' array below.
            adElevations = oSection.File.GetElevationArray(oSelection.ProfileKey.GetValue, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)

            If Me.ExcludeLeaveOuts Then
                ' Normal mode passes 0 where continuous mode passes its segment length.
                aiLeaveOutStatuses = ZaldaTix.Common.Utils.MarkLeaveOutsForAnalysis(oSection, 0)
            Else
                ' Every sample gets status 0; for example, a 500-sample profile gives 500 zeros.
                aiLeaveOutStatuses = New Integer(adElevations.Length - 1) {}
            End If

            oFilterInputs.SampleInterval = oSection.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            oFilterInputs.Use250Filter = oSelection.WavelengthFilterInputs.Apply250Filter.GetValue

            ' ExcludeLeaveOuts is also set on the filter itself, alongside the statuses passed
            ' here.
            oResult = oFilterInputs.RunFilter(adElevations, aiLeaveOutStatuses)
            If oResult Is Nothing Then
                Return False
            End If

            Me.ResultsFull1.Add(oSelection.Key, oResult)
        Next

        ' Only the last result is tested. Earlier failures have already returned.
        Return Not oResult Is Nothing
    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Searches the cropped filter output in millimeters per meter against a threshold in the same
    ''' unit. The uncropped start index and the cropped leave-out statuses align the found segments
    ''' with that output, and the segments are collected in DeviationSegments. Each segment's Value
    ''' then gets slope units for inches per mile or millimeters per meter.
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
