' Builds the tables behind the profilograph report: a chart table of response traces and
' DataTables for scallop defects, selected profiles, per-lot simulation results and wheel offsets.
' Each builder expands every selected profile against the analysis's read-only files to reach its
' file, section and title, then reads that profile's Result by selection key. Locations come out
' in mileposts or distance depending on the project setting, and numeric columns carry a format
' provider in their extended properties under Utils.EPND_TYPEFORMAT. The simulation table aligns
' every profile's lot results against the basis selection's lots by position.
Imports System.Globalization
Imports ZaldaTix.Common.Analyses.PG
Imports LORDATIX.Common
Imports LORDATIX.Units
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports ZaldaTix.Common.Analyses.PG.ScallopViewType
Imports Strings = ZaldaTix.Languages.Strings

Namespace Analyses

  Namespace PG
    Public NotInheritable Class Tables

      Private Sub New()
      End Sub

#Region " Responses Table "

      ''' <summary>
      ''' Adds two entries to Titles and Values for each selected profile, a location series and
      ''' then its cropped response trace, so the series for profile i sit at Values(2 * i) and
      ''' Values(2 * i + 1).
      ''' </summary>
      Public Shared Function CreateResponsesTable (aoAnalysis As ZaldaTix.Common.Analyses.PG.Analysis) As ChartTable
        Dim loTable As New ChartTable()
        Dim loExpSel As ExpandedSelection
        Dim loResult As Result

        For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
          loExpSel = loSelection.Expand(aoAnalysis.FilesReadOnly)
          loResult = aoAnalysis.Results(loSelection.Key)
          loTable.Titles.Add(loExpSel.Title & " - " & Workspace.Project.LocationText)
          ' The result's distance indexes are relative to the section, so the section start is
          ' added to reach file indexes; a section starting at index 100 with a DistanceStartIndex
          ' of 5 gives 105.
          loTable.Values.Add(Utils.GetLocations(
            loExpSel.File,
            loExpSel.Section.StartIndex + loResult.DistanceStartIndex.GetValue(),
            loExpSel.Section.StartIndex + loResult.DistanceStopIndex.GetValue()))
          loTable.Titles.Add(loExpSel.Title & " - " & Strings.ProfilographResponse &
            LORDATIX.Units.UnitConversion.Units(aoAnalysis.UnitInfo.ElevationUnit).ToString(UnitFormat.ShortNameSpaceAndParantheses))
          loTable.Values.Add(loResult.TraceCropped.GetValues(aoAnalysis.UnitInfo.ElevationUnit))
        Next

        Return loTable
      End Function
#End Region

#Region " Defects Results Table "

      ''' <summary>
      ''' Lists the scallops of one selection, optionally filtered to one defect type, with absolute
      ''' start and stop locations and height.
      ''' </summary>
      Public Shared Function CreateScallopsResultsTable (aoAnalysis As ZaldaTix.Common.Analyses.PG.Analysis, asSelectionKey As String, aiScallopView As eScallopViewType, asHeaderSeparator As String) As DataTable
        Dim loTable As New DataTable()
        Dim loNumberFormat As IFormatProvider
        Dim loBasisPI As Single
        Dim loUnitLoc As eUnit
        Dim loResult As Result = aoAnalysis.Results(asSelectionKey)
        Dim loExpSel As ExpandedSelection = aoAnalysis.SelectedProfiles.Item(asSelectionKey).Expand(
          aoAnalysis.FilesReadOnly)

        ' Mileposts or distance decide both the unit used to read scallop positions and the basis
        ' added to them.
        If Workspace.Project.UsingMileposts.GetValue() Then
          loUnitLoc = Workspace.Project.MilepostUnit
        Else
          loUnitLoc = Workspace.Project.DistanceUnit
        End If
        If Workspace.Project.UsingMileposts.GetValue() Then
          ' The location of the section's first sample is the basis; scallop StartX and StopX are
          ' offsets from it.
          loBasisPI = CType(loExpSel.File.Mileposts.GetValue(loExpSel.Section.StartIndex, loUnitLoc), Single)
        Else
          loBasisPI = CType(loExpSel.File.Distance.GetValue(loExpSel.Section.StartIndex, loUnitLoc), Single)
        End If

        loTable.Locale = CultureInfo.CurrentCulture
        loTable.Columns.Add(
          Strings.Scallop,
          GetType(String))

        loTable.Columns.Add(
          Strings.LocationStart &
          asHeaderSeparator &
          Workspace.Project.LocationText,
          GetType(Single))

        loTable.Columns.Add(
          Strings.LocationStop &
          asHeaderSeparator &
          Workspace.Project.LocationText,
          GetType(Single))

        loTable.Columns.Add(
          Strings.Height &
          asHeaderSeparator &
          UnitConversion.Units(Workspace.Project.ElevationUnit).ToString(UnitFormat.ShortNameParantheses),
          GetType(Single))

        ' An empty table still carries all four headers, and returning here keeps the
        ' DefectStats(0) read below from failing on an empty list.
        If loResult.DefectStats.Count = 0 Then
          Return loTable
        End If

        If Workspace.Project.UsingMileposts.GetValue() Then
          ' Mileposts get a format built from the fixed value 4, while distance gets one built
          ' from the project's distance unit.
          loNumberFormat = Utils.CreateNumberFormatInfo(4)
          loTable.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormat)
          loTable.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormat)
        Else
          loNumberFormat = Utils.CreateNumberFormatInfo(Workspace.Project.DistanceUnit)
          loTable.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormat)
          loTable.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormat)
        End If
        ' The height format comes from the first scallop, so every row is shown with that
        ' scallop's display format.
        loNumberFormat = loResult.DefectStats(0).Height.DisplayFormat
        loTable.Columns(3).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormat)

        For Each loScallop As DefectStat In loResult.DefectStats
          ' The view type and the defect type are compared through the same enumeration, so a
          ' single-type view keeps only scallops whose defect type casts to it.
          If aiScallopView = eScallopViewType.All OrElse aiScallopView = CType(loScallop.DefectType.GetValue(), eScallopViewType) Then 'if specific view is chosen show defect type only
            Dim loRow As DataRow = loTable.Rows.Add()
            loRow(0) = loScallop.DefectType.ToString()
            ' A section whose basis is 12.5 and a scallop with StartX 0.3 in the same unit gives a
            ' start location of 12.8.
            loRow(1) = loBasisPI + loScallop.StartX.GetValue(loUnitLoc)
            loRow(2) = loBasisPI + loScallop.StopX.GetValue(loUnitLoc)
            loRow(3) = loScallop.Height.GetValue(Workspace.Project.ElevationUnit)
          End If
        Next

        Return loTable
      End Function

#End Region

#Region " Selection Table "

      ''' <summary>
      ''' Writes one text row per selected profile: file, profile name, the reference flag as
      ''' Boolean text, section name and the wavelength filter inputs.
      ''' </summary>
      Public Shared Function CreateSelectionTable (aoAnalysis As IAnalysis) As DataTable
        Dim loTable As New DataTable()
        loTable.Locale = CultureInfo.CurrentCulture
        loTable.Columns.Add(Strings.File, GetType(String))
        loTable.Columns.Add(Strings.Profile, GetType(String))
        loTable.Columns.Add(Strings.Basis, GetType(String))
        loTable.Columns.Add(Strings.Section, GetType(String))
        loTable.Columns.Add(Strings.Filter, GetType(String))

        Dim loExpSel As ExpandedSelection
        For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
          loExpSel = loSelection.Expand(aoAnalysis.FilesReadOnly)
          Dim loRow As DataRow = loTable.Rows.Add()
          loRow(0) = loExpSel.File.Name
          loRow(1) = loExpSel.Profile.Name.ToString()
          loRow(2) = loSelection.IsReference.ToString()
          loRow(3) = loExpSel.Section.Name
          loRow(4) = loSelection.WavelengthFilterInputs.ToString()
        Next
        Return loTable
      End Function
#End Region

#Region " Simulation Table "

      ''' <summary>
      ''' Lays out two location columns followed by one column per selected profile, then adds one
      ''' row for each valid lot of the basis selection.
      ''' </summary>
      Public Shared Function CreateSimulationResultsTable (aoAnalysis As ZaldaTix.Common.Analyses.PG.Analysis, asHeaderSeparator As String) As DataTable
        Dim loTable As New DataTable()
        loTable.Locale = CultureInfo.CurrentCulture
        loTable.Columns.Add(Strings.LocationStart & asHeaderSeparator & Workspace.Project.LocationText, GetType(String))
        loTable.Columns.Add(Strings.LocationStop & asHeaderSeparator & Workspace.Project.LocationText, GetType(String))

        For Each sProfile As String In (From loSelection In aoAnalysis.SelectedProfiles Select loSelection.Expand(aoAnalysis.FilesReadOnly).Title)
          ' The column is added without a name, so its header text lives only in Caption.
          Dim colName As DataColumn = loTable.Columns.Add(Nothing, GetType(String))
          ' Metric analyses label the profile values in millimeters per kilometer, others in
          ' inches per mile.
          If aoAnalysis.UsingMetric Then
            colName.Caption = sProfile & asHeaderSeparator & UnitConversion.Units(eUnit.MillimetersPerKilometer).ToString(UnitFormat.ShortNameParantheses)
          Else
            colName.Caption = sProfile & asHeaderSeparator & UnitConversion.Units(eUnit.InchesPerMile).ToString(UnitFormat.ShortNameParantheses)
          End If
        Next

        Dim lnIndex As Integer
        Dim loRow As DataRow
        Dim loFile As DataFile = aoAnalysis.SelectedProfiles.BasisSelection.Expand(aoAnalysis.FilesReadOnly).File

        Dim loBasisLots As IList(Of LotStat) =
          aoAnalysis.Results(aoAnalysis.SelectedProfiles.BasisSelection.Key).LotStats
        ' Counts the basis lots by position, including invalid ones, so that other results are
        ' read at the same position as the basis lot.
        Dim lnLotCount As Integer = 0

        ' The number of basis lots is an upper bound on the rows, because only valid lots produce
        ' one.
        loTable.MinimumCapacity = loBasisLots.Count
        For Each loTheLot As LotStat In loBasisLots
          ' Invalid basis lots add no row but still advance lnLotCount below; with basis lots
          ' valid, invalid, valid, rows come from positions 0 and 2.
          If loTheLot.Valid Then
            loRow = loTable.Rows.Add()
            If Workspace.Project.UsingMileposts.GetValue() Then
              loRow(0) = loFile.Mileposts.ToString(loTheLot.StartIndex, Workspace.Project.MilepostUnit)
              loRow(1) = loFile.Mileposts.ToString(loTheLot.StopIndex, Workspace.Project.MilepostUnit)
            Else
              loRow(0) = loFile.Distance.ToString(loTheLot.StartIndex, Workspace.Project.DistanceUnit)
              loRow(1) = loFile.Distance.ToString(loTheLot.StopIndex, Workspace.Project.DistanceUnit)
            End If

            lnIndex = 2
            ' Results are read in selected-profile order and must line up with the profile columns. Each
            ' result's lot at the same position as the basis lot fills its cell, and missing or
            ' invalid lots show as not applicable.
            For Each loSelection As SelectedProfile In aoAnalysis.SelectedProfiles
              Dim loRes As Result = aoAnalysis.Results(loSelection.Key)

              ' A result with fewer lots than the basis gets not applicable here; a result with
              ' only two lots shows it in the row for basis position 2.
              If lnLotCount < loRes.LotStats.Count Then
                loTheLot = loRes.LotStats(lnLotCount)
                If Not loTheLot.Valid Then
                  loRow(lnIndex) = Strings.NotApplicable
                Else
                  ' The analysis setting chooses rounded or raw PI text for every cell in the
                  ' table.
                  If aoAnalysis.UseRoundedPI.GetValue Then
                    loRow(lnIndex) = loTheLot.RoundedPI.ToString()
                  Else
                    loRow(lnIndex) = loTheLot.RawPI.ToString()
                  End If
                End If
              Else
                loRow(lnIndex) = Strings.NotApplicable
              End If
              lnIndex += 1
            Next
          End If
          lnLotCount += 1
        Next

        Return loTable
      End Function

#End Region

#Region " Wheel Offsets Table "

      ''' <summary>
      ''' Writes one row per wheel offset, named Offset 1, Offset 2 and so on, with its value in the
      ''' offsets' own unit.
      ''' </summary>
      Public Shared Function CreateWheelOffsetsTable (aoAnalysis As ZaldaTix.Common.Analyses.PG.Analysis) As DataTable
        Dim loTable As New DataTable()
        loTable.Locale = CultureInfo.CurrentCulture
        loTable.Columns.Add(Strings.Name, GetType(String))
        loTable.Columns.Add(Strings.Value & aoAnalysis.WheelOffsets.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses), GetType(Single))

        ' The value column gets a format provider built from the fixed value 2.
        Dim loNumberFormat As IFormatProvider = Utils.CreateNumberFormatInfo(2)
        loTable.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormat)
        For lnIndex As Integer = 0 To aoAnalysis.WheelOffsets.Length - 1
          Dim loRow As DataRow = loTable.Rows.Add()
          loRow(0) = Strings.Offset & " " & (lnIndex + 1).ToString(CultureInfo.CurrentCulture)
          loRow(1) = aoAnalysis.WheelOffsets.GetValue(lnIndex)
        Next

        Return loTable
      End Function

#End Region

    End Class
  End Namespace
End Namespace
