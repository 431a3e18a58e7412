' Writes a KML document of the grinding locations in a project's measurement analysis to the given
' stream. A grinding-locations table is built from the analysis, and only the first selected
' profile is expanded, giving the outer folder's title, section and events. Each table row becomes
' a placemark whose line comes from the selected grinding strategy, looked up by the key in column
' 6. Elements are opened and closed in strict nesting (kml, selection folder, locations folder,
' placemarks), so any step added must keep the end-element calls balanced.
Option Strict On
Option Explicit On
Option Infer Off
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses

Public NotInheritable Class GrindingReports
  ''' <summary>
  ''' The private constructor blocks instances, so callers use only the shared method.
  ''' </summary>
  Private Sub New()
  End Sub

  Public Shared Sub CreateKML(ByVal aoProject As Project, ByVal aoStream As System.IO.Stream)

    Dim oXMLWriter As Xml.XmlWriter = KML.CreateXmlWriter(aoStream)

    ' CType throws if the measurement-analysis entry is not a SAM analysis.
    Dim moAnalysis As Analyses.SAM.Analysis = CType(aoProject.Analyses(AnalysisType.eAnalysisType.MeasurementAnalysis), Analyses.SAM.Analysis)

    Dim moResultsTable As DataTable = Analyses.SAM.Tables.CreateGrindingLocationsTable(moAnalysis, False)

    Dim moExpandedSelection As ExpandedSelection = CType(moAnalysis, IAnalysis).SelectedProfiles(0).Expand(aoProject.Files.AsReadOnlyDictionary)

    With oXMLWriter
      .WriteStartElement("kml")
      .WriteElementString("name", aoProject.Title)
      .WriteElementString("open", "1")

      KML.WriteStyle(oXMLWriter, "GrindingLocation", Drawing.Color.SandyBrown, 6)

      .WriteStartElement("Folder")
      .WriteElementString("name", moExpandedSelection.Title)
      .WriteElementString("open", "1")
      KML.WriteSectionStartStop(oXMLWriter, moExpandedSelection.Section)

      .WriteStartElement("Folder")
      .WriteElementString("name", "Grinding Locations")

      For Each oRow As DataRow In moResultsTable.Rows
        .WriteStartElement("Placemark")
        .WriteElementString("styleUrl", "#GrindingLocation")
        .WriteElementString("name", ZaldaTix.Common.Application.Project.LocationText & " " & CStr(oRow.Item(1)) & " - " & CStr(oRow.Item(2)))
        .WriteStartElement("MultiGeometry")
        .WriteAttributeString("extrude", "1")
        .WriteStartElement("LineString")
        ' Column 6 holds the key into the strategy's grinding locations.
        Dim mo As Analyses.Grinding.GrindingLocation = moAnalysis.SelectedGrindingStrategy.GrindingLocations(CStr(oRow(6)))
        For mi As Integer = 0 To mo.Route.Count - 1
          ' Invariant culture keeps a dot as the decimal mark, so X=4.5 and Y=51.2 write
          ' "4.5,51.2,0", with a line feed after each point.
          .WriteValue(mo.Route(mi).X.ToString(Globalization.CultureInfo.InvariantCulture) & "," & mo.Route(mi).Y.ToString(Globalization.CultureInfo.InvariantCulture) & ",0" & vbLf)
        Next mi
        .WriteEndElement() 'LineString
        .WriteEndElement() 'MultiGeometry
        .WriteEndElement() 'Placemark
      Next oRow
      .WriteEndElement() 'Folder

      ' Events go inside the selection folder, after the locations folder is closed.
      KML.WriteEvents(oXMLWriter, moExpandedSelection.File)

      .WriteEndElement() 'Folder
      .WriteEndElement() 'Folder
      .WriteEndElement() 'kml
      .Close()
    End With
  End Sub
End Class
