' Builds the data behind the PSD reports: four ChartTables, one for each combination of elevation
' or slope spectrum against wave number or wave length, and a DataTable listing the selected
' profiles. Every chart table walks aoAnalysis.SelectedProfiles in order, expands each selection
' against the analysis files for its title parts and fetches its Result by the profile key, so
' each selected profile needs an entry in Results. Each profile adds two columns, an x axis and a
' PSD column, kept in step by adding Titles and Values together; n profiles give 2n columns.
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.PSD
Imports lStrings = ZaldaTix.Languages.Strings
Imports System.Data

Namespace Analyses.PSD
Public NotInheritable Class Tables

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function CreateElevationWaveNumberTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PSD.Analysis) As ChartTable
        Dim loChartTable As New ChartTable()
        Dim loSection As Result
        Dim loExpandedSelection As ExpandedSelection

        For Each loProfile As SelectedProfile In aoAnalysis.SelectedProfiles
            loExpandedSelection = loProfile.Expand(aoAnalysis.FilesReadOnly)
            loSection = aoAnalysis.Results.Item(loProfile.Key)
            ' A title reads as expansion title, underscore, section name, " - ", the localized
            ' axis name and the unit in short form with parentheses.
            loChartTable.Titles.Add(loExpandedSelection.Title & "_" & loExpandedSelection.Section.Name & " - " & lStrings.WaveNumber & loSection.WaveNumber.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses))
            loChartTable.Values.Add(loSection.WaveNumber.GetValues())

            loChartTable.Titles.Add(loExpandedSelection.Title & "_" & loExpandedSelection.Section.Name & " - " & lStrings.ElevationPSD & loSection.Elevation.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses))
            loChartTable.Values.Add(loSection.Elevation.GetValues())
        Next

        Return loChartTable
    End Function

    Public Shared Function CreateElevationWaveLengthTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PSD.Analysis) As ChartTable
        Dim loChartTable As New ChartTable()
        Dim loSection As Result
        Dim loExpandedSelection As ExpandedSelection

        For Each loProfile As SelectedProfile In aoAnalysis.SelectedProfiles
            loExpandedSelection = loProfile.Expand(aoAnalysis.FilesReadOnly)
            loSection = aoAnalysis.Results.Item(loProfile.Key)
            loChartTable.Titles.Add(loExpandedSelection.Title & "_" & loExpandedSelection.Section.Name & " - " & lStrings.WaveLength & loSection.WaveLength.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses))
            loChartTable.Values.Add(loSection.WaveLength.GetValues())

            loChartTable.Titles.Add(loExpandedSelection.Title & "_" & loExpandedSelection.Section.Name & " - " & lStrings.ElevationPSD & loSection.Elevation.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses))
            ' The elevation values are reversed while the wave length column is added unchanged,
            ' so row i pairs wave length i with the elevation value at position n-1-i; with
            ' elevations [a, b, c] the column reads c, b, a.
            Dim loEle As Single() = loSection.Elevation.GetValues()
            Array.Reverse(loEle)
            loChartTable.Values.Add(loEle)
        Next

        Return loChartTable
    End Function

    ''' <summary>
    ''' Like the elevation wave number table, but the second column of each pair is the slope PSD
    ''' instead of elevation.
    ''' </summary>
    Public Shared Function CreateSlopeWaveNumberTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PSD.Analysis) As ChartTable
        Dim loChartTable As New ChartTable()
        Dim loSection As Result
        Dim loExpandedSelection As ExpandedSelection

        For Each loProfile As SelectedProfile In aoAnalysis.SelectedProfiles
            loExpandedSelection = loProfile.Expand(aoAnalysis.FilesReadOnly)
            loSection = aoAnalysis.Results.Item(loProfile.Key)
            loChartTable.Titles.Add(loExpandedSelection.Title & "_" & loExpandedSelection.Section.Name & " - " & lStrings.WaveNumber & loSection.WaveNumber.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses))
            loChartTable.Values.Add(loSection.WaveNumber.GetValues())

            loChartTable.Titles.Add(loExpandedSelection.Title & "_" & loExpandedSelection.Section.Name & " - " & lStrings.SlopePSD & loSection.Slope.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses))
            loChartTable.Values.Add(loSection.Slope.GetValues())
        Next

        Return loChartTable
    End Function

    Public Shared Function CreateSlopeWaveLengthTable(ByVal aoAnalysis As ZaldaTix.Common.Analyses.PSD.Analysis) As ChartTable
        Dim loChartTable As New ChartTable()
        Dim loSection As Result
        Dim loExpandedSelection As ExpandedSelection

        For Each loProfile As SelectedProfile In aoAnalysis.SelectedProfiles
            loExpandedSelection = loProfile.Expand(aoAnalysis.FilesReadOnly)
            loSection = aoAnalysis.Results.Item(loProfile.Key)
            loChartTable.Titles.Add(loExpandedSelection.Title & "_" & loExpandedSelection.Section.Name & " - " & lStrings.WaveLength & loSection.WaveLength.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses))
            loChartTable.Values.Add(loSection.WaveLength.GetValues())

            loChartTable.Titles.Add(loExpandedSelection.Title & "_" & loExpandedSelection.Section.Name & " - " & lStrings.SlopePSD & loSection.Slope.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses))
            ' The slope values are reversed against the unchanged wave length column, the same
            ' pairing as in the elevation wave length table.
            Dim loSlope As Single() = loSection.Slope.GetValues()
            Array.Reverse(loSlope)
            loChartTable.Values.Add(loSlope)
        Next

        Return loChartTable
    End Function

    ''' <summary>
    ''' Produces one row per selected profile with file, profile, section and wavelength filter
    ''' text, bound as the selection grid in the PDF; it takes any IAnalysis since it uses only
    ''' SelectedProfiles and FilesReadOnly.
    ''' </summary>
    Public Shared Function CreateSelectionTable(ByVal aoAnalysis As IAnalysis) As Data.DataTable

        Dim loDataTable As New DataTable
        ' The table locale follows the current culture, matching the culture used for other
        ' localized report text.
        loDataTable.Locale = Globalization.CultureInfo.CurrentCulture
        loDataTable.Columns.Add(lStrings.File, GetType(String))
        loDataTable.Columns.Add(lStrings.Profile, GetType(String))
        loDataTable.Columns.Add(lStrings.Section, GetType(String))
        loDataTable.Columns.Add(lStrings.Filter, GetType(String))
        Dim loRow As DataRow

        For Each loProfile As SelectedProfile In aoAnalysis.SelectedProfiles

            Dim loExpandedSelection As ExpandedSelection = loProfile.Expand(aoAnalysis.FilesReadOnly)
            ' Cells are filled by index, so positions 0 to 3 must match the order the four columns
            ' were added above.
            loRow = loDataTable.Rows.Add()
            loRow.Item(0) = loExpandedSelection.File.Name
            loRow.Item(1) = loExpandedSelection.Profile.Name.ToString()
            loRow.Item(2) = loExpandedSelection.Section.Name
            loRow.Item(3) = loProfile.WavelengthFilterInputs.ToString
        Next

        Return loDataTable
    End Function

End Class
End Namespace
