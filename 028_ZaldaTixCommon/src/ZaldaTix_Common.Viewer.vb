' Keeps the state of a profile viewer: map and event settings in a property collection, the
' selected profiles, and a per-file flag for whether the default section is in use. The
' constructor subscribes to the shared file collection. Added files, removed files and removed
' sections then update those flags and selections, and Changed is raised when a selection moves or
' goes. Read restores the state from XML and rebuilds the flags from the restored selections, and
' Save writes the same parts back. A shared helper, independent of any instance, fills a
' five-column table with a data file's metadata.
Option Infer On

Imports LORDATIX.Properties
Imports LORDATIX.Profiles

Public NotInheritable Class Viewer
    Friend Event Changed()

    ''' <summary>
    ''' Takes the name from the property itself and reads the value by casting to TGString, so any
    ''' other property type throws here. The unit is left blank.
    ''' </summary>
    Public Shared Sub AddRow(aoTable As DataTable, aoMetadata As IProperty)
        ' Rows.Add with no values appends an empty row, which is then filled by position.
        ' Positions 0 to 4 follow the column order set in CreatePropertiesDataTable.
        Dim loRow As DataRow = aoTable.Rows.Add
        loRow(0) = aoMetadata.ID
        loRow(1) = aoMetadata.Name
        loRow(2) = ""
        loRow(3) = DirectCast(aoMetadata, TGString).GetValue
        loRow(4) = aoMetadata
    End Sub
    Private Shared Sub AddRow(aoTable As DataTable, aoMetadata As IProperty, asUnit As String, asValue As String)
        Dim loRow As DataRow = aoTable.Rows.Add
        loRow(0) = aoMetadata.ID
        ' The display name comes from the metadata ID rather than from the property.
        loRow(1) = LORDATIX.Profiles.Metadata.GetName(aoMetadata.ID)
        loRow(2) = asUnit
        loRow(3) = asValue
        loRow(4) = aoMetadata
    End Sub
    Private Shared Sub AddRow(aoTable As DataTable, aoMetadata As IProperty, asUnit As String, asValue As String, asName As String)
        Dim loRow As DataRow = aoTable.Rows.Add
        loRow(0) = CStr(aoMetadata.ID)
        loRow(1) = asName
        loRow(2) = asUnit
        loRow(3) = asValue
        loRow(4) = aoMetadata
    End Sub

    ''' <summary>
    ''' Columns must be added in this order, because every AddRow overload writes cells by index.
    ''' The fixed fields use the four-argument overload, with a unit only for values that carry one.
    ''' </summary>
    Public Shared Sub CreatePropertiesDataTable(aoTable As DataTable, aoFile As DataFile)
        aoTable.Columns.Add(LORDATIX.Profiles.Resources.Strings.Tag, GetType(Integer))
        aoTable.Columns.Add(LORDATIX.Profiles.Resources.Strings.Name, GetType(String))
        aoTable.Columns.Add(LORDATIX.Profiles.Resources.Strings.Unit, GetType(String))
        aoTable.Columns.Add(LORDATIX.Profiles.Resources.Strings.Value, GetType(String))
        aoTable.Columns.Add("Metadata", GetType(IProperty))

        AddRow(aoTable, aoFile.AgencyName, "", aoFile.AgencyName.ToString)
        AddRow(aoTable, aoFile.AgencyNumber, "", aoFile.AgencyNumber.ToString)
        AddRow(aoTable, aoFile.AmbientTemp, aoFile.AmbientTemp.Unit.ToString, aoFile.AmbientTemp.ToString)
        AddRow(aoTable, aoFile.BeginStation, "", aoFile.BeginStation.ToString)
        AddRow(aoTable, aoFile.CountryName, "", aoFile.CountryName.ToString)
        AddRow(aoTable, aoFile.CountyName, "", aoFile.CountyName.ToString)
        AddRow(aoTable, aoFile.CountyNumber, "", aoFile.CountyNumber.ToString)
        ' Date and time rows get the display name plus the layout of their value; the collection
        ' date, for example, is named with a (YYYYMMDD) suffix.
        AddRow(aoTable, aoFile.DateDataCollected, "", aoFile.DateDataCollected.ToString, Metadata.GetName(eMetadata.DateDataCollected) & " (YYYYMMDD)")
        AddRow(aoTable, aoFile.DateImported, "", aoFile.DateImported.ToString, Metadata.GetName(eMetadata.DateImported) & " (YYYYMMDD)")
        AddRow(aoTable, aoFile.DateLastModified, "", aoFile.DateLastModified.ToString, Metadata.GetName(eMetadata.DateLastModified) & " (YYYYMMDD)")
        AddRow(aoTable, aoFile.Direction, "", aoFile.Direction.ToString)
        AddRow(aoTable, aoFile.EndStation, "", aoFile.EndStation.ToString)
        AddRow(aoTable, aoFile.LaneID, "", aoFile.LaneID.ToString)
        AddRow(aoTable, aoFile.NearbyCity, "", aoFile.NearbyCity.ToString)
        AddRow(aoTable, aoFile.OriginalFile, "", aoFile.OriginalFile.ToString)
        AddRow(aoTable, aoFile.ProfilerOperatorName, "", aoFile.ProfilerOperatorName.ToString)
        AddRow(aoTable, aoFile.ProfilingInstrumentID, "", aoFile.ProfilingInstrumentID.ToString)
        AddRow(aoTable, aoFile.Roadway, "", aoFile.Roadway.ToString)
        AddRow(aoTable, aoFile.RunNumber, "", aoFile.RunNumber.ToString)
        AddRow(aoTable, aoFile.SectionTitle, "", aoFile.SectionTitle.ToString)
        AddRow(aoTable, aoFile.StateProvinceName, "", aoFile.StateProvinceName.ToString)
        AddRow(aoTable, aoFile.SurfaceTemp, aoFile.SurfaceTemp.Unit.ToString, aoFile.SurfaceTemp.ToString)
        AddRow(aoTable, aoFile.TimeDataCollected, "", aoFile.TimeDataCollected.ToString, Metadata.GetName(eMetadata.TimeDataCollected) & " (HHMMSS)")
        AddRow(aoTable, aoFile.TimeImported, "", aoFile.TimeImported.ToString, Metadata.GetName(eMetadata.TimeImported) & " (HHMMSS)")
        AddRow(aoTable, aoFile.TimeLastModified, "", aoFile.TimeLastModified.ToString, Metadata.GetName(eMetadata.TimeLastModified) & " (HHMMSS)")
        AddRow(aoTable, aoFile.VehicleID, "", aoFile.VehicleID.ToString)
        AddRow(aoTable, aoFile.VehicleSpeed, aoFile.VehicleSpeed.Unit.ToString, aoFile.VehicleSpeed.ToString)
        AddRow(aoTable, aoFile.WindDirection, "", aoFile.WindDirection.ToString)
        AddRow(aoTable, aoFile.WindSpeed, aoFile.WindSpeed.Unit.ToString, aoFile.WindSpeed.ToString)

        ' Only IDs above 1023 are listed, so an entry with ID 1024 gets a row and one with 1023
        ' does not. These use the two-argument overload, which needs each entry to be a TGString.
        For Each loMetadata As IProperty In aoFile.Metadata
            If loMetadata.ID > 1023 Then AddRow(aoTable, loMetadata)
        Next
    End Sub

