' Builds a DataTable listing a data file's sections for reports, one row per section keyed by
' section key, with start and stop locations, length, start and stop coordinates, type and name.
' The location columns carry a NumberFormatInfo in their extended properties under
' Utils.EPND_TYPEFORMAT, with its precision picked from the milepost setting or the file's
' distance unit. Locations come from Utils.GetLocationValue and follow the project's milepost or
' distance switch. Length is always measured on the distance channel, in meters or feet as the
' workspace options choose.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Data
Imports System.Globalization

Imports LORDATIX.UI.Win
Imports LORDATIX.Units
Imports LORDATIX.Profiles

Public NotInheritable Class Sections

    Private Sub New()
    End Sub

    ''' <summary>
    ''' When abIncludeFullSection is False, sections whose type is Full are left out, so the table
    ''' may have fewer rows than aoFile.Sections.
    ''' </summary>
    Public Shared Function CreateSectionsTable(aoFile As DataFile, abIncludeFullSection As Boolean) As DataTable
        Dim loTable As New DataTable

        Dim loNumberFormatInfo As NumberFormatInfo = Nothing
        Dim leDistanceUnit As eUnit
        ' This unit is used only for the Length column and its caption. It comes from the metric
        ' option, not from the file's own distance unit.
        If Common.Workspace.Options.UseMetric Then
            leDistanceUnit = eUnit.Meters
        Else
            leDistanceUnit = eUnit.Feet
        End If

        ' Mileposts always get 6 decimals. Otherwise the file's unit decides: feet 2, meters 3,
        ' miles and kilometers 6. Any other unit leaves the format Nothing, and Nothing is what
        ' gets stored on the location columns.
        If Common.Workspace.Project.UsingMileposts.GetValue Then
            loNumberFormatInfo = Utils.CreateNumberFormatInfo(6)
        Else
            Select Case aoFile.Distance.Unit.ID
                Case eUnit.Feet  'feet
                    loNumberFormatInfo = Utils.CreateNumberFormatInfo(2)
                Case eUnit.Meters  'meter
                    loNumberFormatInfo = Utils.CreateNumberFormatInfo(3)
                Case eUnit.Miles
                    loNumberFormatInfo = Utils.CreateNumberFormatInfo(6)
                Case eUnit.Kilometers
                    loNumberFormatInfo = Utils.CreateNumberFormatInfo(6)
            End Select
        End If

        loTable.Locale = CultureInfo.CurrentCulture
        loTable.TableName = "Sections"
        loTable.Columns.Add("Key", GetType(String))
        loTable.Columns(0).DefaultValue = ""
        loTable.Columns.Add("Start", GetType(Double))
        loTable.Columns.Add("Stop", GetType(Double))
        loTable.Columns.Add("Length", GetType(Double))
        loTable.Columns.Add("StartY", GetType(Double))
        loTable.Columns(4).DefaultValue = 0
        loTable.Columns.Add("StartX", GetType(Double))
        loTable.Columns(5).DefaultValue = 0
        loTable.Columns.Add("StopY", GetType(Double))
        loTable.Columns(6).DefaultValue = 0
        loTable.Columns.Add("StopX", GetType(Double))
        loTable.Columns(7).DefaultValue = 0
        loTable.Columns.Add("Type", GetType(ListItem(Of eSectionType)))
        loTable.Columns.Add("SectionName", GetType(String))


        loTable.Columns(1).Caption = Languages.Strings.LocationStart & " " & Common.Workspace.Project.LocationText
        loTable.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)
        loTable.Columns(2).Caption = Languages.Strings.LocationStop & " " & Common.Workspace.Project.LocationText
        loTable.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)

        loTable.Columns(4).Caption = "Start Latitude"
        loTable.Columns(5).Caption = "Start Longitude"
        loTable.Columns(6).Caption = "Stop Latitude"
        loTable.Columns(7).Caption = "Stop Longitude"
        ' The caption adds the short name of the metric-or-feet unit, and the values are shown
        ' with 2 decimals whatever the file's own unit is.
        loTable.Columns(3).Caption = Languages.Strings.Length & UnitConversion.Units(leDistanceUnit).ToString(UnitFormat.ShortNameSpaceAndParantheses)
        loTable.Columns(3).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, Utils.CreateNumberFormatInfo(2))
        loTable.Columns(8).Caption = Languages.Strings.Type
        loTable.Columns(9).Caption = Languages.Strings.Name

        For Each loSection As Section In aoFile.Sections
            If abIncludeFullSection OrElse loSection.Type.GetValue() <> eSectionType.Full Then
                Dim loRow As DataRow = loTable.Rows.Add
                loRow(0) = loSection.Key
                ' Start and Stop hold raw milepost or distance values as stored in the file, with
                ' no unit conversion. This differs from Length below, which is converted.
                loRow(1) = Utils.GetLocationValue(aoFile, loSection.StartIndex)
                loRow(2) = Utils.GetLocationValue(aoFile, loSection.StopIndex)
                loRow(4) = loSection.StartLatitude
                loRow(5) = loSection.StartLongitude
                loRow(6) = loSection.StopLatitude
                loRow(7) = loSection.StopLongitude
                ' Length is the converted distance at stop minus the converted distance at start.
                ' For example, 100 ft to 1,100 ft gives 1000 in feet mode. It is negative if
                ' StopIndex comes before StartIndex.
                loRow(3) = aoFile.Distance.GetValue(loSection.StopIndex, leDistanceUnit) - aoFile.Distance.GetValue(loSection.StartIndex, leDistanceUnit)
                ' Stores the type's display text together with its enum value, so a grid can show
                ' the text while code still reads the value.
                loRow(8) = New ListItem(Of eSectionType)(loSection.Type.ToString, loSection.Type.GetValue)
                loRow(9) = loSection.Name
            End If
        Next
        ' The key is set after the rows are filled, so duplicate section keys would raise an
        ' exception here rather than during Rows.Add.
        loTable.PrimaryKey = New DataColumn() {loTable.Columns(0)}
        Return loTable
    End Function

End Class 'Sections
