' Computes HRI from both elevation channels together with separate left and right IRI, in fixed
' and normal modes, while continuous mode returns False. Read registers the four settings, loads
' them from the RQIndex node keyed by HRIandIRI and, below version 2, copies the continuous
' settings into the fixed ones. Each analysis clears three parallel result collections and fills
' all three under the same selection key. Collection 1 holds HRI, 2 holds left IRI and 3 holds
' right IRI. One filter object is reused, with its RQIndex switched between runs.
Namespace Analyses.RQ
Public NotInheritable Class RQIndexHRIandIRI
    Inherits IRQIndex

#Region " Constructors "

    Friend Sub New(ByVal aoFiles As LORDATIX.Profiles.DataFileCollection)
        MyBase.New(aoFiles)
    End Sub

#End Region

#Region " Protected Methods "

    Protected Friend Overrides Sub Read(ByVal aoParentNode As System.Xml.XPath.IXPathNavigable)
        ' Stays 1 when the parent node has no Version attribute.
        Dim iVer As Integer = 1

        ' Both channels are needed because the HRI run filters left and right together.
        Me.RequiresLeftRight = True
        Me.Properties.Add(eProperty.ContinuousThreshold, CStr(eProperty.ContinuousThreshold), LORDATIX.Properties.eDataType.DTSingle)
        Me.Properties.Add(eProperty.ContinuousSegmentLength, CStr(eProperty.ContinuousSegmentLength), LORDATIX.Properties.eDataType.DTSingle)
        Me.Properties.Add(eProperty.FixedThreshold, CStr(eProperty.FixedThreshold), LORDATIX.Properties.eDataType.DTSingle)
        Me.Properties.Add(eProperty.FixedSegmentLength, CStr(eProperty.FixedSegmentLength), LORDATIX.Properties.eDataType.DTSingle)

        Me.ContinuousThreshold.InitializeUnits(False, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MillimeterPerMeter)
        Me.ContinuousSegmentLength.InitializeUnits(False, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)
        Me.FixedThreshold.InitializeUnits(False, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MillimeterPerMeter)
        Me.FixedSegmentLength.InitializeUnits(False, LORDATIX.Units.eUnit.Feet, LORDATIX.Units.eUnit.Meters)

        Dim oRoot As System.Xml.XPath.XPathNavigator = aoParentNode.CreateNavigator

        ' Loads from the child node keyed by the combined value, not by HRI or IRI, so these
        ' settings are kept apart from the single-index ones.
        LORDATIX.Properties.XMLReader.LoadData(Me.Properties, oRoot.SelectSingleNode("RQIndex[@Key=" & CStr(ZaldaTix.Common.RideQualityIndex.HRIandIRI) & "]"))

        If oRoot.SelectSingleNode("@Version") IsNot Nothing Then
            iVer = CInt(oRoot.SelectSingleNode("@Version").Value)
        End If

        ' Below version 2, the fixed segment length and threshold take the continuous units and
        ' values. For example, a 100 m continuous length becomes a 100 m fixed length.
        If iVer < 2 Then
            Me.FixedSegmentLength.InitializeUnits(Me.ContinuousSegmentLength)
            Me.FixedSegmentLength.SetValue(Me.ContinuousSegmentLength.GetValue)
            Me.FixedThreshold.InitializeUnits(Me.ContinuousThreshold)
            Me.FixedThreshold.SetValue(Me.ContinuousThreshold.GetValue)
        End If
    End Sub

    ''' <summary>
    ''' Every call fails, so this index has no continuous results.
    ''' </summary>
    Protected Overrides Function AnalyzeContinuous(ByVal aoSelections As ZaldaTix.Common.SelectedProfileCollection) As Boolean
        'There is not a continuous version for the integrated RQ
        Return False
    End Function

    ''' <summary>
    ''' Fills three result sets per selection from one pair of elevation arrays. ResultsFixed1 holds
    ''' HRI, ResultsFixed2 and ResultsFixed3 left and right IRI, all keyed by selection. A failed
    ''' filter run stops the loop and the analysis fails.
    ''' </summary>
    Protected Overrides Function AnalyzeFixed(ByVal aoSelections As ZaldaTix.Common.SelectedProfileCollection) As Boolean

        Dim bFail As Boolean
        Dim oResult As ZaldaTix.Common.Analyses.RQ.ResultsFixed
        Dim adLeftElevations() As Single
        Dim adRightElevations() As Single
        Dim oFilterInputs As FilterFixed = New FilterFixed

        ' All three collections are cleared together so their keys stay in step for this run.
        Me.ResultsFixed1.Clear()
        Me.ResultsFixed2.Clear()
        Me.ResultsFixed3.Clear()

        Dim oFile As LORDATIX.Profiles.DataFile
        For Each oSelection As SelectedProfile In aoSelections

            oFile = Me.Files.Item(oSelection.FileKey.GetValue)

            ' Both channels are read once per selection and shared by the HRI run and the two IRI
            ' runs.
            adLeftElevations = oFile.GetElevationArray(LORDATIX.Profiles.eChannelType.Left, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)
            adRightElevations = oFile.GetElevationArray(LORDATIX.Profiles.eChannelType.Right, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)
            ' The sample interval and filter flag are set once and hold for all three runs of this
            ' selection.
            oFilterInputs.SampleInterval = oFile.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            oFilterInputs.Use250Filter = oSelection.WavelengthFilterInputs.Apply250Filter.GetValue

            'HRI
            oResult = New ZaldaTix.Common.Analyses.RQ.ResultsFixed
            ' Added before filtering, so a failure leaves this entry in ResultsFixed1 with no
            ' matching entries in the other two.
            Me.ResultsFixed1.Add(oSelection.Key, oResult)

            ZaldaTix.Common.Globals.CreateSegments(oFile, oSelection.SectionKey.GetValue, Me.FixedSegmentLength.GetValue(LORDATIX.Units.eUnit.Meters), Me.ExcludeLeaveOuts, oResult.SegmentStats)

            ' Reset to HRI for each selection, because the previous selection's runs left it at
            ' IRI.
            oFilterInputs.RQIndex = ZaldaTix.Common.RideQualityIndex.HRI
            If oFilterInputs.RunFilter(adLeftElevations, adRightElevations, oResult) Then
                CheckThreshold(oResult.SegmentStats, Me.FixedThreshold.GetValue)
                ZaldaTix.Common.Globals.CreateSegmentRoutes(oFile, oResult.SegmentStats)
            Else
                bFail = True
                Exit For
            End If

            'Left
            oFilterInputs.RQIndex = ZaldaTix.Common.RideQualityIndex.IRI
            ' RQIndex stays IRI from here through the right-channel run.
            oResult = New ZaldaTix.Common.Analyses.RQ.ResultsFixed
            Me.ResultsFixed2.Add(oSelection.Key, oResult)

            ' Each result gets its own segment list, built from the same file, section and length
            ' as the HRI one.
            ZaldaTix.Common.Globals.CreateSegments(oFile, oSelection.SectionKey.GetValue, Me.FixedSegmentLength.GetValue(LORDATIX.Units.eUnit.Meters), Me.ExcludeLeaveOuts, oResult.SegmentStats)

            ' The one-array overload filters a single channel, here the left.
            If oFilterInputs.RunFilter(adLeftElevations, oResult) Then
                CheckThreshold(oResult.SegmentStats, Me.FixedThreshold.GetValue)
                ZaldaTix.Common.Globals.CreateSegmentRoutes(oFile, oResult.SegmentStats)
            Else
                bFail = True
                Exit For
            End If

            'Right
            oResult = New ZaldaTix.Common.Analyses.RQ.ResultsFixed
            ' Right-channel IRI goes to the third collection under the same key.
            Me.ResultsFixed3.Add(oSelection.Key, oResult)

            ' Segments are built again so right-channel statistics do not land in the left
            ' result's list.
            ZaldaTix.Common.Globals.CreateSegments(oFile, oSelection.SectionKey.GetValue, Me.FixedSegmentLength.GetValue(LORDATIX.Units.eUnit.Meters), Me.ExcludeLeaveOuts, oResult.SegmentStats)
            ' The filter still runs as IRI, so only the elevation array differs from the left run.
            If oFilterInputs.RunFilter(adRightElevations, oResult) Then
                CheckThreshold(oResult.SegmentStats, Me.FixedThreshold.GetValue)
                ZaldaTix.Common.Globals.CreateSegmentRoutes(oFile, oResult.SegmentStats)
            Else
                bFail = True
                Exit For
            End If
        Next

        ' An empty selection set returns True.
        Return Not bFail
    End Function

    ''' <summary>
    ''' Runs the full filter three times per selection, HRI on both channels and then IRI on each
    ''' channel, with no segmenting or threshold.
    ''' </summary>
    Protected Overrides Function AnalyzeNormal(ByVal aoSelections As ZaldaTix.Common.SelectedProfileCollection) As Boolean
        Dim adLeftElevations() As Single
        Dim adRightElevations() As Single
        Dim aiLeaveOutStatuses() As Integer
        Dim oResult As ZaldaTix.Common.Analyses.RQ.ResultsFull = Nothing
        Dim oFilterInputs As FilterFull = New FilterFull

        ' Cleared together so the three collections describe the same run.
        Me.ResultsFull1.Clear()
        Me.ResultsFull2.Clear()
        Me.ResultsFull3.Clear()
        ' This value is replaced inside the loop before each run: HRI for the paired run, then IRI
        ' for the left and right runs.
        oFilterInputs.RQIndex = ZaldaTix.Common.RideQualityIndex.IRI
        oFilterInputs.ExcludeLeaveOuts = Me.ExcludeLeaveOuts

        For Each oSelection As SelectedProfile In aoSelections
            Dim oSection As ZaldaTix.Common.ExpandedSelection = oSelection.Expand(Me.Files.AsReadOnlyDictionary)
            adLeftElevations = oSection.File.GetElevationArray(LORDATIX.Profiles.eChannelType.Left, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)
            adRightElevations = oSection.File.GetElevationArray(LORDATIX.Profiles.eChannelType.Right, oSelection.SectionKey.GetValue, LORDATIX.Units.eUnit.Meters)
            ' Leave-outs are marked with segment length 0, as in normal mode elsewhere. The same
            ' statuses are used for all three runs.
            If Me.ExcludeLeaveOuts Then
                aiLeaveOutStatuses = ZaldaTix.Common.Utils.MarkLeaveOutsForAnalysis(oSection, 0)

            Else
                ' Without exclusion, the statuses are an all-zero array the length of the section.
                aiLeaveOutStatuses = New Integer(oSection.Section.Length - 1) {}
            End If

            oFilterInputs.SampleInterval = oSection.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            oFilterInputs.Use250Filter = oSelection.WavelengthFilterInputs.Apply250Filter.GetValue

            'HRI
            oFilterInputs.RQIndex = ZaldaTix.Common.RideQualityIndex.HRI

            ' Both channels share one leave-out array, which must cover the section's samples.
            oResult = oFilterInputs.RunFilter(adLeftElevations, adRightElevations, aiLeaveOutStatuses)
            If oResult Is Nothing Then
                Return False
            End If

            Me.ResultsFull1.Add(oSelection.Key, oResult)

            'IRI
            oFilterInputs.RQIndex = ZaldaTix.Common.RideQualityIndex.IRI

            'Left
            oResult = oFilterInputs.RunFilter(adLeftElevations, aiLeaveOutStatuses)
            ' Returning here leaves ResultsFull1 with an entry for this selection that
            ' ResultsFull2 and ResultsFull3 lack.
            If oResult Is Nothing Then
                Return False
            End If

            ' Left IRI is kept in the second collection.
            Me.ResultsFull2.Add(oSelection.Key, oResult)

            'Right
            oResult = oFilterInputs.RunFilter(adRightElevations, aiLeaveOutStatuses)
            ' A failed right run returns False after the HRI and left entries for this selection
            ' have already been stored.
            If oResult Is Nothing Then
                Return False
            End If

            ' The third collection holds right-channel IRI.
            Me.ResultsFull3.Add(oSelection.Key, oResult)
        Next

        ' Only the last right-channel result is tested, so an empty selection set gives False.
        Return Not oResult Is Nothing
    End Function

#End Region

End Class
End Namespace
