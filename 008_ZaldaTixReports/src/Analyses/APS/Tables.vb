' Builds the data behind APS reports from one analysis: DataTables for the profile selection list
' and the per-comparison summary, and ChartTables that pair x and y arrays for the correlation,
' elevation and slope charts. Each method expands selections against the analysis's read-only
' files. Non-reference selections fetch their results by FileKey. Each ChartTable method adds one
' title per value array, in the same order, so title k always describes array k and arrays 2k and
' 2k+1 form the x/y pair of one curve. The methods keep no state between calls.
Imports ZaldaTix.Common
Imports LORDATIX, LORDATIX.Units, LORDATIX.UI
Imports ZaldaTix.Common.Workspace
Imports System.Globalization
Imports ZaldaTix.Common.Workspace.Project

Namespace Analyses.APS
    Public NotInheritable Class Tables

        ''' <summary>
        ''' The private constructor prevents instances, because every member is Shared.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' Adds one string row per entry of SelectedProfiles, not ActualSelections as the chart
        ''' methods use. The sample-interval header and its cell values both branch on UsingMetric,
        ''' so the unit in the header always matches the numbers below it.
        ''' </summary>
        Public Shared Function CreateSelectionTable(ByVal aoAnalysis As IAnalysis) As DataTable

            Dim loTable As New DataTable
            loTable.Locale = CultureInfo.CurrentCulture
            loTable.Columns.Add(Languages.Strings.File, GetType(String))
            loTable.Columns.Add(Languages.Strings.Basis, GetType(String))
            loTable.Columns.Add(Languages.Strings.Section, GetType(String))
            If aoAnalysis.UsingMetric Then
                loTable.Columns.Add(Languages.Strings.SampleInterval & UnitConversion.Units(eUnit.Micron).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(String))
            Else
                loTable.Columns.Add(Languages.Strings.SampleInterval & UnitConversion.Units(eUnit.Mils).ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(String))
            End If

            For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
                Dim loExpandedSelection As ExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)
                ' The row indexes 0 to 3 follow the order in which the columns were added above.
                Dim loRow As DataRow = loTable.Rows.Add
                loRow(0) = loExpandedSelection.File.Name
                ' The reference flag is stored as its text form.
                loRow(1) = loSelection.IsReference.ToString
                loRow(2) = loExpandedSelection.Section.Name
                If aoAnalysis.UsingMetric Then
                    loRow(3) = loExpandedSelection.File.SampleInterval.ToString(eUnit.Micron)
                Else
                    loRow(3) = loExpandedSelection.File.SampleInterval.ToString(eUnit.Mils)
                End If
            Next
            Return loTable

        End Function

        ''' <summary>
        ''' Skips the reference. Each comparison adds an offset title and a correlation title, then
        ''' the matching offsets and values arrays, so the x/y pairs stay aligned with their titles.
        ''' </summary>
        Public Shared Function CreateCorrelationTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.APS.Analysis) As ChartTable

            Dim loTable As New ChartTable

            For Each loSelection As SelectedProfile In aoAnalysis.ActualSelections
                If Not loSelection.IsReference.GetValue Then
                    Dim loResults As ZaldaTix.Common.Analyses.APS.Results = aoAnalysis.Results(loSelection.FileKey.GetValue)
                    ' The offset header takes its unit from MaximumOffset, so it matches the unit
                    ' the results are labelled in elsewhere.
                    loTable.Titles.Add(Languages.Strings.Offset & aoAnalysis.MaximumOffset.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses))
                    loTable.Titles.Add(Languages.Strings.Correlation & " (%)")
                    loTable.Values.Add(loResults.CorrelationOffsets.GetValues)
                    loTable.Values.Add(loResults.CorrelationValues.GetValues)
                End If
            Next

            Return loTable

        End Function

        ''' <summary>
        ''' Adds a distance array in the project distance unit and an elevation array in the project
        ''' elevation unit for every actual selection. The reference covers the analysis-wide
        ''' BasisMinStartIndex to BasisMaxStopIndex range. Each comparison covers its own
        ''' CompStartIndex to CompStopIndex range and is shifted along x by its DifferenceOffset.
        ''' </summary>
        Public Shared Function CreateElevationTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.APS.Analysis) As ChartTable

            Dim loDisplayUnit As Unit = UnitConversion.Units(Common.Workspace.Project.DistanceUnit)
            Dim loElevationUnit As Unit = Units.UnitConversion.Units(ZaldaTix.Common.Workspace.Project.ElevationUnit)
            Dim loTable As New ChartTable

            For Each loSelection As SelectedProfile In aoAnalysis.ActualSelections
                Dim loExpandedSelection As ExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)
                ' The location title and the elevation title are added as a pair, matching the two
                ' arrays added below.
                loTable.Titles.Add(loExpandedSelection.Title & " - " & ZaldaTix.Common.Workspace.Project.LocationText)
                loTable.Titles.Add(loExpandedSelection.Title & " - " & ZaldaTix.Languages.Strings.Elevation & loElevationUnit.ToString(UnitFormat.ShortNameSpaceAndParantheses))

                Dim lasDistances() As Double
                Dim lasElevations() As Single
                Dim liStart As Integer
                Dim liStop As Integer

                If loSelection.IsReference.GetValue Then
                    liStart = aoAnalysis.BasisMinStartIndex
                    liStop = aoAnalysis.BasisMaxStopIndex
                    lasDistances = loExpandedSelection.File.GetDistanceArray(liStart, liStop, loDisplayUnit.ID)
                    loTable.Values.Add(lasDistances)
                    lasElevations = loExpandedSelection.File.GetElevationArray(loSelection.ProfileKey.GetValue, liStart, liStop, loElevationUnit.ID)
                    loTable.Values.Add(lasElevations)
                Else
                    Dim loResults As Common.Analyses.APS.Results = aoAnalysis.Results(loSelection.FileKey.GetValue)
                    liStart = loResults.CompStartIndex.GetValue
                    liStop = loResults.CompStopIndex.GetValue
                    ' The offset is read in the display unit so that it can be added directly to
                    ' distances in that same unit.
                    Dim ldOffset As Double = loResults.DifferenceOffset.GetValue(loDisplayUnit)
                    lasDistances = loExpandedSelection.File.GetDistanceArray(liStart, liStop, loDisplayUnit.ID)
                    ' The two-argument AddScalar shifts the distances in place, since no return
                    ' value is taken. For example, an offset of 2.5 turns distances 0, 0.1 and 0.2
                    ' into 2.5, 2.6 and 2.7.
                    Arrays.AddScalar(ldOffset, lasDistances)
                    loTable.Values.Add(lasDistances)
                    lasElevations = loExpandedSelection.File.GetElevationArray(loSelection.ProfileKey.GetValue, liStart, liStop, loElevationUnit.ID)
                    loTable.Values.Add(lasElevations)
                End If
            Next

            Return loTable

        End Function

        ''' <summary>
        ''' The slope unit follows the project distance unit: millimetres per kilometre when it is
        ''' metric, inches per foot when it is not. Slopes come from the filtered, cropped series in
        ''' the results. The reference always reads the first Results entry, so Results must hold at
        ''' least one entry whenever a reference is present.
        ''' </summary>
        Public Shared Function CreateSlopeTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.APS.Analysis) As ChartTable

            Dim loDisplayUnit As Unit = UnitConversion.Units(ZaldaTix.Common.Workspace.Project.DistanceUnit)
            Dim loSlopeUnit As Unit
            If loDisplayUnit.Metric Then
                loSlopeUnit = UnitConversion.Units(eUnit.MillimetersPerKilometer)
            Else
                loSlopeUnit = UnitConversion.Units(eUnit.InchesPerFeet)
            End If

            Dim loTable As New ChartTable

            For Each loSelection As SelectedProfile In aoAnalysis.ActualSelections
                Dim loExpandedSelection As ExpandedSelection = loSelection.Expand(aoAnalysis.FilesReadOnly)
                loTable.Titles.Add(loExpandedSelection.Title & " - " & ZaldaTix.Common.Workspace.Project.LocationText)
                loTable.Titles.Add(loExpandedSelection.Title & " - " & ZaldaTix.Languages.Strings.Slope & loSlopeUnit.ToString(UnitFormat.ShortNameSpaceAndParantheses))
                Dim lasDistances() As Double
                Dim lasSlopes() As Double
                If loSelection.IsReference.GetValue Then
                    ' The filtered indices are relative to the section. Adding Section.StartIndex
                    ' turns them into file indices; for example, a section starting at 1000 with a
                    ' filtered start of 50 reads from file index 1050.
                    loTable.Values.Add(loExpandedSelection.File.GetDistanceArray(loExpandedSelection.Section.StartIndex + aoAnalysis.Results.First.Value.BasisFilteredStartIndex.GetValue, loExpandedSelection.Section.StartIndex + aoAnalysis.Results.First.Value.BasisFilteredStopIndex.GetValue, loDisplayUnit.ID))
                    loTable.Values.Add(aoAnalysis.Results.First.Value.FilteredBasisCropped.GetValues(loSlopeUnit.ID))
                Else
                    Dim ldOffset As Double = aoAnalysis.Results(loSelection.FileKey.GetValue).DifferenceOffset.GetValue(loDisplayUnit)
                    lasDistances = loExpandedSelection.File.GetDistanceArray(loExpandedSelection.Section.StartIndex + aoAnalysis.Results(loSelection.FileKey.GetValue).CompFilteredStartIndex.GetValue, loExpandedSelection.Section.StartIndex + aoAnalysis.Results(loSelection.FileKey.GetValue).CompFilteredStopIndex.GetValue, loDisplayUnit.ID)
                    ' In VB the bound is the upper index, so this allocates exactly
                    ' lasDistances.Length elements.
                    lasSlopes = New Double(lasDistances.Length - 1) {}
                    ' The shifted distances are written into the new same-length array, which
                    ' becomes the x column. lasDistances itself is never added to the table.
                    Arrays.AddScalar(ldOffset, lasDistances, lasSlopes)
                    loTable.Values.Add(lasSlopes)
                    loTable.Values.Add(aoAnalysis.Results(loSelection.FileKey.GetValue).FilteredComparisonCropped.GetValues(loSlopeUnit.ID))
                End If
            Next

            Return loTable

        End Function

        ''' <summary>
        ''' The captions join their words with asHeaderSeparator, while the column names stay fixed
        ''' for lookups. The numeric columns are typed Single, and each carries its NumberFormatInfo
        ''' under Utils.EPND_TYPEFORMAT. Rows are added only once the analysis is analyzed.
        ''' </summary>
        Public Shared Function CreateSummaryTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.APS.Analysis, ByVal asHeaderSeparator As String) As DataTable

            Dim loTable As New DataTable
            ' The flag is read once, so the optional column and the cell that fills it always
            ' agree.
            Dim lbAdjustInterval As Boolean = aoAnalysis.UseIntervalAdjustment.GetValue

            loTable.Locale = CultureInfo.CurrentCulture
            loTable.Columns.Add("Key", GetType(String))
            loTable.Columns.Add("File", GetType(String))

            ' The offset column reuses the display format of MaximumOffset. Correlation gets a
            ' format built by CreateNumberFormatInfo(1).
            Dim loFormat As NumberFormatInfo = aoAnalysis.MaximumOffset.DisplayFormat
            Dim loColumn As DataColumn = loTable.Columns.Add("Offset", GetType(Single))
            loColumn.Caption = Languages.Strings.Relative & asHeaderSeparator & Languages.Strings.Offset & aoAnalysis.MaximumOffset.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
            loColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)

            loFormat = ZaldaTix.Reports.Utils.CreateNumberFormatInfo(1)
            loColumn = loTable.Columns.Add("Correlation", GetType(Single))
            loColumn.Caption = Languages.Strings.Maximum & asHeaderSeparator & Languages.Strings.Correlation & " (%)"
            loColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)

            If lbAdjustInterval Then
                loFormat = ZaldaTix.Reports.Utils.CreateNumberFormatInfo(2)
                loColumn = loTable.Columns.Add("AdjustedInterval", GetType(Single))
                ' The adjusted-interval unit follows the metric flag of MaximumOffset's unit, not
                ' UsingMetric as CreateSelectionTable does.
                If aoAnalysis.MaximumOffset.Unit.Metric Then
                    loColumn.Caption = "Adjusted" & asHeaderSeparator & "interval" & UnitConversion.Units(eUnit.Micron).ToString(UnitFormat.ShortNameSpaceAndParantheses)
                Else
                    loColumn.Caption = "Adjusted" & asHeaderSeparator & "interval" & UnitConversion.Units(eUnit.Mils).ToString(UnitFormat.ShortNameSpaceAndParantheses)
                End If
                loColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loFormat)
            End If

            If aoAnalysis.Analyzed Then
                Dim loResults As ZaldaTix.Common.Analyses.APS.Results = Nothing
                ' The capacity counts every selected profile, including the reference, which never
                ' gets a row.
                loTable.MinimumCapacity = aoAnalysis.SelectedProfiles.Count
                For Each loProfile As SelectedProfile In aoAnalysis.SelectedProfiles
                    If Not loProfile.IsReference.GetValue Then
                        ' Results are looked up by the profile FileKey here. Profiles with no results
                        ' entry get no row, and the reference never gets one.
                        If aoAnalysis.Results.TryGetValue(loProfile.FileKey.GetValue, loResults) Then
                            Dim loRow As DataRow = loTable.Rows.Add
                            loRow(0) = loProfile.Key
                            loRow(1) = loProfile.Expand(aoAnalysis.FilesReadOnly).File.Name
                            loRow(2) = loResults.RelativeOffset.GetValue
                            loRow(3) = loResults.MaxCorrelationValue.GetValue
                            If lbAdjustInterval Then
                                ' Column 4 exists only when lbAdjustInterval is set, which is why
                                ' this write carries the same guard.
                                loRow(4) = loResults.AdjustedInterval.GetValue
                            End If
                        End If
                    End If
                Next
            End If

            Return loTable

        End Function

    End Class

End Namespace
