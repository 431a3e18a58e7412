Imports System.Globalization
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports LORDATIX.Properties
Imports LORDATIX.Profiles
Imports LORDATIX.Units

Public NotInheritable Class Events

    ''' <summary>
    ''' Column indexes of the table that CreateEventsTable builds, in the order it adds them.
    ''' </summary>
    Public Enum EventColumns
        Key
        Location
        Latitude
        Longitude
        EventName
    End Enum

#Region " Constructor "

    Private Sub New()

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Creates an event data table.
    ''' </summary>
    ''' <param name="aoFile">DataFile.</param>
    ''' <returns>DataTable.</returns>
    Public Shared Function CreateEventsTable(ByVal aoFile As DataFile) As DataTable
        ' Stays Nothing for a distance unit other than the three listed, and is still stored on
        ' the Location column. For example, feet show 2 decimals.
        Dim loDistanceUI As NumberFormatInfo = Nothing

        'Use six decimal places for milepost files, even for km profiles.
        If Workspace.Project.UsingMileposts.GetValue() Then
            loDistanceUI = Utils.CreateNumberFormatInfo(6)
        Else
            Select Case aoFile.Distance.Unit.ID
                Case eUnit.Feet : loDistanceUI = Utils.CreateNumberFormatInfo(2)
                Case eUnit.Meters : loDistanceUI = Utils.CreateNumberFormatInfo(6)
                Case eUnit.Kilometers : loDistanceUI = Utils.CreateNumberFormatInfo(6)
            End Select
        End If

        Dim loDataTable As New DataTable()
        loDataTable.Locale = CultureInfo.CurrentCulture
        ' Counts every marker, though only Event-type markers are added, so this is an upper
        ' bound.
        loDataTable.MinimumCapacity = aoFile.EventMarkers.Count()
        loDataTable.Columns.Add("Key", GetType(String))
        loDataTable.Columns.Add("Location", GetType(Double))
        loDataTable.Columns.Add("Latitude", GetType(Double))
        loDataTable.Columns.Add("Longitude", GetType(Double))
        loDataTable.Columns.Add("EventName", GetType(String))

        'Let the key by the primary key for easier event matching.
        loDataTable.PrimaryKey = New DataColumn() {loDataTable.Columns(EventColumns.Key)}

        'Give the key a default value so merging works.
        loDataTable.Columns(EventColumns.Key).DefaultValue = ""

        loDataTable.Columns(EventColumns.EventName).Caption = Strings.Name
        loDataTable.Columns(EventColumns.Location).Caption = Workspace.Project.LocationText
        loDataTable.Columns(EventColumns.Location).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loDistanceUI)

        ' Constraints are suspended while loading. A duplicate event key makes EndLoadData
        ' throw a ConstraintException rather than Rows.Add.
        loDataTable.BeginLoadData()
        For Each loEvent As EventMarker In aoFile.EventMarkers
            If loEvent.Type.GetValue() = eEventType.None OrElse loEvent.Type.GetValue() = eEventType.Generic Then
                AddEventToTable(loDataTable, aoFile, loEvent)
            End If
        Next
        loDataTable.EndLoadData()
        Return loDataTable
    End Function

    ''' <summary>
    ''' Adds a event to an event data table.
    ''' </summary>
    ''' <param name="aoTable">DataTable.</param>
    ''' <param name="aoFile">DataFile.</param>
    ''' <param name="aoEvent">EventMarker.</param>
    Public Shared Sub AddEventToTable(ByVal aoTable As DataTable, _
            ByVal aoFile As DataFile, ByVal aoEvent As EventMarker)
        ' Location comes from mileposts or distance at the marker's point index, matching the
        ' format CreateEventsTable chose. Outside a load, a duplicate key makes Rows.Add
        ' throw.
        Dim loRow As DataRow = aoTable.NewRow()
        loRow(EventColumns.Key) = aoEvent.Key.GetValue()
        If Workspace.Project.UsingMileposts.GetValue() Then
            loRow(EventColumns.Location) = aoFile.Mileposts.GetValue(aoEvent.PointIndex.GetValue())
        Else
            loRow(EventColumns.Location) = aoFile.Distance.GetValue(aoEvent.PointIndex.GetValue())
        End If
        loRow(EventColumns.Latitude) = aoEvent.Latitude.GetValue()
        loRow(EventColumns.Longitude) = aoEvent.Longitude.GetValue()
        loRow(EventColumns.EventName) = aoEvent.Text.GetValue()
        aoTable.Rows.Add(loRow)
    End Sub

#End Region

End Class