#Region "Properties"
    ''' <summary>
    ''' IDs start at 1, so ShowEvents through CenterLongitude are 1 to 4 in moProperties.
    ''' </summary>
    Friend Enum eProperty As Integer
        ShowEvents = 1
        MapZoomLevel
        CenterLatitude
        CenterLongitude
    End Enum

    Private ReadOnly moFiles As DataFileCollection
    Private ReadOnly moProperties As New PropertyCollection
    ''' <summary>
    ''' Looks up a setting by its ID. The typed properties below cast the result and rely on
    ''' AddProperties having registered each ID with the matching type.
    ''' </summary>
    Friend Default ReadOnly Property this(aiID As eProperty) As IProperty
        Get
            Return moProperties.Item(aiID)
        End Get
    End Property
#End Region

    Friend ReadOnly Property ShowEvents() As TGBoolean
        Get
            Return DirectCast(this(eProperty.ShowEvents), TGBoolean)
        End Get
    End Property

#Region "Profiles"
    Public ReadOnly Property SelectedProfiles As SelectedProfileCollection
#End Region

#Region "UseDefaultSection"
    Private ReadOnly moUseDefaultSection As New Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Reading a key not yet stored enters it as True and returns True, so the getter also changes
    ''' the dictionary. The setter adds or overwrites.
    ''' </summary>
    Public Property UseDefaultSection(asFileKey As String) As Boolean
        Get
            Dim lbUseDefaultSection As Boolean
            If Not moUseDefaultSection.TryGetValue(asFileKey, lbUseDefaultSection) Then
                lbUseDefaultSection = True
                moUseDefaultSection.Add(asFileKey, lbUseDefaultSection)
            End If
            Return lbUseDefaultSection
        End Get
        Set(value As Boolean)
            moUseDefaultSection.Item(asFileKey) = value
        End Set
    End Property
#End Region

#Region "Map"
    Public ReadOnly Property MapZoomLevel() As TGInt32
        Get
            Return DirectCast(this(eProperty.MapZoomLevel), TGInt32)
        End Get
    End Property
    Public ReadOnly Property CenterLatitude() As TGDouble
        Get
            Return DirectCast(this(eProperty.CenterLatitude), TGDouble)
        End Get
    End Property
    Public ReadOnly Property CenterLongitude() As TGDouble
        Get
            Return DirectCast(this(eProperty.CenterLongitude), TGDouble)
        End Get
    End Property
#End Region

    Private Property UsingMetric As Boolean

    ''' <summary>
    ''' UsingMetric is set before the profile collection that takes it, and AddProperties runs
    ''' before any setting is read.
    ''' </summary>
    Friend Sub New(abUsingMetric As Boolean, aoFiles As DataFileCollection)
        UsingMetric = abUsingMetric
        moFiles = aoFiles
        AddProperties
        SelectedProfiles = New SelectedProfileCollection(UsingMetric)
        AddHandler aoFiles.FileAdded, AddressOf Files_FileAdded
        AddHandler aoFiles.FileRemoved, AddressOf Files_FileRemoved
        AddHandler aoFiles.SectionRemoved, AddressOf Files_SectionRemoved
    End Sub

    ''' <summary>
    ''' Reads settings and selections from the node that Save writes. Each selection with an empty
    ''' section key then gets its file's default section, which requires that file to be in moFiles.
    ''' </summary>
    Friend Sub Read(aoNode As Xml.XmlNode)
        XMLReader.Load(moProperties, aoNode)

        SelectedProfiles.Read(aoNode, moFiles.AsReadOnlyDictionary)
        For Each loSelectedProfile As SelectedProfile In SelectedProfiles
            If loSelectedProfile.SectionKey.Length = 0 Then
                loSelectedProfile.SectionKey.SetValue(moFiles.Item(loSelectedProfile.FileKey.GetValue).DefaultSectionKey.GetValue)
            End If
        Next

        For Each loFile As DataFile In moFiles
            ' A file with no selected profile keeps True; otherwise the first profile found for it
            ' decides. For example, a default section S1 and a profile on S2 give False.
            Dim lbUseDefaultSection = True
            For Each loSelectedProfile As SelectedProfile In SelectedProfiles
                If loSelectedProfile.FileKey.GetValue = loFile.Key.GetValue Then
                    lbUseDefaultSection = (loFile.DefaultSectionKey.GetValue = loSelectedProfile.SectionKey.GetValue)
                    Exit For
                End If
            Next
            ' Files_FileAdded has already entered each loaded file as True; the saved choice
            ' replaces that entry.
            moUseDefaultSection(loFile.Key.GetValue) = lbUseDefaultSection
        Next
    End Sub

    Private Sub AddProperties()
        moProperties.Add(eProperty.ShowEvents, eProperty.ShowEvents.ToString, eDataType.DTBoolean)
        moProperties.Add(eProperty.MapZoomLevel, eProperty.MapZoomLevel.ToString, eDataType.DTInt32)
        moProperties.Add(eProperty.CenterLatitude, eProperty.CenterLatitude.ToString, eDataType.DTDouble)
        moProperties.Add(eProperty.CenterLongitude, eProperty.CenterLongitude.ToString, eDataType.DTDouble)

        ' The zoom level starts at 15 until Read loads a saved value.
        MapZoomLevel.SetValue(15)
    End Sub

    Private Sub Files_FileAdded(asFileKey As String)
        ' Checked first because Dictionary.Add throws on a key already present, such as one the
        ' UseDefaultSection getter entered earlier.
        If Not moUseDefaultSection.ContainsKey(asFileKey) Then
            moUseDefaultSection.Add(asFileKey, True)
        End If
    End Sub
    Private Sub Files_FileRemoved(asFileKey As String, asName As String)
        ' Dictionary.Remove returns False for a missing key instead of throwing. Changed is raised
        ' only when selections for the file were removed.
        moUseDefaultSection.Remove(asFileKey)
        If SelectedProfiles.ContainsFile(asFileKey) Then
            SelectedProfiles.RemoveByFile(asFileKey)
            RaiseEvent Changed
        End If
    End Sub
    Private Sub Files_SectionRemoved(asFileKey As String, asSectionKey As String, aiType As eSectionType)
        ' Profiles that pointed at the removed section move to their file's default section, and
        ' Changed is raised once for each profile moved.
        For Each loProfile As SelectedProfile In SelectedProfiles
            If (loProfile.FileKey.GetValue = asFileKey) AndAlso
               (loProfile.SectionKey.GetValue = asSectionKey) Then
                loProfile.SectionKey.SetValue(moFiles.Item(loProfile.FileKey.GetValue).DefaultSectionKey.GetValue)
                RaiseEvent Changed
            End If
        Next
    End Sub

    Public Sub AddProfile(asFileKey As String, asProfileKey As String)
        ' A pair that is already selected is ignored and raises nothing. A new selection without a
        ' section gets its file's default section and starts with no wavelength filter.
        If Not SelectedProfiles.Contains(asFileKey, asProfileKey) Then
            Dim loProfile As SelectedProfile = SelectedProfiles.Add(asFileKey, asProfileKey)
            If loProfile.SectionKey.Length = 0 Then
                loProfile.SectionKey.SetValue(moFiles.Item(asFileKey).DefaultSectionKey.GetValue)
            End If
            loProfile.WavelengthFilterInputs.FilterType.SetValue(eWavelengthFilterType.None)
            RaiseEvent Changed
        End If
    End Sub
    Public Sub RemoveProfile(asFileKey As String, asProfileKey As String)
        ' Changed is raised even when the pair was not selected.
        SelectedProfiles.Remove(asFileKey, asProfileKey)
        RaiseEvent Changed
    End Sub

    Friend Sub Save(aoWriter As Xml.XmlWriter)
        ' Writes a Viewer element, version 1, holding the settings followed by the selected
        ' profiles.
        aoWriter.WriteStartElement("Viewer")
        aoWriter.WriteAttributeString("Version", "1")

        XMLWriter.Write(moProperties, aoWriter)

        SelectedProfiles.Save(aoWriter)

        aoWriter.WriteEndElement()
    End Sub
End Class
