Imports LORDATIX
Imports System.IO
Imports LORDATIX.Common.UnitConversion
Imports LORDATIX.Common.RoadProfiling
Imports LORDATIX.Profiles

''' <summary>
''' Presentation model for ZaldaTix project viewer and components.
''' </summary>
Partial Public NotInheritable Class ViewerModels

    ''' <summary>
    ''' Private, so the class is only used through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Creates a table of all selected profiles by module and length variables.
    ''' </summary>
    Public Shared Function CreateSelectionsTable(ByVal aoProject As Common.Project) As Common.ChartTable
        Dim lsTitle As String
        Dim loElevation() As Single
        Dim loDistance() As Double = Nothing
        Dim loReturnTable As New Common.ChartTable
        Dim loExpandedSelection As Common.ExpandedSelection

        'Add both distances and elevations to the ChartTable for each selection
        For Each loSelection As Common.SelectedProfile In aoProject.Viewer.SelectedProfiles

            'Expand the selected profile so we have access to the file, module, and section inside it.
            loExpandedSelection = loSelection.Expand(aoProject.Files.AsReadOnlyDictionary)

            ' Each selection adds its distance series first and then its elevation series. The
            ' titles below follow the same order, so Values(i) and Titles(i) stay paired.
            If aoProject.UsingMileposts.GetValue Then
                ' The milepost series takes the metric flag rather than the project's distance
                ' unit.
                loDistance = loExpandedSelection.File.GetMilepostArray(loSelection.SectionKey.GetValue, aoProject.UsingMetric.GetValue)
                loReturnTable.Values.Add(loDistance)
            Else
                loDistance = loExpandedSelection.File.GetDistanceArray(loSelection.SectionKey.GetValue, aoProject.DistanceUnit)
                loReturnTable.Values.Add(loDistance)
            End If
            loDistance = Nothing
            ' Elevation is looked up by profile and section, while distance is looked up by
            ' section alone.
            loElevation = loExpandedSelection.File.GetElevationArray(             'Get the elevation data
                               loSelection.ProfileKey.GetValue,
                               loSelection.SectionKey.GetValue,
                              aoProject.ElevationUnit)

            loReturnTable.Values.Add(loElevation)                                 'Add elevations to chart table
            'Create a title for the selection
            lsTitle = loExpandedSelection.Title & VIEWERMODELS_START_LOCATION & aoProject.LocationText
            loReturnTable.Titles.Add(lsTitle)                                     'Add distance data label to chart table
            lsTitle = loExpandedSelection.Title & VIEWERMODELS_ELEVATION_IN_MODULE & loExpandedSelection.Section.Name
            loReturnTable.Titles.Add(lsTitle)                                     'Add elevation data label to chart table
        Next
        ' With no selected profiles, the table comes back empty.
        Return loReturnTable
    End Function

End Class
