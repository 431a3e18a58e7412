' Builds the data tables and chart series that present SAM analysis results: grinding locations,
' continuous RQ segments (optionally with route coordinates), fixed-segment statistics, histograms
' and the list of selected files and sections. Each builder creates its columns first, storing a
' NumberFormatInfo under ExtendedProperties key 0 on formatted numeric columns, then fills rows by
' column position, so column order and row filling must change together. Locations come from the
' file of the first selected profile only. The coordinate table extends the continuous table's
' rows in place, and eSAMContinuousTableColumn names the resulting positions.
Namespace Analyses.SAM

    Public NotInheritable Class Tables

        Private Sub New()
            'prevent creation of a default instance of an object from this class
        End Sub

        ''' ----------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Collects profiles for a ViewAll plot
        ''' </summary>
        ''' <param name="aoAnalysis">The Analysis used in the Continuous RQ Analysis used in the table</param>
        ''' <param name="aoResults">The Continuous RQ results object used in the table</param>
        ''' <param name="asPrefix">The prefix for a profile name (used for charting continuous)</param>
        ''' <returns>A chart table with profiles to plot</returns>
        ''' ----------------------------------------------------------------------------------------------------
        Public Shared Function CollectContinuousProfiles(ByVal aoAnalysis As Analysis, ByVal aoResults As RQ.ResultsContinuous, ByVal asPrefix As String) As ChartTable
            ' Stays empty when the short threshold has no unit, so the second title is then just
            ' the prefix.
            Dim lsSAMStatName As String = String.Empty
            Dim loChartTable As New ChartTable
            ' The unit always comes from the short threshold, and the cropped output below is
            ' converted into this same unit so the values agree with the title.
            Dim loStatUnit As LORDATIX.Unit = CType(aoAnalysis.SelectedAnalysis.ShortThreshold, LORDATIX.Properties.IPropertyNumeric).Unit
            If loStatUnit IsNot Nothing Then lsSAMStatName = " " + loStatUnit.ToString(LORDATIX.eUnitFormat.AbbreviationInParentheses)
            Dim loResultRQC As RQ.ResultsContinuous
            Dim lafData As Single()

            'NOTE: This plot will only plot data for the first primary profile, even if multiple primary profiles were selected
            'as input selections.  
            loResultRQC = aoResults
            ' Titles and Values are added in pairs, so title i names series i: first the location
            ' axis from GetLocations, given the first selected profile's file and the uncropped
            ' start and stop indices, then the cropped output.
            loChartTable.Titles.Add(asPrefix + " " + Application.Project.LocationText)
            loChartTable.Values.Add(GetLocations(aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly).File, loResultRQC.UncroppedStartIndex.GetValue, loResultRQC.UncroppedStopIndex.GetValue))
            lafData = loResultRQC.OutputCropped.GetValues(loStatUnit)
            ' With a unit present this title is the prefix followed by a space and the unit
            ' abbreviation in parentheses.
            loChartTable.Titles.Add(asPrefix + lsSAMStatName)
            loChartTable.Values.Add(lafData)

            Return loChartTable
        End Function

        ''' <summary>
        ''' Builds the grid for the selected grinding strategy, one row per grinding location, and
        ''' returns only the columns while the analysis lacks a profile, a strategy key or results.
        ''' </summary>
        Public Shared Function CreateGrindingLocationsTable(ByVal aoAnalysis As Analysis, ByVal abUseShortColumns As Boolean) As Data.DataTable
            Dim lsFieldSeparator As String
            ' Short columns put a line break between caption parts so a header wraps onto two
            ' lines; otherwise a space joins them.
            If abUseShortColumns Then
                lsFieldSeparator = ControlChars.CrLf
            Else
                lsFieldSeparator = " "
            End If

            Dim loDataTable As New Data.DataTable
            loDataTable.Locale = Globalization.CultureInfo.CurrentCulture
            ' MinimumCapacity only pre-sizes row storage and is skipped when no strategy is
            ' selected.
            If aoAnalysis.SelectedGrindingStrategy IsNot Nothing Then
                loDataTable.MinimumCapacity = aoAnalysis.SelectedGrindingStrategy.GrindingLocations.Count
            End If

            'create the columns in the table
            Dim loColumn As Data.DataColumn
            Dim lsColumnName As String 'name of column
            Dim lsCaption As String 'caption for display
            Dim loNumberFormat As Globalization.NumberFormatInfo

            lsColumnName = "Enabled"
            lsCaption = Languages.My.Resources.Strings.Enabled
            loColumn = loDataTable.Columns.Add(lsColumnName, GetType(Boolean))
            loColumn.Caption = lsCaption

            ' Start and stop share one format, chosen first by milepost display and then by
            ' project distance unit; miles and nautical miles get the same setting as mileposts.
            If Application.Project.UsingMileposts.GetValue Then
                loNumberFormat = CreateNumberFormatInfo(5)
            Else
                Select Case Application.Project.DistanceUnit
                    Case LORDATIX.eUnit.Foot
                        loNumberFormat = CreateNumberFormatInfo(2)
                    Case LORDATIX.eUnit.Meter
                        loNumberFormat = CreateNumberFormatInfo(3)
                    Case LORDATIX.eUnit.Mile, LORDATIX.eUnit.NauticMile
                        loNumberFormat = CreateNumberFormatInfo(5)
                End Select
            End If
            ' Rows are written by position (0 enabled, 1 start, 2 stop, 3 direction, 4 head
            ' height, 5 warning, 6 key, 7 length), so inserting or reordering a column here means
            ' changing the row fill below as well.
            lsColumnName = "StartLocation"
            lsCaption = Languages.My.Resources.Strings.LocationStart + lsFieldSeparator + Application.Project.LocationText
            loColumn = loDataTable.Columns.Add(lsColumnName, GetType(Single))
            loColumn.Caption = lsCaption
            loColumn.ExtendedProperties.Add(0, loNumberFormat)

            lsColumnName = "StopLocation"
            lsCaption = Languages.My.Resources.Strings.LocationStop + lsFieldSeparator + Application.Project.LocationText
            loColumn = loDataTable.Columns.Add(lsColumnName, GetType(Single))
            loColumn.Caption = lsCaption
            loColumn.ExtendedProperties.Add(0, loNumberFormat)

            lsColumnName = "GrindingDirection"
            lsCaption = Languages.My.Resources.Strings.GrindingDirection
            ' Direction is held as a ListItem pairing display text with the enum value, so a grid
            ' can show text while keeping the value.
            loColumn = loDataTable.Columns.Add(lsColumnName, GetType(LORDATIX.ListItem(Of Common.Analyses.Grinding.GrindingDirection.eGrindingDirection)))
            loColumn.Caption = lsCaption

            Dim lsHeadHeightCaption As String
            ' Head height caption and format follow the analysis metric setting, millimetres or
            ' inches, independently of the project distance unit used for the location columns.
            If aoAnalysis.UsingMetric Then
                lsHeadHeightCaption = Languages.My.Resources.Strings.HeadHeight + lsFieldSeparator + LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.Millimeter).ToString(LORDATIX.eUnitFormat.Abbreviation)
                loNumberFormat = CreateNumberFormatInfo(0)
            Else
                lsHeadHeightCaption = Languages.My.Resources.Strings.HeadHeight + lsFieldSeparator + LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.Inch).ToString(LORDATIX.eUnitFormat.Abbreviation)
                loNumberFormat = CreateNumberFormatInfo(2)
            End If
            lsColumnName = "HeadHeight"
            loColumn = loDataTable.Columns.Add(lsColumnName, GetType(Single))
            loColumn.Caption = lsHeadHeightCaption
            loColumn.ExtendedProperties.Add(0, loNumberFormat)

            lsColumnName = "DeepGrindingWarning"
            lsCaption = Languages.My.Resources.Strings.Warning
            loColumn = loDataTable.Columns.Add(lsColumnName, GetType(String))
            loColumn.Caption = lsCaption

            ' No caption is set, so the caption defaults to the column name; each row stores its
            ' grinding location's key here.
            lsColumnName = "Key"
            loColumn = loDataTable.Columns.Add(lsColumnName, GetType(String))

            Dim lsLengthCaption As String
            If aoAnalysis.UsingMetric Then
                lsLengthCaption = Languages.My.Resources.Strings.Length + lsFieldSeparator + LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.Meter).ToString(LORDATIX.eUnitFormat.Abbreviation)
            Else
                lsLengthCaption = Languages.My.Resources.Strings.Length + lsFieldSeparator + LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.Foot).ToString(LORDATIX.eUnitFormat.Abbreviation)
            End If
            ' Length is a pre-formatted string rather than a number, so it shows as computed but
            ' sorts as text.
            lsColumnName = "Length"
            loColumn = loDataTable.Columns.Add(lsColumnName, GetType(String))
            loColumn.Caption = lsLengthCaption

            ' These early returns still hand back the full column set, so a bound grid keeps its
            ' headers when there is nothing to list.
            If aoAnalysis.SelectedProfiles.Count = 0 OrElse aoAnalysis.GrindingStrategyKey.GetValue.Length = 0 Then
                Return loDataTable
            End If
            If Not aoAnalysis.Analyzed Then
                Return loDataTable
            End If

            Dim loRow As Data.DataRow
            ' Every grinding location's indices are mapped through the first selected profile's
            ' file only.
            Dim loExpandedSelection As ExpandedSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)
            Dim loFile As LORDATIX.Profiles.File = loExpandedSelection.File

            For Each loGrindingLocation In aoAnalysis.SelectedGrindingStrategy.GrindingLocations
                loRow = loDataTable.Rows.Add()
                loRow(0) = loGrindingLocation.Enabled.GetValue 'enabled
                ' Start and stop show mileposts or distances in the project unit, converted to
                ' Single to match the column type.
                If Application.Project.UsingMileposts.GetValue Then
                    loRow(1) = Convert.ToSingle(loFile.Mileposts.GetValue(loGrindingLocation.StartIndex.GetValue)) 'start location in milepost
                    loRow(2) = Convert.ToSingle(loFile.Mileposts.GetValue(loGrindingLocation.StopIndex.GetValue)) 'stop location in milepost
                Else
                    loRow(1) = Convert.ToSingle(loFile.Distance.GetValue(loGrindingLocation.StartIndex.GetValue))
                    loRow(2) = Convert.ToSingle(loFile.Distance.GetValue(loGrindingLocation.StopIndex.GetValue))
                End If
                ' Length is always taken from distances in metres or feet, even when start and
                ' stop show mileposts, and formatted N2 in the current culture; for example start
                ' 100 m and stop 112.5 m give "12.50", and N2 adds group separators, so 1234.5
                ' gives "1,234.50" in an English culture.
                If aoAnalysis.UsingMetric Then
                    loRow(7) = CType(loFile.Distance.GetValue(loGrindingLocation.StopIndex.GetValue, LORDATIX.eUnit.Meter) - loFile.Distance.GetValue(loGrindingLocation.StartIndex.GetValue, LORDATIX.eUnit.Meter), Single).ToString("N2", Globalization.CultureInfo.CurrentCulture) 'cast and add length
                Else
                    loRow(7) = CType(loFile.Distance.GetValue(loGrindingLocation.StopIndex.GetValue, LORDATIX.eUnit.Foot) - loFile.Distance.GetValue(loGrindingLocation.StartIndex.GetValue, LORDATIX.eUnit.Foot), Single).ToString("N2", Globalization.CultureInfo.CurrentCulture) 'cast and add length
                End If
                loRow(3) = New LORDATIX.ListItem(Of Analyses.Grinding.GrindingDirection.eGrindingDirection)(loGrindingLocation.Direction.ToString, loGrindingLocation.Direction.GetValue) 'grinding direction
                loRow(4) = loGrindingLocation.HeadHeight.GetValue 'head height
                ' The warning column holds localized text rather than the Boolean, so code reading
                ' it back must compare against the same resource strings.
                Dim lbDeepGrindWarn As Boolean = loGrindingLocation.DeepGrindingWarning.GetValue
                If lbDeepGrindWarn Then
                    loRow(5) = Languages.My.Resources.Strings.DeepGrinding 'deep grinding warning
                Else
                    loRow(5) = Languages.My.Resources.Strings.NotApplicable 'no deep grinding warning
                End If
                loRow(6) = loGrindingLocation.Key 'key
            Next loGrindingLocation

            Return loDataTable
        End Function

        '''<summary>Used only for testing and examples. Creates a basic table for RQ Continuous Histogram analysis.</summary> 
        Public Shared Function CreateHistogramTable(ByVal aoAnalysis As Analysis, ByVal aiContinuousType As eContinuousType, ByVal aiItemNumber As eSAMResultItemNumber, ByVal asHeaderSeparator As String) As Data.DataTable
            ' Bin bounds go in the first two columns, then the no-grinding statistic and distance,
            ' and, for grinded analyses, the after-grinding statistic and distance; rows run from
            ' the highest bin down.
            Dim lsCaption As String
            Dim loRow As Data.DataRow
            Dim loDataTable As New Data.DataTable
            loDataTable.Locale = Globalization.CultureInfo.CurrentCulture
            Dim loNumberFormat As Globalization.NumberFormatInfo
            Dim loShortHistResults As HistogramResults
            Dim loLongHistResults As HistogramResults
            Dim loThreshold As LORDATIX.Properties.TGSingle
            ' The threshold picked by continuous type supplies the display format and unit of the
            ' two bound columns.
            Select Case aiContinuousType
                Case eContinuousType.ShortContinuous
                    loThreshold = aoAnalysis.SelectedAnalysis.ShortThreshold
                Case eContinuousType.LongContinuous
                    loThreshold = aoAnalysis.SelectedAnalysis.LongThreshold
            End Select
            loNumberFormat = loThreshold.DisplayFormat
            lsCaption = asHeaderSeparator
            If loThreshold.HasUnits Then lsCaption += loThreshold.Unit.ToString(LORDATIX.eUnitFormat.Abbreviation)
            ' Both bound columns are typed Object so a cell can hold a number or a ≥/≤ symbol;
            ' column 0 carries upper bounds and column 1 lower bounds.
            Dim loMaxColumn As Data.DataColumn = loDataTable.Columns.Add("Max " + ControlChars.CrLf + "RQ " + aoAnalysis.RQIndex.ToString + lsCaption, GetType(Object))
            loMaxColumn.ExtendedProperties.Add(0, loNumberFormat)
            Dim loMinColumn As Data.DataColumn = loDataTable.Columns.Add("Min " + ControlChars.CrLf + "RQ " + aoAnalysis.RQIndex.ToString + lsCaption, GetType(Object))
            loMinColumn.ExtendedProperties.Add(0, loNumberFormat)
            ' Results requested with grinding False feed columns 2 and 3 and also decide the bin
            ' count and the capping flags for the whole table.
            loShortHistResults = aoAnalysis.Results.RQContinuous(aiItemNumber, False, aiContinuousType).HistogramResults

            loNumberFormat = CreateNumberFormatInfo(2)
            lsCaption = Languages.My.Resources.Strings.NoGrinding + asHeaderSeparator + "SAM (avg)"
            loDataTable.Columns.Add(lsCaption, GetType(Single)).ExtendedProperties.Add(0, loNumberFormat)

            loNumberFormat = CreateNumberFormatInfo(0)
            ' The distance caption takes its unit from the no-grinding TotalDistanceBad property.
            lsCaption = Languages.My.Resources.Strings.NoGrinding + asHeaderSeparator + loShortHistResults.TotalDistanceBad.Unit.ToString(LORDATIX.eUnitFormat.Abbreviation)
            loDataTable.Columns.Add(lsCaption, GetType(Single)).ExtendedProperties.Add(0, loNumberFormat)
            ' Columns 4 and 5 exist only for grinded analyses, and the row fill writes them only
            ' under the same check.
            If aoAnalysis.Grinded Then
                ' Results requested with grinding True are read with the same bin index, so both
                ' histograms need the same number of bins.
                loLongHistResults = aoAnalysis.Results.RQContinuous(aiItemNumber, True, aiContinuousType).HistogramResults

                loNumberFormat = CreateNumberFormatInfo(2)
                lsCaption = Languages.My.Resources.Strings.AfterGrinding + asHeaderSeparator + "SAM (avg)"
                loDataTable.Columns.Add(lsCaption, GetType(Single)).ExtendedProperties.Add(0, loNumberFormat)

                loNumberFormat = CreateNumberFormatInfo(0)
                lsCaption = Languages.My.Resources.Strings.AfterGrinding + asHeaderSeparator + loLongHistResults.TotalDistanceBad.Unit.ToString(LORDATIX.eUnitFormat.Abbreviation)
                loDataTable.Columns.Add(lsCaption, GetType(Single)).ExtendedProperties.Add(0, loNumberFormat)
            End If
            'add row for each value in statistic array (starting at the end of the array first containing the highest values)
            'the last one in statistic array is where above lower bound = max so it is not capped and doesn't need to display
            'it is a value greater than or equal to upper bound
            For liIndex As Integer = loShortHistResults.Statistic.Length - 1 To 0 Step -1
                If liIndex = loShortHistResults.Statistic.Length - 1 Then 'greater than or equal to
                    ' When the top bin is capped no row is added and loRow stays Nothing, which
                    ' makes the statistics block below skip this index.
                    If Not loShortHistResults.UpperBoundCapped.GetValue Then
                        loRow = loDataTable.Rows.Add()
                        loRow(0) = "≥" 'greater than or equal symbol
                        loRow(1) = loShortHistResults.LowerBounds.GetValue(liIndex) 'lower bound
                    End If
                Else
                    'the first entry in statistic array is where below the upper bound = min so it is not capped and doesn't need to display
                    'it is a value less than upper bound that is not capped
                    'otherwise it is a value less than or equal to
                    If liIndex = 0 AndAlso Not loShortHistResults.LowerBoundCapped.GetValue Then
                        loRow = loDataTable.Rows.Add()
                        loRow(0) = loShortHistResults.UpperBounds.GetValue(liIndex) 'upper bound
                        loRow(1) = "≤" 'less than or equal symbol
                    Else
                        loRow = loDataTable.Rows.Add()
                        loRow(1) = loShortHistResults.LowerBounds.GetValue(liIndex) 'lower bound
                        loRow(0) = loShortHistResults.UpperBounds.GetValue(liIndex) 'upper bound
                    End If
                End If
                ' Only the capped top bin leaves loRow as Nothing, so this check is what skips its
                ' statistics.
                If loRow Is Nothing = False Then
                    loRow(2) = loShortHistResults.Statistic.GetValue(liIndex) 'short sam
                    loRow(3) = loShortHistResults.Distance.GetValue(liIndex) 'bad vs. no grind
                    If aoAnalysis.Grinded Then
                        loRow(4) = loLongHistResults.Statistic.GetValue(liIndex) 'long sam after grind
                        loRow(5) = loLongHistResults.Distance.GetValue(liIndex) 'long bad after grind
                    End If
                    ' Reset so a later iteration cannot write statistics into this row when its
                    ' own branch adds none.
                    loRow = Nothing
                End If
            Next liIndex

            Return loDataTable
        End Function

        ''' <summary>
        ''' Builds one row per deviation segment of the given continuous result: start and stop
        ''' location plus the segment value, with locations read through the first selected
        ''' profile's file.
        ''' </summary>
        Public Shared Function CreateResultsContinuousTable(ByVal aoAnalysis As Analysis, ByVal aoResult As RQ.ResultsContinuous, ByVal asHeaderSeparator As String) As Data.DataTable
            Dim loNumberFormat As Globalization.NumberFormatInfo
            Dim loDataTable As New Data.DataTable
            loDataTable.Locale = Globalization.CultureInfo.CurrentCulture
            'note: cannot use enums as column names b/c if there are multiple windows, each has its own modification of these data tables
            loDataTable.Columns.Add(Languages.My.Resources.Strings.LocationStart + asHeaderSeparator + Application.Project.LocationText, GetType(Single))
            loDataTable.Columns.Add(Languages.My.Resources.Strings.LocationStop + asHeaderSeparator + Application.Project.LocationText, GetType(Single))
            ' The value caption appends the short-threshold unit only when there is one; otherwise
            ' it is just the RQ index text.
            If aoAnalysis.SelectedAnalysis.ShortThreshold.HasUnits Then
                loDataTable.Columns.Add(aoAnalysis.RQIndex.ToString + asHeaderSeparator + aoAnalysis.SelectedAnalysis.ShortThreshold.Unit.ToString(LORDATIX.eUnitFormat.Abbreviation), GetType(Single))
            Else
                loDataTable.Columns.Add(aoAnalysis.RQIndex.ToString, GetType(Single))
            End If
            ' Location columns share one format picked by milepost display or the project distance
            ' unit; the value column uses the short threshold's display format.
            If Application.Project.UsingMileposts.GetValue Then
                loNumberFormat = CreateNumberFormatInfo(4)
            Else
                loNumberFormat = CreateNumberFormatInfo(Application.Project.DistanceUnit)
            End If
            loDataTable.Columns(0).ExtendedProperties.Add(0, loNumberFormat)
            loDataTable.Columns(1).ExtendedProperties.Add(0, loNumberFormat)
            loNumberFormat = aoAnalysis.SelectedAnalysis.ShortThreshold.DisplayFormat
            'col(2) is value
            loDataTable.Columns(2).ExtendedProperties.Add(0, loNumberFormat)

            ' Expects at least one selected profile, since index 0 is read without a count check.
            Dim loExpandedSelection As ExpandedSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)
            Dim loFile As LORDATIX.Profiles.File = loExpandedSelection.File
            For Each loSegmentStats In aoResult.DeviationSegments
                Dim loRow As Data.DataRow = loDataTable.Rows.Add()
                loRow(0) = GetLocationValue(loFile, loSegmentStats.StartIndex.GetValue)
                loRow(1) = GetLocationValue(loFile, loSegmentStats.StopIndex.GetValue)
                loRow(2) = loSegmentStats.Value.GetValue
            Next loSegmentStats

            Return loDataTable
        End Function

        Public Shared Function CreateContinuousTableWithCoordinates(ByVal aoAnalysis As Analysis, ByVal aoResult As RQ.ResultsContinuous, ByVal asHeaderSeparator As String) As Data.DataTable
            ' Extends the continuous table in place with four columns at positions 3 to 6,
            ' matching eSAMContinuousTableColumn.
            Dim loDataTable As Data.DataTable = CreateResultsContinuousTable(aoAnalysis, aoResult, asHeaderSeparator)
            loDataTable.Columns.Add(Languages.My.Resources.Strings.ImageStart, GetType(Single))
            loDataTable.Columns.Add(Languages.My.Resources.Strings.ImageStop, GetType(Single))
            loDataTable.Columns.Add(Languages.My.Resources.Strings.ImageLength, GetType(Single))
            loDataTable.Columns.Add(Languages.My.Resources.Strings.Value, GetType(Single))
            ' Rows are addressed by index, which lines up because the base table added exactly one
            ' row per DeviationSegments entry in the same order.
            Dim loSegmentStats As IList(Of SegmentStats) = aoResult.DeviationSegments
            For index As Integer = 0 To loSegmentStats.Count - 1
                ' Y of a route point goes to the latitude position and X to the longitude
                ' position: the first point fills 3 and 4, the last fills 5 and 6.
                loDataTable.Rows(index)(3) = loSegmentStats(index).Route.First.Y
                loDataTable.Rows(index)(4) = loSegmentStats(index).Route.First.X
                loDataTable.Rows(index)(5) = loSegmentStats(index).Route.Last.Y
                loDataTable.Rows(index)(6) = loSegmentStats(index).Route.Last.X
            Next index
            Return loDataTable
        End Function

        ''' <summary>
        ''' Builds the fixed-segment table: location, length, no-grinding value and defect count per
        ''' kept segment, plus after-grinding value and defects when the analysis is grinded.
        ''' </summary>
        Public Shared Function CreateResultsFixedTable(ByVal aoAnalysis As Analysis, ByVal asHeaderSeparator As String, ByVal aiItemNumber As eSAMResultItemNumber) As Data.DataTable
            Dim loRow As Data.DataRow
            Dim loDataTable As Data.DataTable
            Dim loNumberFormat As Globalization.NumberFormatInfo
            ' One format is shared by the start, stop and length columns; the value columns switch
            ' to the fixed threshold's display format.
            If Application.Project.UsingMileposts.GetValue Then
                loNumberFormat = CreateNumberFormatInfo(4)
            Else
                loNumberFormat = CreateNumberFormatInfo(Application.Project.DistanceUnit)
            End If

            loDataTable = New Data.DataTable
            loDataTable.Locale = Globalization.CultureInfo.CurrentCulture

            'add col(0), start location
            loDataTable.Columns.Add(Languages.My.Resources.Strings.LocationStart, GetType(Single))
            loDataTable.Columns(0).Caption = Languages.My.Resources.Strings.LocationStart + asHeaderSeparator + Application.Project.LocationText
            loDataTable.Columns(0).ExtendedProperties.Add(0, loNumberFormat)
            'add col(1), stop location
            loDataTable.Columns.Add(Languages.My.Resources.Strings.LocationStop, GetType(Single))
            loDataTable.Columns(1).Caption = Languages.My.Resources.Strings.LocationStop + asHeaderSeparator + Application.Project.LocationText
            loDataTable.Columns(1).ExtendedProperties.Add(0, loNumberFormat)
            'add col(2), segment length
            loDataTable.Columns.Add(Languages.My.Resources.Strings.Length, GetType(Single))
            loDataTable.Columns(2).Caption = Languages.My.Resources.Strings.Length + asHeaderSeparator + aoAnalysis.SelectedAnalysis.FixedSegmentLength.Unit.ToString(LORDATIX.eUnitFormat.Abbreviation)
            loDataTable.Columns(2).ExtendedProperties.Add(0, loNumberFormat)
            loNumberFormat = aoAnalysis.SelectedAnalysis.FixedThreshold.DisplayFormat
            'add col(3), processing, stat value
            loDataTable.Columns.Add(Languages.My.Resources.Strings.NoGrinding, GetType(Single))
            If aoAnalysis.SelectedAnalysis.FixedThreshold.HasUnits Then
                loDataTable.Columns(3).Caption = Languages.My.Resources.Strings.NoGrinding + asHeaderSeparator + aoAnalysis.RQIndex.ToString + Languages.My.Resources.Strings.Space + aoAnalysis.SelectedAnalysis.FixedThreshold.Unit.ToString(LORDATIX.eUnitFormat.Abbreviation)
            Else
                loDataTable.Columns(3).Caption = Languages.My.Resources.Strings.NoGrinding + asHeaderSeparator + aoAnalysis.RQIndex.ToString
            End If
            loDataTable.Columns(3).ExtendedProperties.Add(0, loNumberFormat)
            'add col(4), processing, number of defects
            loDataTable.Columns.Add("Before Grinding Defects", GetType(Integer))
            loDataTable.Columns(4).Caption = Languages.My.Resources.Strings.NoGrinding + asHeaderSeparator + Languages.My.Resources.Strings.Defects
            ' Columns 5 and 6 exist only for grinded analyses, and the second pass below writes
            ' them under the same check.
            If aoAnalysis.Grinded Then
                'add col(5), grinding, stat value
                loDataTable.Columns.Add(Languages.My.Resources.Strings.AfterGrinding, GetType(Single))
                If aoAnalysis.SelectedAnalysis.FixedThreshold.HasUnits Then
                    loDataTable.Columns(5).Caption = Languages.My.Resources.Strings.AfterGrinding + asHeaderSeparator + aoAnalysis.RQIndex.ToString + Languages.My.Resources.Strings.Space + aoAnalysis.SelectedAnalysis.FixedThreshold.Unit.ToString(LORDATIX.eUnitFormat.Abbreviation)
                Else
                    loDataTable.Columns(5).Caption = Languages.My.Resources.Strings.AfterGrinding + asHeaderSeparator + aoAnalysis.RQIndex.ToString
                End If
                loDataTable.Columns(5).ExtendedProperties.Add(0, loNumberFormat)
                'add col(6), processing, number of defects after grinding
                loDataTable.Columns.Add("After Grinding Defects", GetType(Integer))
                loDataTable.Columns(6).Caption = Languages.My.Resources.Strings.AfterGrinding + asHeaderSeparator + Languages.My.Resources.Strings.Defects
            End If

            'set information for all columns this is true for the first selection
            Dim loExpandedSelection As ExpandedSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)
            Dim loFile As LORDATIX.Profiles.File = loExpandedSelection.File
            ' Only segments that are valid and not left out get a row, so the row count can be
            ' smaller than the segment count.
            For Each loSegmentStats In aoAnalysis.Results.RQFixed(aiItemNumber, False).SegmentStats
                If loSegmentStats.Valid Then
                    If Not loSegmentStats.LeaveOut Then
                        loRow = loDataTable.Rows.Add()
                        loRow(0) = GetLocationValue(loFile, loSegmentStats.StartIndex.GetValue)
                        loRow(1) = GetLocationValue(loFile, loSegmentStats.StopIndex.GetValue)
                        loRow(2) = loSegmentStats.Length.GetValue
                        loRow(3) = loSegmentStats.Value.GetValue
                        loRow(4) = loSegmentStats.GetDefectCount()
                    End If
                End If
            Next loSegmentStats
            ' liGrindIndex starts at zero and advances only on kept after-grinding segments,
            ' pairing the n-th kept one with the n-th row; this needs both result lists to keep
            ' the same segments in the same order.
            Dim liGrindIndex As Integer
            If aoAnalysis.Grinded Then
                For Each loSegmentStats In aoAnalysis.Results.RQFixed(aiItemNumber, True).SegmentStats
                    If loSegmentStats.Valid Then
                        If Not loSegmentStats.LeaveOut Then
                            loDataTable.Rows(liGrindIndex)(5) = loSegmentStats.Value.GetValue
                            loDataTable.Rows(liGrindIndex)(6) = loSegmentStats.GetDefectCount()
                            liGrindIndex += 1
                        End If
                    End If
                Next loSegmentStats
            End If

            Return loDataTable
        End Function

        ''' <summary>
        ''' Column positions of the table returned by CreateContinuousTableWithCoordinates: 0 to 2
        ''' from CreateResultsContinuousTable, 3 to 6 the route's first and last points.
        ''' </summary>
        Public Enum eSAMContinuousTableColumn
            DistanceStart = 0
            DistanceStop = 1
            Value = 2
            StartLatitude = 3
            StartLongitude = 4
            StopLatitude = 5
            StopLongitude = 6
        End Enum

        ''' ----------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Creates a table that lists selections (files and sections) for a SAM analysis.
        ''' </summary>
        ''' <param name="aoAnalysis">The SAM analysis containing the sections for which the table is created.</param>
        ''' <returns>A data table containing information for all sections in the analysis.</returns>
        ''' ----------------------------------------------------------------------------------------------------
        Public Shared Function CreateSelectionTable(ByVal aoAnalysis As Analysis) As Data.DataTable
            ' One row per selected profile in selection order, with file name, section name and
            ' the Apply250Filter setting as text.
            Dim loTable As New Data.DataTable
            loTable.Locale = Globalization.CultureInfo.CurrentCulture
            loTable.Columns.Add(Languages.My.Resources.Strings.File, GetType(String))
            loTable.Columns.Add(Languages.My.Resources.Strings.Section, GetType(String))
            loTable.Columns.Add(Languages.My.Resources.Strings.Apply250Filter, GetType(String))

            For Each loSelectedProfile In aoAnalysis.SelectedProfiles
                Dim loExpSelection As ExpandedSelection = loSelectedProfile.Expand(aoAnalysis.FilesReadOnly)
                Dim loRow As Data.DataRow = loTable.Rows.Add()
                loRow(0) = loExpSelection.File.Name
                loRow(1) = loExpSelection.Section.Name
                loRow(2) = loSelectedProfile.WavelengthFilterInputs.Apply250Filter.ToString
            Next

            Return loTable
        End Function

    End Class

End Namespace
