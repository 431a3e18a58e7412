' Builds the display tables for an APS analysis: a DataTable listing the selected profiles, a
' summary DataTable of per-file offset and correlation, and ChartTables for correlation, elevation
' and slope plots. Each ChartTable gets a pair of titles and a pair of value series per plotted
' selection, added in the same order, so Titles and Values stay index-aligned. Comparison
' selections are looked up in aoAnalysis.Results by key and, in the elevation and slope charts,
' have their distance axis shifted by the result's DifferenceOffset. The reference selection is
' plotted unshifted.
Imports System.Globalization
Imports LORDATIX
Imports LORDATIX.Properties

Imports Res = ZaldaTix.Common.My.Resources.Strings

Namespace Analyses.APS
  Public NotInheritable Class Tables

    Private Sub New()
      'No instances of this class.
    End Sub

    ''' <summary>
    ''' Lists every selected profile, whether reference or not, with its file name, reference flag,
    ''' section name and sample interval. Rows are filled by column position, so the four columns
    ''' must stay in this order.
    ''' </summary>
    Public Shared Function CreateSelectionTable(ByVal aoAnalysis As IAnalysis) As DataTable
      Dim loTable As New DataTable
      Dim loRow As DataRow
      Dim loExpandedSelection As ExpandedSelection

      loTable.Locale = CultureInfo.CurrentCulture

      'Add columns to the table
      loTable.Columns.Add(Res.File, GetType(String))
      loTable.Columns.Add(Res.Basis, GetType(String))
      loTable.Columns.Add(Res.Section, GetType(String))

      ' The sample-interval header carries the unit suffix, and each row's value is formatted in
      ' the same unit system.
      If aoAnalysis.UsingMetric Then
        loTable.Columns.Add(Res.SampleInterval & UnitConversion.Unit(eUnit.ProfileSpacingMillimeters).ToString(eUnitFormat.WithSpace), GetType(String))
      Else
        loTable.Columns.Add(Res.SampleInterval & UnitConversion.Unit(eUnit.ProfileSpacingInches).ToString(eUnitFormat.WithSpace), GetType(String))
      End If

      ' Expand resolves each selection against the analysis files, giving access to the file and
      ' section objects used for the row.
      For Each loSelectedProfile As SelectedProfile In aoAnalysis.SelectedProfiles
        loExpandedSelection = loSelectedProfile.Expand(aoAnalysis.FilesReadOnly)
        loRow = loTable.Rows.Add()
        loRow(0) = loExpandedSelection.File.Name
        loRow(1) = loSelectedProfile.IsReference.ToString
        loRow(2) = loExpandedSelection.Section.Name
        If aoAnalysis.UsingMetric Then
          loRow(3) = loExpandedSelection.File.SampleInterval.ToString(eUnit.ProfileSpacingMillimeters)
        Else
          loRow(3) = loExpandedSelection.File.SampleInterval.ToString(eUnit.ProfileSpacingInches)
        End If
      Next

      Return loTable
    End Function

    ''' <summary>
    ''' Plots correlation against offset for each comparison profile. Each one adds an offset series
    ''' and a correlation series with matching titles. The offset title takes its unit from
    ''' MaximumOffset.
    ''' </summary>
    Public Shared Function CreateCorrelationTable(ByVal aoAnalysis As Analysis) As ChartTable
      Dim loChartTable As New ChartTable
      Dim loResults As Results
      For Each loSelectedProfile As SelectedProfile In aoAnalysis.ActualSelections
        ' The reference has no correlation result of its own, so it is skipped, and only
        ' comparisons appear.
        If Not loSelectedProfile.IsReference.GetValue Then
          loResults = aoAnalysis.Results(loSelectedProfile.FileKey.GetValue)
          loChartTable.Titles.Add(Res.Offset & DirectCast(aoAnalysis.MaximumOffset, IPropertyNumeric).Unit.ToString(eUnitFormat.WithSpace))
          loChartTable.Titles.Add(Res.Correlation & " ")
          loChartTable.Values.Add(loResults.CorrelationOffsets.GetValues())
          loChartTable.Values.Add(loResults.CorrelationValues.GetValues())
        End If
      Next

      Return loChartTable
    End Function

    ''' <summary>
    ''' Plots elevation along distance for every actual selection. Distances and elevations are
    ''' fetched in the project's distance and elevation units.
    ''' </summary>
    Public Shared Function CreateElevationTable(ByVal aoAnalysis As Analysis) As ChartTable
      Dim loDistanceUnit As Unit = UnitConversion.Unit(Application.Project.DistanceUnit)
      Dim loElevationUnit As Unit = UnitConversion.Unit(Application.Project.ElevationUnit)
      Dim loChartTable As New ChartTable
      Dim loExpanded As ExpandedSelection
      Dim laltDistance() As Double
      Dim laltElevation() As Double

      For Each loSelectedProfile As SelectedProfile In aoAnalysis.ActualSelections
        loExpanded = loSelectedProfile.Expand(aoAnalysis.FilesReadOnly)
        loChartTable.Titles.Add(loExpanded.Title & " - " & Application.Project.LocationText)
        loChartTable.Titles.Add(loExpanded.Title & " - " & Res.Elevation & loElevationUnit.ToString(eUnitFormat.WithSpace))

        ' The reference keeps the file's own distance array, so it is the baseline the comparisons
        ' are aligned to.
        If loSelectedProfile.IsReference.GetValue Then
          loChartTable.Values.Add(loExpanded.File.GetDistanceArray(loSelectedProfile.SectionKey.GetValue(), loDistanceUnit.ID))
          loChartTable.Values.Add(loExpanded.File.GetElevationArray(loSelectedProfile.ProfileKey.GetValue(), loSelectedProfile.SectionKey.GetValue(), loElevationUnit.ID))
        Else
          ' The comparison's distances are moved by its DifferenceOffset so it overlays the
          ' reference. For example, an offset of 1.5 turns distances 0, 0.5 and 1.0 into 1.5, 2.0
          ' and 2.5. The target array is sized to the distance array first so AddScalar can fill
          ' it.
          Dim ldblDistance As Double = aoAnalysis.Results(loSelectedProfile.FileKey.GetValue()).DifferenceOffset.GetValue(loDistanceUnit)
          laltDistance = loExpanded.File.GetDistanceArray(loSelectedProfile.SectionKey.GetValue(), loDistanceUnit.ID)
          ReDim laltElevation(laltDistance.Length - 1)
          LORDATIX.Arrays.AddScalar(ldblDistance, laltDistance, laltElevation)
          loChartTable.Values.Add(laltElevation)
          loChartTable.Values.Add(loExpanded.File.GetElevationArray(loSelectedProfile.ProfileKey.GetValue(), loSelectedProfile.SectionKey.GetValue(), loElevationUnit.ID))
        End If
      Next

      Return loChartTable
    End Function

    ''' <summary>
    ''' Plots filtered slope over the cropped analysis window for every actual selection.
    ''' </summary>
    Public Shared Function CreateSlopeTable(ByVal aoAnalysis As Analysis) As ChartTable
      Dim loChartTable As New ChartTable
      Dim loDistanceUnit As Unit = UnitConversion.Unit(Application.Project.DistanceUnit)
      Dim loSlopeUnit As Unit
      ' The slope unit follows the metric flag of the project's distance unit, so slope and
      ' distance share a unit system.
      If loDistanceUnit.Metric Then
        loSlopeUnit = UnitConversion.Unit(eUnit.SlopeMetersPerMeter)
      Else
        loSlopeUnit = UnitConversion.Unit(eUnit.SlopeFeetPerFoot)
      End If

      Dim loExpanded As ExpandedSelection
      Dim laltDistance() As Double
      Dim laltSlope() As Double

      loChartTable = New ChartTable
      For Each loSelected As SelectedProfile In aoAnalysis.ActualSelections
        loExpanded = loSelected.Expand(aoAnalysis.FilesReadOnly)
        loChartTable.Titles.Add(loExpanded.Title & " - " & Application.Project.LocationText)
        loChartTable.Titles.Add(loExpanded.Title & " - " & Res.Slope & loSlopeUnit.ToString(eUnitFormat.WithSpace))

        ' For the reference, the basis window and filtered basis values come from the first entry
        ' in Results, so Results must not be empty. The window's start and stop indices are
        ' relative to the section and are offset by Section.StartIndex to index the file.
        If loSelected.IsReference.GetValue Then
          loChartTable.Values.Add(loExpanded.File.GetDistanceArray(loExpanded.Section.StartIndex + aoAnalysis.Results.First.Value.BasisStartIndex.GetValue(), loExpanded.Section.StartIndex + aoAnalysis.Results.First.Value.BasisStopIndex.GetValue(), loDistanceUnit.ID))
          loChartTable.Values.Add(aoAnalysis.Results.First.Value.FilteredBasisCropped.GetValues(loSlopeUnit.ID))
        Else
          ' Comparisons use their own result's comparison window, converted to file indices the
          ' same way. The distance is then shifted by DifferenceOffset as in the elevation chart.
          Dim ldblDistance As Double = aoAnalysis.Results(loSelected.FileKey.GetValue()).DifferenceOffset.GetValue(loDistanceUnit)
          laltDistance = loExpanded.File.GetDistanceArray(loExpanded.Section.StartIndex + aoAnalysis.Results(loSelected.FileKey.GetValue).ComparisonStartIndex.GetValue(), loExpanded.Section.StartIndex + aoAnalysis.Results(loSelected.FileKey.GetValue).ComparisonStopIndex.GetValue(), loDistanceUnit.ID)
          ReDim laltSlope(laltDistance.Length - 1)
          LORDATIX.Arrays.AddScalar(ldblDistance, laltDistance, laltSlope)
          loChartTable.Values.Add(laltSlope)
          loChartTable.Values.Add(aoAnalysis.Results(loSelected.FileKey.GetValue()).FilteredComparisonCropped.GetValues())
        End If
      Next

      Return loChartTable
    End Function

    ''' <summary>
    ''' Gives one row per comparison profile with its relative offset and maximum correlation. The
    ''' caller-supplied separator is placed between the qualifier and the quantity name in the two
    ''' numeric headers.
    ''' </summary>
    Public Shared Function CreateSummaryTable(ByVal aoAnalysis As Analysis, ByVal asHeaderSeparator As String) As DataTable
      Dim loTable As New DataTable
      Dim loNumberFormat As NumberFormatInfo
      Dim loRow As DataRow

      loTable.Locale = CultureInfo.CurrentCulture

      'Add columns to the table
      loTable.Columns.Add(Res.File, GetType(String))
      ' Column names are fixed identifiers for code lookups, while the captions set below carry
      ' the localized text shown to users.
      loTable.Columns.Add("Offset", GetType(Single))
      loTable.Columns.Add("CorrelationValue", GetType(Single))
      loTable.Columns.Add("Key", GetType(String))
      loTable.Columns(1).Caption = Res.Relative & asHeaderSeparator & Res.Offset & DirectCast(aoAnalysis.MaximumOffset, IPropertyNumeric).Unit.ToString(eUnitFormat.WithSpace)
      loTable.Columns(2).Caption = Res.Maximum & asHeaderSeparator & Res.Correlation & " "

      ' Before analysis the table is returned with its columns but no rows, because there are no
      ' results to read yet.
      If aoAnalysis.Analyzed Then
        loNumberFormat = DirectCast(aoAnalysis.MaximumOffset, IPropertyNumeric).DisplayFormat
        ' Each numeric column stores its display NumberFormatInfo in ExtendedProperties under key
        ' 0. The offset column uses MaximumOffset's display format.
        loTable.Columns(1).ExtendedProperties.Add(0, loNumberFormat)
        loNumberFormat = Globals.CreateNumberFormatInfo(1)
        loTable.Columns(2).ExtendedProperties.Add(0, loNumberFormat)

        For Each SelectedProfile As SelectedProfile In aoAnalysis.SelectedProfiles
          If Not SelectedProfile.IsReference.GetValue Then
            loRow = loTable.Rows.Add()
            loRow(0) = SelectedProfile.Expand(aoAnalysis.FilesReadOnly).File.Name
            loRow(1) = aoAnalysis.Results(SelectedProfile.Key).RelativeOffset.GetValue
            loRow(2) = aoAnalysis.Results(SelectedProfile.Key).MaxCorrelationValue.GetValue
            ' The selection key is kept in the row so a row can be mapped back to its result.
            loRow(3) = SelectedProfile.Key
          End If
        Next
      End If

      Return loTable
    End Function
  End Class
End Namespace
