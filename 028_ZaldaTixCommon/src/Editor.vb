' Holds the per-session editor settings and runs the filtering, joint-detection and route-finding
' steps on a profile data file. Settings are typed property objects registered in one collection,
' which is saved under an Editor element and loaded back from it. Collection change events become
' PropertyChanged notifications, and changes to the file key or the filter inputs clear the
' filtered flag. RunFilter must succeed on a file before SaveFilteredProfiles is called for that
' file, because the save step reads the results array by profile position.
Imports CommunityToolkit.Mvvm.ComponentModel
Imports ZaldaTix.Common.Filters
Imports ZaldaTix.Common.Maps.Route
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Profiles.IO
Imports LORDATIX.Properties
Imports LORDATIX.Units

Public NotInheritable Class Editor
	Inherits CommunityToolkit.Mvvm.ComponentModel.ObservableObject

#Region "Delegates"
	Public Delegate Sub FilteredStatusChangedEventHandler()
#End Region

	Private ReadOnly _dataFileFactory As DataFileFactory
	Private ReadOnly _routeBuilder As Maps.Route.IRouteBuilder
	Private ReadOnly _jointDetector As IJointDetection

	''' <summary>
	''' Numeric IDs given to each property object; moProperties_ValueChanged uses them to tell which
	''' setting changed.
	''' </summary>
	Private Enum eProperty
		FileKey = 4
		SelectedView = 5
		MapZoomLevel = 6
		CenterLatitude = 7
		CenterLongitude = 8
		NominalJointSpacing = 9
		UseSkewedJoints = 10
		JointDetectionMethod = 11
	End Enum

	Private _Properties As PropertyCollection

	Private ReadOnly Property Properties As PropertyCollection
		Get
			Return _Properties
		End Get
	End Property

	Private _FileKey As TGString

	Public ReadOnly Property FileKey As TGString
		Get
			Return _FileKey
		End Get
	End Property

	Private _SelectedView As EditorViewType

	Public ReadOnly Property SelectedView As EditorViewType
		Get
			Return _SelectedView
		End Get
	End Property

	Private _MapZoomLevel As TGInt32

	Public ReadOnly Property MapZoomLevel As TGInt32
		Get
			Return _MapZoomLevel
		End Get
	End Property

	Private _CenterLatitude As TGDouble

	Public ReadOnly Property CenterLatitude As TGDouble
		Get
			Return _CenterLatitude
		End Get
	End Property

	Private _CenterLongitude As TGDouble

	Public ReadOnly Property CenterLongitude As TGDouble
		Get
			Return _CenterLongitude
		End Get
	End Property

	Private _NominalJointSpacing As TGSingle

	Public ReadOnly Property NominalJointSpacing As TGSingle
		Get
			Return _NominalJointSpacing
		End Get
	End Property

	Private _UseSkewedJoints As TGBoolean

	Public ReadOnly Property UseSkewedJoints As TGBoolean
		Get
			Return _UseSkewedJoints
		End Get
	End Property

	Private _JointDetectionMethod As JointIDMethod

	Public ReadOnly Property JointDetectionMethod As JointIDMethod
		Get
			Return _JointDetectionMethod
		End Get
	End Property

	Private _FilterInputs As WavelengthFilterInputs

	Public ReadOnly Property FilterInputs As WavelengthFilterInputs
		Get
			Return _FilterInputs
		End Get
	End Property

	''' <summary>
	''' One result per profile, in the file's profile order, filled by RunFilter.
	''' </summary>
	Private moFilteredProfiles() As WavelengthFilterResults

	Private mbFiltered As Boolean

	''' <summary>
	''' Before the first RunFilter the array is Nothing, and the ReadOnlyCollection constructor
	''' rejects a null list.
	''' </summary>
	Public ReadOnly Property FilteredProfiles As ObjectModel.ReadOnlyCollection(Of WavelengthFilterResults)
		Get
			Return New ObjectModel.ReadOnlyCollection(Of WavelengthFilterResults)(moFilteredProfiles)
		End Get
	End Property

	Public ReadOnly Property Filtered As Boolean
		Get
			Return mbFiltered
		End Get
	End Property

	''' <summary>
	''' Any change to the filter inputs makes the stored results stale, so the flag is cleared and
	''' listeners are told.
	''' </summary>
	Private Sub moFilterInputs_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
		mbFiltered = False
		RaiseEvent FilteredStatusChanged()
	End Sub

	Public Event FilteredStatusChanged As FilteredStatusChangedEventHandler

	''' <summary>
	''' Only joint-detection settings produce PropertyChanged here; a new file key clears the
	''' filtered flag instead, and zoom, centre and view changes raise nothing.
	''' </summary>
	Private Sub moProperties_ValueChanged(ByVal aiID As Integer)
		Select Case aiID
			Case eProperty.JointDetectionMethod
				OnPropertyChanged(NameOf(JointDetectionMethod))
			Case eProperty.NominalJointSpacing
				OnPropertyChanged(NameOf(NominalJointSpacing))
			Case eProperty.UseSkewedJoints
				OnPropertyChanged(NameOf(UseSkewedJoints))
			Case eProperty.FileKey
				mbFiltered = False
				RaiseEvent FilteredStatusChanged()
		End Select
	End Sub

	''' <summary>
	''' Defaults: zoom 15, Basic view, 20 ft joint spacing, no skewed joints, MSDot detection and
	''' IRI filter type. The change handlers are attached last, so setting these defaults cannot
	''' reach them.
	''' </summary>
	Public Sub New(ByVal aDataFileFactory As DataFileFactory, ByVal aRouteBuilder As Maps.Route.IRouteBuilder, ByVal aJointDetector As IJointDetection)
		_dataFileFactory = aDataFileFactory
		_routeBuilder = aRouteBuilder
		_jointDetector = aJointDetector
		_Properties = New PropertyCollection()
		_FileKey = New TGString(eProperty.FileKey, NameOf(FileKey))
		Properties.Add(FileKey)

		_MapZoomLevel = New TGInt32(eProperty.MapZoomLevel, NameOf(MapZoomLevel))
		MapZoomLevel.SetValue(15)
		Properties.Add(MapZoomLevel)

		_CenterLatitude = New TGDouble(eProperty.CenterLatitude, NameOf(CenterLatitude))
		Properties.Add(CenterLatitude)

		_CenterLongitude = New TGDouble(eProperty.CenterLongitude, NameOf(CenterLongitude))
		Properties.Add(CenterLongitude)

		_SelectedView = New EditorViewType(eProperty.SelectedView, NameOf(SelectedView))
		SelectedView.SetValue(EditorViewType.eEditorView.Basic)
		Properties.Add(SelectedView)

		_NominalJointSpacing = New TGSingle(eProperty.NominalJointSpacing, NameOf(NominalJointSpacing))
		NominalJointSpacing.SetUnit(eUnit.Feet, False)
		NominalJointSpacing.SetValue(20.0F)
		Properties.Add(NominalJointSpacing)

		_UseSkewedJoints = New TGBoolean(eProperty.UseSkewedJoints, NameOf(UseSkewedJoints))
		UseSkewedJoints.SetValue(False)
		Properties.Add(UseSkewedJoints)

		_JointDetectionMethod = New JointIDMethod(eProperty.JointDetectionMethod)
		JointDetectionMethod.SetValue(eJointIDMethod.MSDot)
		Properties.Add(JointDetectionMethod)

		_FilterInputs = New WavelengthFilterInputs
		FilterInputs.FilterType.SetValue(eWavelengthFilterType.IRI)
		AddHandler FilterInputs.ValueChanged, AddressOf moFilterInputs_ValueChanged
		AddHandler Properties.ValueChanged, AddressOf moProperties_ValueChanged
	End Sub

	''' <summary>
	''' Restores state saved by Write; the filter inputs child element is optional and is skipped
	''' when absent.
	''' </summary>
	Friend Sub Read(ByVal aoNode As Xml.XPath.XPathNavigator)
		Dim oFiltNode As Xml.XPath.XPathNavigator

		oFiltNode = aoNode.SelectSingleNode("WavelengthFilterInputs")
		If (oFiltNode IsNot Nothing) Then
			FilterInputs.Read(oFiltNode)
		End If

		XMLReader.LoadData(Properties, aoNode)
	End Sub

	''' <summary>
	''' Raises FilteredStatusChanged only when the flag actually goes from True to False.
	''' </summary>
	Public Sub ClearFiltered()
		If mbFiltered Then
			mbFiltered = False
			RaiseEvent FilteredStatusChanged()
		End If
	End Sub

	''' <summary>
	''' Filters each profile's elevations in metres, with the file's sample interval in metres. It
	''' stops at the first failed profile, and the failed result stays in that slot. A file with no
	''' profiles gives an empty array and returns True.
	''' </summary>
	Public Function RunFilter(ByVal aoFile As DataFile) As Boolean
		Dim i As Integer
		Dim bFilterError As Boolean
		Dim oProfile As Profile
		Dim oFilter As New WavelengthFilter(FilterInputs)
		Dim elevations() As Single

		' Cleared first, so a run that throws part way leaves the editor unfiltered.
		mbFiltered = False

		ReDim moFilteredProfiles(aoFile.Profiles.Count - 1)

		For Each oProfile In aoFile.Profiles
			elevations = oProfile.Elevation.GetValues(eUnit.Meters)
			moFilteredProfiles(i) = oFilter.RunFilter(aoFile.SampleInterval.GetValue(eUnit.Meters), elevations)
			If (moFilteredProfiles(i).Success) Then
				i += 1
			Else
				bFilterError = True
				Exit For
			End If
		Next oProfile

		mbFiltered = Not bFilterError

		Return mbFiltered
	End Function

	''' <summary>
	''' Copies the file and replaces each copied profile's elevations with the cropped filter output
	''' at the same index. This needs a successful RunFilter on a file with the same profile count.
	''' Returns Nothing when the factory returns no copy.
	''' </summary>
	Public Function SaveFilteredProfiles(ByVal aoFile As DataFile) As DataFile
		Dim i As Integer
		Dim oNewFile As DataFile
		Dim oProfile As Profile

		oNewFile = _dataFileFactory.Copy(aoFile)

		If (oNewFile IsNot Nothing) Then
			' A fresh GUID key keeps the copy from sharing the source file's identity.
			oNewFile.Key.SetValue(Globals.CreateGUID())
			oNewFile.AddHistoryItem("Filtered: " & FilterInputs.ToString())

			For Each oProfile In oNewFile.Profiles
				oProfile.Elevation.SetValues(moFilteredProfiles(i).CroppedValues.GetValues(), eUnit.Meters)
				i += 1
			Next oProfile

			' The thumbnail is rebuilt after the elevations are replaced, so it shows the filtered
			' data.
			oNewFile.Thumbnail = LORDATIX.Profiles.Utils.CreateThumbnail(oNewFile)
		End If

		Return oNewFile
	End Function

	''' <summary>
	''' Switches the spacing setting and the filter inputs between metric and imperial units
	''' together.
	''' </summary>
	Friend Sub SetUnitSystem(ByVal abMetric As Boolean)
		If (abMetric) Then
			NominalJointSpacing.SetUnit(eUnit.Meters, True)
		Else
			NominalJointSpacing.SetUnit(eUnit.Feet, True)
		End If

		FilterInputs.SetUnits(abMetric)
	End Sub

	''' <summary>
	''' The order written here (properties, then the nested filter inputs element) is the shape Read
	''' expects.
	''' </summary>
	Friend Sub Write(ByVal aoWriter As Xml.XmlWriter)
		aoWriter.WriteStartElement("Editor")
		aoWriter.WriteAttributeString("Version", "1")
		XMLWriter.Write(Properties, aoWriter)
		aoWriter.WriteStartElement("WavelengthFilterInputs")
		FilterInputs.Save(aoWriter)
		aoWriter.WriteEndElement()
		aoWriter.WriteEndElement()
	End Sub

	''' <summary>
	''' Detector settings and all profile data are passed in metres. A profile whose detection fails
	''' keeps its existing joints.
	''' </summary>
	Public Sub FindJoints(ByVal aFile As DataFile)
		Dim pfElevations As Single()
		Dim pdDistances As Double()
		Dim pnNotes As eJointNote()

		_jointDetector.DetectionMethod = JointDetectionMethod.GetValue
		_jointDetector.NominalSpacing = NominalJointSpacing.GetValue(eUnit.Meters)
		_jointDetector.UseSkewedJoints = UseSkewedJoints.GetValue

		Dim fSampleInterval As Single = aFile.SampleInterval.GetValue(eUnit.Meters)
		Dim dblSampleInterval = CDbl(fSampleInterval)
		Dim iEndLocation = aFile.NumPoints.GetValue() - 1

		For Each oProfile As Profile In aFile.Profiles
			pfElevations = oProfile.Elevation.GetValues(eUnit.Meters)

			' The output arrays are sized to the elevation count, giving at most one possible note
			' per sample.
			ReDim pdDistances(pfElevations.Length - 1)
			ReDim pnNotes(pfElevations.Length - 1)

			If _jointDetector.FindJoints(fSampleInterval, pfElevations, pdDistances, pnNotes) Then
				' Remove Any Old Joints.
				oProfile.Joints.Clear()

				' Create New Joints
				For iIdx As Integer = 0 To pnNotes.Length - 1
					If pnNotes(iIdx) <> eJointNote.None Then
						' Converts a distance into a fractional sample index. For example, 6.1 m
						' at a 0.25 m interval gives 24.4, rounded up to 25, and the joint is kept
						' only if 25 is below NumPoints - 1. Joints at or past the last point are
						' dropped.
						Dim dblLocationIndex = pdDistances(iIdx) / dblSampleInterval
						If CInt(Math.Ceiling(dblLocationIndex)) < iEndLocation Then
							Dim newJoint As New Joint()
							newJoint.JointNote.SetValue(pnNotes(iIdx))
							newJoint.LocationIndex.SetValue(dblLocationIndex)
							oProfile.Joints.Add(newJoint)
						End If
					End If
				Next
			End If
		Next
	End Sub

	''' <summary>
	''' An empty property name tells INotifyPropertyChanged listeners that every property may have
	''' changed.
	''' </summary>
	Public Sub NotifyChanged()
		OnPropertyChanged("")
	End Sub

	''' <summary>
	''' Collects candidate routes in a fixed order. First come routes from the logged coordinate
	''' trace (full trace, endpoints only, then identity). Next come routes between the start and
	''' stop coordinates, then the route already stored in the file. Each source is skipped when its
	''' data is missing.
	''' </summary>
	Public Async Function FindRoutes(ByVal aFile As DataFile) As Task(Of ObjectModel.Collection(Of RouteResult))
		Dim colNewRoutes = New ObjectModel.Collection(Of RouteResult)
		Dim dNewRoutes As ObjectModel.Collection(Of RouteResult)
		Dim i As Integer
		Dim pdLongitude() As Double
		Dim pdLatitude() As Double
		Dim dLoggedDistanceOffset As Double
		Dim dColocatedDistance As Double

		i = aFile.LoggedCoordinateDistance.Length
		Dim idOrig = New IdentityRouteService()
		Dim identityBuilder = New RouteBuilder(idOrig, New RouteExtender())
		' Logged coordinates are used only when there are at least two and the distance, X and Y
		' arrays have equal length.
		If (i > 1 AndAlso
				(i = aFile.LoggedCoordinateX.Length) AndAlso
				(i = aFile.LoggedCoordinateY.Length)) Then

			' Shifts logged distances so that they line up with the section start. For example, a
			' first logged distance of 2 m with StartIndex 40 at 0.25 m gives -2 - 10 = -12 m.
			dLoggedDistanceOffset = -aFile.LoggedCoordinateDistance.GetValue(0, eUnit.Meters) - aFile.Sections.TotalSection.StartIndex * aFile.SampleInterval.GetValue(eUnit.Meters)
			dColocatedDistance = aFile.Length.GetValue(eUnit.Meters)
			pdLongitude = aFile.LoggedCoordinateX.GetValues()
			pdLatitude = aFile.LoggedCoordinateY.GetValues()

			For Each oRoute As RouteResult In Await _routeBuilder.CreateAsync(pdLatitude, pdLongitude, dLoggedDistanceOffset, dColocatedDistance)
				colNewRoutes.Add(oRoute)
			Next

			For Each oRoute As RouteResult In Await _routeBuilder.CreateAsync(pdLatitude(0), pdLongitude(0), pdLatitude.Last(), pdLongitude.Last(), dLoggedDistanceOffset, dColocatedDistance)
				colNewRoutes.Add(oRoute)
			Next

			For Each oRoute As RouteResult In Await identityBuilder.CreateAsync(pdLatitude, pdLongitude, dLoggedDistanceOffset, dColocatedDistance)
				colNewRoutes.Add(oRoute)
			Next
		End If
		If (aFile.HasValidStartCoordinate AndAlso
				aFile.HasValidStopCoordinate) Then

			pdLongitude = New Double(1) {aFile.StartLongitude.GetValue(), aFile.StopLongitude.GetValue()}
			pdLatitude = New Double(1) {aFile.StartLatitude.GetValue(), aFile.StopLatitude.GetValue()}
			' Identical start and stop points give no route, so these calls are skipped.
			If (pdLongitude(0) <> pdLongitude(1) OrElse pdLatitude(0) <> pdLatitude(1)) Then
				For Each oRoute As RouteResult In Await _routeBuilder.CreateAsync(pdLatitude(0), pdLongitude(0), pdLatitude(1), pdLongitude(1))
					colNewRoutes.Add(oRoute)
				Next

				For Each oRoute As RouteResult In Await identityBuilder.CreateAsync(pdLatitude(0), pdLongitude(0), pdLatitude(1), pdLongitude(1))
					colNewRoutes.Add(oRoute)
				Next
			End If
		End If

		If (aFile.HasRoute) Then
			Dim objIdentity As New IdentityRouteBuilder()
			Dim dblY() As Double = aFile.RouteCoordinateY.GetValues()
			Dim dblX() As Double = aFile.RouteCoordinateX.GetValues()

			' The file's stored route is wrapped without an await, alongside the generated
			' candidates.
			dNewRoutes = objIdentity.Create(dblY, dblX)

			For Each objRouteResult As RouteResult In dNewRoutes
				colNewRoutes.Add(objRouteResult)
			Next
		End If

		Return colNewRoutes
	End Function
End Class
