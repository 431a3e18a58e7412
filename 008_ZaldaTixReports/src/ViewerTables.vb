' Builds the two per-file DataTables the PDF viewer report prints: a list of profiles with their
' side and sensor location, and a name/value/unit list of recording details. Both tables use the
' current culture and hold only string columns, so they can be bound straight to a grid.
Imports System.Linq
Imports System.Globalization
Imports LORDATIX.Units
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.C
Imports LORDATIX.Properties
Imports ZaldaTix.Common
Imports ZaldaTix.Languages

Public NotInheritable Class ViewerTables
  Private Sub New()
  End Sub

  Public Shared Function CreateProfilesTable(ByVal aoFile As DataFile) As DataTable
    Dim loTable As New DataTable
    ' The first profile's location unit decides whether the sensor-location column exists, so the
    ' file needs at least one profile.
    Dim loUnit As Unit = aoFile.Profiles(0).Location.Unit
    loTable.Locale = CultureInfo.CurrentCulture
    loTable.Columns.Add(Strings.Name, GetType(String))
    loTable.Columns.Add(Strings.Location, GetType(String))
    If Not loUnit Is Nothing Then
      loTable.Columns.Add(Strings.SensorLocation & loUnit.ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(String))
    End If

    For Each loProfile In aoFile.Profiles
      Dim loRow As DataRow = loTable.Rows.Add()
      loRow(0) = loProfile.Name.ToString
      Select Case loProfile.Type.GetValue
        Case eChannelType.Center
          loRow(1) = Strings.Center
        Case eChannelType.Left
          loRow(1) = Strings.Left
        Case eChannelType.Right
          loRow(1) = Strings.Right
        ' Channel types other than center, left and right print as undefined.
        Case Else
          loRow(1) = Strings.Undefined
      End Select
      If Not loUnit Is Nothing Then
        loRow(2) = loProfile.Location.ToString(loUnit.ID)
      End If
    Next
    Return loTable
  End Function

  Public Shared Function CreateDataInfoTable(ByVal aoFile As DataFile) As DataTable
    Dim loTable As New DataTable
    Dim liNumProfiles As Integer
    Dim liIndex As Integer
    Dim loRow As DataRow
    Dim leIntervalUnit As eUnit
    Dim leDistanceUnit As eUnit
    Dim leMilepostUnit As eUnit
    Dim loSection As Section = aoFile.Sections.TotalSection

    ' Interval, distance and milepost units follow the project's metric setting, while Length and
    ' EffectiveLength use the project's distance unit.
    If Workspace.Project.UsingMetric.GetValue Then
      leIntervalUnit = eUnit.Millimeters
      leDistanceUnit = eUnit.Meters
      leMilepostUnit = eUnit.Kilometers
    Else
      leIntervalUnit = eUnit.Inches
      leDistanceUnit = eUnit.Feet
      leMilepostUnit = eUnit.Miles
    End If

    loTable.Locale = CultureInfo.CurrentCulture
    loTable.Columns.Add(Strings.Name, GetType(String))
    loTable.Columns.Add(Strings.Value, GetType(String))
    loTable.Columns.Add(Strings.Unit)

    liNumProfiles = aoFile.Profiles.Count
    ' The body runs at most once because of Exit For; a file with no profiles yields a table with
    ' columns but no rows.
    For liIndex = 1 To liNumProfiles
      loRow = loTable.Rows.Add()
      loRow(0) = Strings.ProfilerDirection
      ' A direction that is neither forward nor reverse leaves the value cell unset.
      If aoFile.ProfilerDirection = eDirectionOfTravel.Forward Then
        loRow(1) = Strings.Forward
      ElseIf aoFile.ProfilerDirection = eDirectionOfTravel.Reverse Then
        loRow(1) = Strings.Reverse
      End If
      loRow(2) = ""

      loRow = loTable.Rows.Add()
      loRow(0) = Strings.SampleInterval
      loRow(1) = aoFile.SampleInterval.ToString(leIntervalUnit)
      loRow(2) = UnitConversion.Units(leIntervalUnit).ToString

      loRow = loTable.Rows.Add()
      loRow(0) = Strings.Length
      ' Lengths are formatted to four decimal places in the current culture.
      loRow(1) = aoFile.Length.GetValue.ToString("0.0000", CultureInfo.CurrentCulture)
      loRow(2) = UnitConversion.Units(Workspace.Project.DistanceUnit).ToString

      loRow = loTable.Rows.Add()
      loRow(0) = Strings.EffectiveLength
      loRow(1) = aoFile.EffectiveLength.GetValue.ToString("0.0000", CultureInfo.CurrentCulture)
      loRow(2) = UnitConversion.Units(Workspace.Project.DistanceUnit).ToString

      loRow = loTable.Rows.Add()
      loRow(0) = Strings.LeadInLength
      ' Lead-in is the samples before the total section's start: with StartIndex 200 and a 0.025 m
      ' interval it is 5 m.
      loRow(1) = (loSection.StartIndex * aoFile.SampleInterval.GetValue(leDistanceUnit)).ToString(CultureInfo.CurrentCulture)
      loRow(2) = UnitConversion.Units(leDistanceUnit).ToString

      loRow = loTable.Rows.Add()
      loRow(0) = Strings.LeadOutLength
      ' Lead-out counts samples after StopIndex: 1000 points with StopIndex 949 leave 50 samples,
      ' so 1.25 m at 0.025 m.
      loRow(1) = ((aoFile.NumPoints.GetValue - loSection.StopIndex - 1) * aoFile.SampleInterval.GetValue(leDistanceUnit)).ToString(CultureInfo.CurrentCulture)
      loRow(2) = UnitConversion.Units(leDistanceUnit).ToString

      loRow = loTable.Rows.Add()
      loRow(0) = Strings.Offset
      loRow(1) = aoFile.DistanceOffset.ToString(leDistanceUnit)
      loRow(2) = UnitConversion.Units(leDistanceUnit).ToString

      loRow = loTable.Rows.Add()
      loRow(0) = Strings.BeginningMilepost
      loRow(1) = aoFile.StartMilepost.ToString(leMilepostUnit)
      loRow(2) = UnitConversion.Units(leMilepostUnit).ToString

      Exit For
    Next

    Return loTable
  End Function
End Class
