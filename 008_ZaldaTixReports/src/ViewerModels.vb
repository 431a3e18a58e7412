' Builds the chart table shared by the text and Excel viewer reports from the project's selected
' profiles. Each selection adds a distance series then an elevation series, plus two titles, so
' Values and Titles grow in step, two entries per selection.
Imports LORDATIX
Imports LORDATIX.Units
Imports LORDATIX.Statistics
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.C
Imports ZaldaTix.Common
Imports ZaldaTix.Common.C
Imports ZaldaTix.Languages

Public NotInheritable Class ViewerModels
  Private Sub New()
  End Sub

  Public Shared Function CreateSelectionsTable(ByVal aoProject As Project) As ChartTable
    Dim lsTitle As String
    Dim laElevations() As Single
    Dim laDistances() As Double
    Dim loExpandedSel As ExpandedSelection
    Dim loResults As New ChartTable

    For Each loSelection As SelectedProfile In aoProject.Viewer.SelectedProfiles

      loExpandedSel = loSelection.Expand(aoProject.Files.AsReadOnlyDictionary)

      ' Distances are mileposts in metric or imperial units when mileposts are on, otherwise plain
      ' distances in the project's distance unit.
      If aoProject.UsingMileposts.GetValue = True Then
        laDistances = loExpandedSel.File.GetMilepostArray(loSelection.SectionKey.GetValue, aoProject.UsingMetric.GetValue)
        loResults.Values.Add(laDistances)
      Else
        laDistances = loExpandedSel.File.GetDistanceArray(loSelection.SectionKey.GetValue, aoProject.DistanceUnit)
        loResults.Values.Add(laDistances)
      End If
      laElevations = loExpandedSel.File.GetElevationArray(loSelection.ProfileKey.GetValue, loSelection.SectionKey.GetValue, aoProject.ElevationUnit)

      loResults.Values.Add(laElevations)

      lsTitle = String.Format("{0} - {1}", loExpandedSel.Title, aoProject.LocationText)
      loResults.Titles.Add(lsTitle)

      ' With title "Run1", section "A" and a unit short name "m", this gives "Run1_A (m)".
      lsTitle = String.Format("{0}_{1} ({2})", loExpandedSel.Title, loExpandedSel.Section.Name, UnitConversion.Units(aoProject.ElevationUnit).ToString(UnitFormat.ShortNameNone))
      loResults.Titles.Add(lsTitle)
    Next

    Return loResults
  End Function


End Class
