' Builds the chart data and tables that an OWL analysis displays: WIM index series before and
' after grinding, the grinding locations of the selected strategy, the acceptable segments of a
' result set, and the list of selected file sections. The first three methods expand the
' analysis's first selected profile against its files to reach the source file, then turn sample
' indexes into locations or distances from that file. CreateSelectionTable expands every selected
' profile instead. The class holds no state and is used only through its shared methods.
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Properties
Imports ZaldaTix.Common.Analyses.Grinding

Namespace Analyses.OWL
Public NotInheritable Class Tables

#Region "Private Constructor"
    ''' <summary>
    ''' Private and empty so the class cannot be instantiated.
    ''' </summary>
    Private Sub New()

    End Sub
#End Region 'Private Constructor

#Region "Collect Data Methods"
    ''' <summary>
    ''' Gets the continuous profile values for the plot control if a continuous section is selected
    ''' </summary>
    ''' <param name="aoAnalysis">Continuous Analysis from which to take the profiles</param>
    ''' <returns>ChartTable</returns>
    Public Shared Function CollectContinuousProfiles(ByVal aoAnalysis As Analysis) As ChartTable
        Dim adValues() As Single
        Dim asUnitKey As String = String.Empty
        Dim oUnit As Unit
        Dim oStats As New ChartTable
        Dim oSelection As ExpandedSelection

        ' Requires at least one selected profile; only the first one supplies the file used for
        ' locations.
        oSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)
        ' The unit is read from the before-grinding WIM property and reused for the after-grinding
        ' series, so both value columns use the same unit. With no unit, the title suffix stays
        ' empty.
        With DirectCast(aoAnalysis.BeforeGrindingResults.WIMIndexCropped, LORDATIX.Properties.IPropertyNumeric)
            oUnit = .Unit
            If oUnit IsNot Nothing Then asUnitKey = oUnit.ToString(eUnitFormat.Abbreviated)
        End With

        ' Titles and Values are filled in pairs, a location column followed by its WIM index
        ' column. Location values come from the uncropped start and stop indexes of the same
        ' results object.
        oStats.Titles.Add(Application.Project.LocationText)
        oStats.Values.Add(Globals.GetLocations(oSelection.File, aoAnalysis.BeforeGrindingResults.UncroppedStartIndex.GetValue, aoAnalysis.BeforeGrindingResults.UncroppedStopIndex.GetValue))
        adValues = aoAnalysis.BeforeGrindingResults.WIMIndexCropped.GetValues(oUnit)
        oStats.Titles.Add(My.Resources.Strings.NoGrinding & KeySeparator & My.Resources.Strings.WIMIndex & asUnitKey)
        oStats.Values.Add(adValues)

        ' A second pair is added only when the analysis has been ground, giving four entries
        ' instead of two.
        If aoAnalysis.Ground Then
            oStats.Titles.Add(Application.Project.LocationText)
            oStats.Values.Add(Globals.GetLocations(oSelection.File, aoAnalysis.AfterGrindingResults.UncroppedStartIndex.GetValue, aoAnalysis.AfterGrindingResults.UncroppedStopIndex.GetValue))
            adValues = aoAnalysis.AfterGrindingResults.WIMIndexCropped.GetValues(oUnit)
            oStats.Titles.Add(My.Resources.Strings.AfterGrinding & KeySeparator & My.Resources.Strings.WIMIndex & asUnitKey)
            oStats.Values.Add(adValues)
        End If

        Return oStats
    End Function

    Public Shared Function CreateGrindingLocationsTable(ByVal aoAnalysis As Analysis, ByVal abUseShortColumns As Boolean) As Data.DataTable
        Dim adrTable As Data.DataRow
        Dim oFormatInfo As Globalization.NumberFormatInfo
        Dim oSelection As ExpandedSelection
        Dim oSourceFile As File
        Dim oTable As Data.DataTable
        Dim sExtProp As String
        Dim sSeparator As String
        Dim sHeadHeight As String

        ' Short columns put each header's parts on separate lines; otherwise the parts are joined
        ' by KeySeparator on one line.
        If abUseShortColumns Then
            sSeparator = LORDATIX.ControlChars.CrLf
        Else
            sSeparator = KeySeparator
        End If

        oTable = New Data.DataTable()
        oTable.Locale = Globalization.CultureInfo.CurrentCulture
        ' Without a selected strategy the default capacity is kept.
        If aoAnalysis.GrindingSetup.SelectedStrategy IsNot Nothing Then
            oTable.MinimumCapacity = aoAnalysis.GrindingSetup.SelectedStrategy.GrindingLocations.Count
        End If

        ' Columns are added in a fixed order, and the row code below writes them by position: 0
        ' enabled, 1 start, 2 stop, 3 direction, 4 head height, 5 warning, 6 key, 7 length.
        ' Inserting a column here shifts those indexes.
        oTable.Columns.Add(Globals.Keys.Enabled, GetType(Boolean)).Caption = My.Resources.Strings.Enabled
        ' The number format attached to the start and stop columns depends on whether mileposts
        ' are used and, if not, on the project distance unit. It is stored under extended property
        ' key 0 for whatever displays the table.
        If Application.Project.UsingMileposts.GetValue Then
            oFormatInfo = Globals.CreateNumberFormatInfo(5)
        Else
            Select Case Application.Project.DistanceUnit
                Case eUnit.Feet
                    oFormatInfo = Globals.CreateNumberFormatInfo(2)
                Case eUnit.Meters
                    oFormatInfo = Globals.CreateNumberFormatInfo(3)
                Case eUnit.Miles
                    oFormatInfo = Globals.CreateNumberFormatInfo(5)
                Case eUnit.Kilometers
                    oFormatInfo = Globals.CreateNumberFormatInfo(5)
            End Select
        End If
        With oTable.Columns.Add(Globals.Keys.StartLocation, GetType(Single))
            .Caption = My.Resources.Strings.LocationStart & sSeparator & Application.Project.LocationText
            .ExtendedProperties.Add(0, oFormatInfo)
        End With
        With oTable.Columns.Add(Globals.Keys.StopLocation, GetType(Single))
            .Caption = My.Resources.Strings.LocationStop & sSeparator & Application.Project.LocationText
            .ExtendedProperties.Add(0, oFormatInfo)
        End With
        oTable.Columns.Add(Globals.Keys.GrindingDirection, GetType(ListItem(Of GrindingDirection.eGrindingDirection))).Caption = My.Resources.Strings.GrindingDirection
        ' The head height caption and format follow the analysis unit system: millimetres when
        ' metric, inches otherwise.
        If aoAnalysis.UsingMetric Then
            sHeadHeight = My.Resources.Strings.HeadHeight & sSeparator & UnitConversion.Unit(eUnit.Millimeters).ToString(eUnitFormat.Brackets)
            oFormatInfo = Globals.CreateNumberFormatInfo(0)
        Else
            sHeadHeight = My.Resources.Strings.HeadHeight & sSeparator & UnitConversion.Unit(eUnit.Inch).ToString(eUnitFormat.Brackets)
            oFormatInfo = Globals.CreateNumberFormatInfo(2)
        End If
        With oTable.Columns.Add(Globals.Keys.HeadHeight, GetType(Single))
            .Caption = sHeadHeight
            .ExtendedProperties.Add(0, oFormatInfo)
        End With
        oTable.Columns.Add(Globals.Keys.Warning, GetType(String)).Caption = My.Resources.Strings.Warning
        oTable.Columns.Add(Globals.Keys.Key, GetType(String))
        ' The length column holds text and is headed in metres or feet by the same flag.
        If aoAnalysis.UsingMetric Then
            sExtProp = My.Resources.Strings.Length & sSeparator & UnitConversion.Unit(eUnit.Meters).ToString(eUnitFormat.Brackets)
        Else
            sExtProp = My.Resources.Strings.Length & sSeparator & UnitConversion.Unit(eUnit.Feet).ToString(eUnitFormat.Brackets)
        End If
        oTable.Columns.Add(Globals.Keys.Location, GetType(String)).Caption = sExtProp

        ' Count and Length are integers used as conditions. Rows are filled only when there is a
        ' selected profile, the strategy key is not empty, and the analysis has been run.
        If aoAnalysis.SelectedProfiles.Count AndAlso aoAnalysis.GrindingSetup.StrategyKey.GetValue.Length AndAlso aoAnalysis.Analyzed Then
            oSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)
            oSourceFile = oSelection.File

            For Each oLocation As GrindingLocation In aoAnalysis.GrindingSetup.SelectedStrategy.GrindingLocations
                adrTable = oTable.Rows.Add
                adrTable.Item(0) = oLocation.Enabled.GetValue
                ' Start and stop are shown as mileposts or as distance in the project unit, both
                ' looked up by the location's sample indexes.
                If Application.Project.UsingMileposts.GetValue Then
                    adrTable.Item(1) = CSng(oSourceFile.Mileposts.GetValue(oLocation.StartIndex.GetValue))
                    adrTable.Item(2) = CSng(oSourceFile.Mileposts.GetValue(oLocation.StopIndex.GetValue))
                Else
                    adrTable.Item(1) = CSng(oSourceFile.Distance.GetValue(oLocation.StartIndex.GetValue))
                    adrTable.Item(2) = CSng(oSourceFile.Distance.GetValue(oLocation.StopIndex.GetValue))
                End If
                ' Length is the distance at the stop index minus the distance at the start index,
                ' in metres or feet, formatted to five significant digits. For example, stop
                ' 1234.567 m and start 1000 m give 234.567, shown as 234.57.
                If aoAnalysis.UsingMetric Then
                    adrTable.Item(7) = (oSourceFile.Distance.GetValue(oLocation.StopIndex.GetValue, eUnit.Meters) - oSourceFile.Distance.GetValue(oLocation.StartIndex.GetValue, eUnit.Meters)).ToString("G5", Globalization.CultureInfo.CurrentCulture)
                Else
                    adrTable.Item(7) = (oSourceFile.Distance.GetValue(oLocation.StopIndex.GetValue, eUnit.Feet) - oSourceFile.Distance.GetValue(oLocation.StartIndex.GetValue, eUnit.Feet)).ToString("G5", Globalization.CultureInfo.CurrentCulture)
                End If
                ' Stored as a ListItem that pairs the display text with the enum value, matching
                ' the column type declared above.
                adrTable.Item(3) = New ListItem(Of GrindingDirection.eGrindingDirection)(oLocation.Direction.ToString, oLocation.Direction.GetValue)
                adrTable.Item(4) = oLocation.HeadHeight.GetValue
                If oLocation.DeepGrindingWarning.GetValue Then
                    adrTable.Item(5) = My.Resources.Strings.DeepGrinding
                Else
                    adrTable.Item(5) = My.Resources.Strings.NotApplicable
                End If
                ' Stores the location key so a row can be traced back to its GrindingLocation.
                adrTable.Item(6) = oLocation.Key
            Next
        End If

        Return oTable
    End Function

    Public Shared Function CreateResultsTable(ByVal aoAnalysis As Analysis, ByVal aoResults As Results, ByVal asHeaderSeparator As String) As Data.DataTable
        Dim oSourceFile As File
        Dim adrTable As Data.DataRow
        Dim oFormatInfo As Globalization.NumberFormatInfo
        Dim oTable As New Data.DataTable
        Dim oSelection As ExpandedSelection

        oTable.Locale = Globalization.CultureInfo.CurrentCulture

        ' Column names are the captions themselves, joined with the caller's separator; only start
        ' and stop columns exist.
        oTable.Columns.Add(My.Resources.Strings.LocationStart & asHeaderSeparator & Application.Project.LocationText, GetType(Single))
        oTable.Columns.Add(My.Resources.Strings.LocationStop & asHeaderSeparator & Application.Project.LocationText, GetType(Single))
        ' Mileposts get a fixed format; otherwise the format is built from the project distance
        ' unit.
        If Application.Project.UsingMileposts.GetValue Then
            oFormatInfo = Globals.CreateNumberFormatInfo(4)
            oTable.Columns(0).ExtendedProperties.Add(0, oFormatInfo)
            oTable.Columns(1).ExtendedProperties.Add(0, oFormatInfo)
        Else
            oFormatInfo = Globals.CreateNumberFormatInfo(Application.Project.DistanceUnit)
            oTable.Columns(0).ExtendedProperties.Add(0, oFormatInfo)
            oTable.Columns(1).ExtendedProperties.Add(0, oFormatInfo)
        End If
        ' Adds one row per acceptable segment, with its start and stop sample indexes converted to
        ' locations in the first selected profile's file. An empty segment list gives a table with
        ' columns only.
        oSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)
        oSourceFile = oSelection.File
        For Each oSegment As SegmentStats In aoResults.AcceptableSegments
            adrTable = oTable.Rows.Add
            adrTable.Item(0) = Globals.GetLocationValue(oSourceFile, oSegment.StartIndex.GetValue)
            adrTable.Item(1) = Globals.GetLocationValue(oSourceFile, oSegment.StopIndex.GetValue)
        Next

        Return oTable
    End Function

    Public Shared Function CreateSelectionTable(ByVal aoAnalysis As IAnalysis) As Data.DataTable
        Dim oTable As New Data.DataTable
        Dim oSelection As ExpandedSelection
        Dim adrTable As Data.DataRow

        oTable.Locale = Globalization.CultureInfo.CurrentCulture
        oTable.Columns.Add(My.Resources.Strings.File, GetType(String))
        oTable.Columns.Add(My.Resources.Strings.Section, GetType(String))

        ' Unlike the other methods, this loop expands every selected profile, giving one row per
        ' profile with its file and section names.
        For Each oSelectedProfile As SelectedProfile In aoAnalysis.SelectedProfiles
            oSelection = oSelectedProfile.Expand(aoAnalysis.FilesReadOnly)
            adrTable = oTable.Rows.Add
            adrTable.Item(0) = oSelection.File.Name
            adrTable.Item(1) = oSelection.Section.Name
        Next

        Return oTable
    End Function
#End Region 'Collect Data Methods
End Class
End Namespace
