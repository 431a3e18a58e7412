' Exports and charts grinding locations for a smoothness assurance analysis. A KML export writes
' one placemark line per grinding location, and three chart classes draw long-continuous ride
' quality, elevation profile and short-continuous ride quality. The KML path reads the grinding
' locations table, looks up each location's route by key and writes its points. It nests them
' inside a folder for the first selected profile's section, alongside section start/stop and event
' data. Each chart's Draw plots result series, reads the Y range of the plotted data into
' DataMinY/DataMaxY, then overlays grinding locations across that range. DataMinY/DataMaxY start
' as Double.MaxValue/Double.MinValue and keep those values until Draw assigns them.
Imports System.Globalization
Imports System.IO
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.SAM
Imports ZaldaTix.Common.Analyses.Grinding
Imports ZaldaTix.Reports.Analyses
Imports ZaldaTix.Reports.SAMGenerator
Imports ZaldaTix.Reports.Utils
Imports LORDATIX.Profiles
Imports LORDATIX.UI.Win
Imports LORDATIX.Units

Namespace Analyses.SAM
  Public NotInheritable Class GrindingReports
    ''' <summary>
    ''' The private constructor prevents instances, so the class is used only through its Shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "KML"
    ' Documentation for KML
    ' http://code.google.com/apis/kml/documentation/preview?hl=en
    Public Shared Sub CreateKML(ByVal aoProject As Project,
                                ByVal aoStream As Stream)
      Dim loFiles = aoProject.Files
      Dim loWriter = KML.CreateXmlWriter(aoStream)
      ' CType throws InvalidCastException if the analysis stored under SmoothnessAssurance is not
      ' a SAM Analysis.
      Dim loSAM = CType(aoProject.Analyses(eAnalysisType.SmoothnessAssurance), ZaldaTix.Common.Analyses.SAM.Analysis)
      ' Columns 1 and 2 of this table supply the from/to text of each placemark name, and column 6
      ' supplies the key of its grinding location.
      Dim loTable = SAMGenerator.CreateGrindingLocationsTable(loSAM, False)

      ' Only the first selected profile is exported, so an empty selection makes index 0 fail.
      Dim loFileSection = loSAM.SelectedProfiles(0).Expand(loFiles.AsReadOnlyDictionary())


      Dim loLocation As GrindingLocation

      ' Elements nest as Document > section Folder > "Grinding Locations" Folder > Placemark >
      ' LineString > coordinates, and each WriteEndElement closes them in reverse order.
      With loWriter
        .WriteStartElement("Document")
        .WriteElementString("name", aoProject.Title)
        .WriteElementString("open", "1")

        ' Defines the style with id "grind" that each placemark references through styleUrl
        ' "#grind".
        KML.WriteStyle(loWriter, "grind", Color.SandyBrown, 6)

        .WriteStartElement("Folder")
        .WriteElementString("name", loFileSection.Title)
        .WriteElementString("open", "1")

        ' Start/stop data sits in the section folder ahead of the grinding folder.
        KML.WriteSectionStartStop(loWriter, loFileSection.Section)

        .WriteStartElement("Folder")
        .WriteElementString("name", "Grinding Locations")

        For Each loRow As DataRow In loTable.Rows
          .WriteStartElement("Placemark")
          .WriteElementString("styleUrl", "#grind")
          ' The label comes from Workspace.Project rather than aoProject, giving for example
          ' "Station: 100 to 250" when LocationText is "Station".
          .WriteElementString("name", Workspace.Project.LocationText & ": " & CStr(loRow(1)) & " to " & CStr(loRow(2)))

          .WriteStartElement("LineString")
          .WriteElementString("tessellate", "1")
          ' KML coordinates are comma-separated tuples divided by whitespace, so each point
          ' becomes "X,Y,0 " with the trailing space as separator.
          .WriteStartElement("coordinates")
          ' The table key in column 6 must exist in the strategy's GrindingLocations, since the
          ' route comes from that lookup.
          loLocation = loSAM.SelectedGrindingStrategy.GrindingLocations(CStr(loRow(6)))
          For lnRouteIndex = 0 To loLocation.Route.Count - 1
            ' Invariant culture keeps "." as the decimal separator, so 12.5 is written as "12.5"
            ' whatever the user's locale.
            .WriteValue(loLocation.Route(lnRouteIndex).X.ToString(CultureInfo.InvariantCulture) & "," _
              & loLocation.Route(lnRouteIndex).Y.ToString(CultureInfo.InvariantCulture) & ",0 ")
          Next

          .WriteEndElement() 'coordinates
          .WriteEndElement() 'LineString
          .WriteEndElement() 'Placemark
        Next

        .WriteEndElement() 'Folder
        ' Events are written after the grinding folder closes, so they stay inside the section
        ' folder.
        KML.WriteEvents(loWriter, loFileSection.File)

        .WriteEndElement() 'Folder
        .WriteEndElement() 'Document
        ' Closing the writer ends the document, so nothing more can be written through it.
        .Close()
      End With

    End Sub

#End Region
  End Class

  ''' <summary>
  ''' Draws the long-continuous ride quality series for the first selected profile with its
  ''' threshold, grinding locations and event markers.
  ''' </summary>
  Public Class GrindingLongContinuousChart
    Private _DataMinY As Double = Double.MaxValue
    Private _DataMaxY As Double = Double.MinValue
    Public Property DataMinY() As Double
      Get
        Return Me._DataMinY
      End Get
      Private Set(ByVal value As Double)
        Me._DataMinY = value
      End Set
    End Property
    Public Property DataMaxY() As Double
      Get
        Return Me._DataMaxY
      End Get
      Private Set(ByVal value As Double)
        Me._DataMaxY = value
      End Set
    End Property
    ''' <summary>
    ''' Steps run in a fixed order: series are drawn before the Y range is read so the range covers
    ''' them, and the threshold is added after that read. Grinding locations are drawn last using
    ''' the captured range.
    ''' </summary>
    Public Sub Draw(ByVal aChart As ChartEx,
                    ByVal aPrinting As Boolean,
                    ByVal aAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis,
                    ByVal aUnits As UnitInformation)

      ' Painting stays suspended until ResumePainting at the end, so the chart is not repainted
      ' between steps.
      aChart.SuspendPainting()
      aChart.Initialize(True, GetChartTemplate(aPrinting))
      aChart.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
      aChart.Legend.Visible = True

      Charts.AddGrindingLocationsLegend(aChart.ChartGroups.Group0.ChartData.SeriesList)
      aChart.ChartArea.AxisX.Text = Workspace.Project.LocationText

      ' RN gets a reversed Y axis fixed from 0 to 5. Other indices keep an automatic axis labelled
      ' with the index name and the threshold's unit.
      If aAnalysis.SelectedLongContinuous.RideQualityIndex = RideQualityIndex.RN Then
        aChart.ChartArea.AxisY.Reversed = True
        aChart.ChartArea.AxisY.Min = 0
        aChart.ChartArea.AxisY.Max = 5
        aChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.RNDeficiency
      Else
        aChart.ChartArea.AxisY.Text = ZaldaTix.Common.RQIndexType.ToString(aAnalysis.SelectedLongContinuous.RideQualityIndex) &
          aAnalysis.SelectedLongContinuous.Threshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
      End If

      Dim lsTitle As String
      Dim loExpandedSel As ExpandedSelection = aAnalysis.SelectedProfiles(0).Expand(aAnalysis.FilesReadOnly)

      ' Item1 and Item2 are fetched separately, and either may be Nothing, in which case its
      ' series is skipped.
      Dim loDetailResults = aAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item1, False, eContinuousType.LongContinuous)
      If loDetailResults IsNot Nothing Then
        ' Combined profiles yield a single series named after the file. Otherwise the first result
        ' belongs to the left channel and the second to the right channel.
        If aAnalysis.SelectedLongContinuous.IsCombinedProfiles Then
          lsTitle = loExpandedSel.File.Name
        Else
          ' For a file named "Run1" whose left profile is "L", the series title is "Run1_L".
          lsTitle = loExpandedSel.File.Name & "_" & loExpandedSel.File.Profiles.ItemByType(eChannelType.Left).Name.GetValue
        End If

        Charts.DrawContinuous(aChart, aAnalysis, loDetailResults, lsTitle, aUnits)
      End If

      loDetailResults = aAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item2, False, eContinuousType.LongContinuous)
      If loDetailResults IsNot Nothing Then
        ' Item2 is titled with the right profile's name and is drawn without checking
        ' IsCombinedProfiles.
        lsTitle = loExpandedSel.File.Name & "_" & loExpandedSel.File.Profiles.ItemByType(eChannelType.Right).Name.GetValue
        Charts.DrawContinuous(aChart, aAnalysis, loDetailResults, lsTitle, aUnits)
      End If

      ' Read from the chart data after the series are drawn, so the values are the plotted minimum
      ' and maximum and become the vertical extent of the grinding overlay.
      Me.DataMinY = aChart.ChartGroups.Group0.ChartData.MinY
      Me.DataMaxY = aChart.ChartGroups.Group0.ChartData.MaxY

      ' The threshold line is drawn at the threshold's numeric value into the same chart data.
      Charts.DrawContinuousThreshold(aChart.ChartGroups.Group0.ChartData, aAnalysis.SelectedLongContinuous.Threshold.GetValue)

      aChart.ArrangeElements()
      aChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
      aChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)

      ' Grinding locations are drawn only when a strategy is selected, and only after the axes
      ' have been arranged and formatted.
      If aAnalysis.SelectedGrindingStrategy IsNot Nothing Then
        Charts.DrawGrindingLocations(aChart,
          loExpandedSel.File,
          loExpandedSel.Section,
          aAnalysis.SelectedGrindingStrategy.GrindingLocations,
          Me.DataMinY,
          Me.DataMaxY)
      End If
      Utils.ShowEventMarkers(aAnalysis.SelectedProfiles, aChart)

      aChart.ResumePainting()

    End Sub
  End Class

  ''' <summary>
  ''' Draws the elevation profile or profiles of the first selected profile with grinding locations
  ''' and event markers.
  ''' </summary>
  Public Class GrindingProfileChart
    Private _DataMinY As Double = Double.MaxValue
    Private _DataMaxY As Double = Double.MinValue
    Public Property DataMinY() As Double
      Get
        Return Me._DataMinY
      End Get
      Private Set(ByVal value As Double)
        Me._DataMinY = value
      End Set
    End Property
    Public Property DataMaxY() As Double
      Get
        Return Me._DataMaxY
      End Get
      Private Set(ByVal value As Double)
        Me._DataMaxY = value
      End Set
    End Property
    ''' <summary>
    ''' The analysis comes first in this Draw signature, unlike the two continuous charts.
    ''' </summary>
    Public Sub Draw(ByVal aoAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis,
                    ByVal aChart As ChartEx,
                    ByVal abPrinting As Boolean)
      aChart.SuspendPainting()
      aChart.Initialize(True, GetChartTemplate(abPrinting))
      aChart.Legend.Visible = True

      Charts.AddGrindingLocationsLegend(aChart.ChartGroups.Group0.ChartData.SeriesList)

      ' An unanalyzed analysis gets only the template, legend and resume, leaving
      ' DataMinY/DataMaxY at their initial sentinels.
      If aoAnalysis.Analyzed Then
        aChart.ChartArea.AxisX.Text = Workspace.Project.LocationText

        ' The secondary Y axis is fixed from 0 to 1 and hidden, so it shows no scale.
        aChart.ChartArea.AxisY2.Min = 0
        aChart.ChartArea.AxisY2.Max = 1
        aChart.ChartArea.AxisY2.Visible = False

        Dim lsTitle As String
        Dim loExpandedSel As ExpandedSelection = aoAnalysis.SelectedProfiles(0).Expand(aoAnalysis.FilesReadOnly)
        ' Item1 holds the only profile for a one-profile file, or the left profile otherwise.
        Dim loWaveResults As WavelengthFilterResults = aoAnalysis.Results.Profile(eSAMResultItemNumber.Item1, False)
        aChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.Elevation & UnitConversion.Units(Workspace.Project.ElevationUnit).ToString(UnitFormat.ShortNameSpaceAndParantheses)

        ' A one-profile file is titled by the selection alone. Otherwise the left and right
        ' profiles are drawn from the first and second results.
        If loExpandedSel.File.Profiles.Count = 1 Then
          lsTitle = loExpandedSel.Title

          Charts.DrawProfile(aChart,
            loWaveResults,
            aoAnalysis.SelectionLeaveOutStatus,
            loExpandedSel.File,
            lsTitle)
        Else
          lsTitle = loExpandedSel.Title & " - " & loExpandedSel.File.Profiles.ItemByType(eChannelType.Left).Name.ToString

          Charts.DrawProfile(aChart,
            loWaveResults,
            aoAnalysis.SelectionLeaveOutStatus,
            loExpandedSel.File,
            lsTitle)

          ' Item2 supplies the right profile's results.
          loWaveResults = aoAnalysis.Results.Profile(eSAMResultItemNumber.Item2, False)
          lsTitle = loExpandedSel.Title & " - " & loExpandedSel.File.Profiles.ItemByType(eChannelType.Right).Name.ToString

          Charts.DrawProfile(aChart,
            loWaveResults,
            aoAnalysis.SelectionLeaveOutStatus,
            loExpandedSel.File,
            lsTitle)
        End If

        ' The Y range is taken after all profiles are drawn so the grinding overlay spans the full
        ' elevation range.
        Me.DataMinY = aChart.ChartGroups.Group0.ChartData.MinY
        Me.DataMaxY = aChart.ChartGroups.Group0.ChartData.MaxY

        ' Unlike the continuous charts, this draws before ArrangeElements and without checking for
        ' a selected grinding strategy.
        Charts.DrawGrindingLocations(aChart,
          loExpandedSel.File,
          loExpandedSel.Section,
          aoAnalysis.SelectedGrindingStrategy.GrindingLocations,
          Me.DataMinY,
          Me.DataMaxY)
        Utils.ShowEventMarkers(aoAnalysis.SelectedProfiles, aChart)

        aChart.ArrangeElements()
        aChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
        aChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)
      End If

      aChart.ResumePainting()
    End Sub
  End Class

  ''' <summary>
  ''' Same drawing sequence as the long-continuous chart, but it reads SelectedShortContinuous and
  ''' ShortContinuous results.
  ''' </summary>
  Public Class GrindingShortContinuousChart
    Private _DataMinY As Double = Double.MaxValue
    Private _DataMaxY As Double = Double.MinValue
    Public Property DataMinY() As Double
      Get
        Return Me._DataMinY
      End Get
      Private Set(ByVal value As Double)
        Me._DataMinY = value
      End Set
    End Property
    Public Property DataMaxY() As Double
      Get
        Return Me._DataMaxY
      End Get
      Private Set(ByVal value As Double)
        Me._DataMaxY = value
      End Set
    End Property
    Public Sub Draw(ByVal aChart As ChartEx,
                    ByVal aPrinting As Boolean,
                    ByVal aAnalysis As ZaldaTix.Common.Analyses.SAM.Analysis,
                    ByVal aUnits As UnitInformation)

      aChart.SuspendPainting()
      aChart.Initialize(True, GetChartTemplate(aPrinting))
      aChart.ChartGroups.Group0.ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
      aChart.Legend.Visible = True

      Charts.AddGrindingLocationsLegend(aChart.ChartGroups.Group0.ChartData.SeriesList)
      aChart.ChartArea.AxisX.Text = Workspace.Project.LocationText

      If aAnalysis.SelectedShortContinuous.RideQualityIndex = RideQualityIndex.RN Then
        aChart.ChartArea.AxisY.Reversed = True
        aChart.ChartArea.AxisY.Min = 0
        aChart.ChartArea.AxisY.Max = 5
        aChart.ChartArea.AxisY.Text = ZaldaTix.Languages.Strings.RNDeficiency
      Else
        aChart.ChartArea.AxisY.Text = ZaldaTix.Common.RQIndexType.ToString(aAnalysis.SelectedShortContinuous.RideQualityIndex) &
          aAnalysis.SelectedShortContinuous.Threshold.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
      End If

      Dim lsTitle As String
      Dim loExpandedSel As ExpandedSelection = aAnalysis.SelectedProfiles(0).Expand(aAnalysis.FilesReadOnly)

      Dim loDetailResults = aAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item1, False, eContinuousType.ShortContinuous)
      If loDetailResults IsNot Nothing Then
        ' Combined profiles yield a single series named after the file, and otherwise the first
        ' result is titled with the left channel's name.
        If aAnalysis.SelectedShortContinuous.IsCombinedProfiles Then
          lsTitle = loExpandedSel.File.Name
        Else
          lsTitle = loExpandedSel.File.Name & "_" & loExpandedSel.File.Profiles.ItemByType(eChannelType.Left).Name.GetValue
        End If

        Charts.DrawContinuous(aChart, aAnalysis, loDetailResults, lsTitle, aUnits)
      End If

      loDetailResults = aAnalysis.Results.RQContinuous(eSAMResultItemNumber.Item2, False, eContinuousType.ShortContinuous)
      If loDetailResults IsNot Nothing Then
        lsTitle = loExpandedSel.File.Name & "_" & loExpandedSel.File.Profiles.ItemByType(eChannelType.Right).Name.GetValue
        Charts.DrawContinuous(aChart, aAnalysis, loDetailResults, lsTitle, aUnits)
      End If

      ' Captured after both series and before the threshold, so the threshold does not enter
      ' DataMinY/DataMaxY.
      Me.DataMinY = aChart.ChartGroups.Group0.ChartData.MinY
      Me.DataMaxY = aChart.ChartGroups.Group0.ChartData.MaxY
      Charts.DrawContinuousThreshold(aChart.ChartGroups.Group0.ChartData, aAnalysis.SelectedShortContinuous.Threshold.GetValue)

      aChart.ArrangeElements()
      aChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.X)
      aChart.FormatAxisAnnotation(C1.Win.C1Chart.AxisIdEnum.Y)

      If aAnalysis.SelectedGrindingStrategy IsNot Nothing Then
        Charts.DrawGrindingLocations(aChart,
          loExpandedSel.File,
          loExpandedSel.Section,
          aAnalysis.SelectedGrindingStrategy.GrindingLocations,
          Me.DataMinY,
          Me.DataMaxY)
      End If
      Utils.ShowEventMarkers(aAnalysis.SelectedProfiles, aChart)

      aChart.ResumePainting()

    End Sub
  End Class
End Namespace
