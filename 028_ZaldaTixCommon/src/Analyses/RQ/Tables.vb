' Turns the current RQ results of an Analysis into chart series and DataTables for display. Each
' builder reads aoAnalysis.RQIndex to choose its columns, then pulls values from the
' CurrentRQIndex result collections, which are keyed by the selected profile's key. Cells are
' written by column position, so the order of Columns.Add calls fixes every later index. Tables
' that include a Profile column fill it only for IRI and remove it at the end for other indices.
' The two-algorithm indices place their second and third result sets beside the first.
#Region " Imports "

Option Explicit On
Option Strict On

Imports System.Globalization
Imports System.Linq
Imports LORDATIX.Profiles
Imports LORDATIX

#End Region

Namespace Analyses.RQ
	
	' Create generic tables.
	Public NotInheritable Class Tables
		
		' Constructor.
		Private Sub New()
			' noop
		End Sub

#Region " Methods "

		' Collect original elevation profiles (mm) & range quality index locations into 2D [200~ x 2~] array for charting
		Public Shared Function CollectContinuousProfiles(ByVal aoAnalysis As Analysis) As ChartTable
			' Find out whether selected uses metric/english system unit from 1st selected file, parse file from selection:
			Dim sHeightTitle As String
			Dim eUnits As eUnit = CType(0, eUnit)           ' unit display tag string if range quality active
			Dim oTable As New ChartTable() ' Values(...) array contains an actual selection-ID-Keyed series of profiles

			' Each continuous result adds two titles and two series, locations first and values
			' second. Titles and Values therefore stay paired: entry 2k is the x series for entry
			' 2k+1.
			For Each aoKVR As KeyValuePair(Of String, ResultsContinuous) In aoAnalysis.CurrentRQIndex.ResultsContinuous

				Dim oSelection As ExpandedSelection = aoAnalysis.SelectedProfiles(aoKVR.Key).Expand(aoAnalysis.FilesReadOnly)

				'Collect the LeaveOut statuses
				oTable.LeaveOutStatus = aoKVR.Value.LeaveOutStatusCropped.GetValues()

				' Insert Project location title info:
				oTable.Titles.Add(oSelection.Title + My.Resources.Strings.SpaceColonSpace + Application.Project.LocationText)

				'Insert location values:
				oTable.Values.Add(Globals.GetLocations(oSelection.File, aoKVR.Value.UncroppedStartIndex.GetValue(), aoKVR.Value.UncroppedStopIndex.GetValue()))

				' Insert vertical coordinate section title info: ex: I000103LLS1 : right lane Upper profile; Distance (mm) or IRI (10 m/km)
				sHeightTitle = oSelection.Title + My.Resources.Strings.SpaceColonSpace + aoAnalysis.RQIndex.ToString()

				' For RN no unit is appended and eUnits is never reassigned. The values below are
				' then requested in its initial value.
				If aoAnalysis.RQIndex.GetValue() <> RQIndexType.eRQType.RN Then	 ' add the unit string (ex: (10 m/km))
					eUnits = aoAnalysis.CurrentRQIndex.ContinuousThreshold.Unit.ID
					sHeightTitle &= UnitConversion.Unit(eUnits).ToString(eUnitFormat.Parenthetical)
				End If
				oTable.Titles.Add(sHeightTitle)

				' The values are read in the same unit named in the title, so the axis label
				' matches the numbers.
				oTable.Values.Add(aoKVR.Value.OutputCropped.GetValues(eUnits))
			Next

			Return oTable
		End Function		 ' Collect original data into 2D [200~ x 2~] array

		' Create a table with selected profiles.
		Public Shared Function CreateSelectionTable(ByVal aoAnalysis As Analysis) As DataTable
			' Builds one row per selected profile with File, Profile, Section and filter-flag
			' columns.
			Dim loTable As New DataTable()

			loTable.Locale = CultureInfo.CurrentCulture
			loTable.MinimumCapacity = aoAnalysis.SelectedProfiles.Count

			loTable.Columns.Add(My.Resources.Strings.File, GetType(String))
			loTable.Columns.Add(My.Resources.Strings.Profile, GetType(String))
			loTable.Columns.Add(My.Resources.Strings.Section, GetType(String))
			loTable.Columns.Add(My.Resources.Strings.Apply250Filter, GetType(String))

            For Each lrRow As SelectedProfile In aoAnalysis.SelectedProfiles
                Dim loSelection As ExpandedSelection = lrRow.Expand(aoAnalysis.FilesReadOnly)
                Dim loDataRow As DataRow = loTable.Rows.Add()

                loDataRow.Item(0) = loSelection.File.Name
                ' Only IRI fills the profile name. For other indices the cell is left empty, and
                ' the column is dropped after the loop.
                If aoAnalysis.RQIndex.GetValue() = RQIndexType.eRQType.IRI Then
                    loDataRow.Item(1) = loSelection.Profile.Name.ToString
                End If
                loDataRow.Item(2) = loSelection.Section.Name
                'Make the filter uniform for all RQ indices
                'Add the apply filter value to the end of the Data Row table. 
                loDataRow.Item(3) = lrRow.WavelengthFilterInputs.Apply250Filter.ToString
            Next

			' The column is removed only after all rows are written, so the fixed indices 0 to 3
			' above stay valid. Afterwards Section and the filter flag sit at indices 1 and 2.
			If aoAnalysis.RQIndex.GetValue() <> RQIndexType.eRQType.IRI Then
				loTable.Columns.RemoveAt(1)
			End If
			Return loTable
		End Function

		' Get results of the right and left profiles for the chart.
		Public Shared Function FixedResultsForChart(aoAnalysis As Analysis, ByVal asFileKey As String) As DataTable
			' Only the selected profiles that belong to this file are kept. First throws
			' InvalidOperationException when none match, and the first match supplies the row
			' layout and the file used for locations.
			Dim oProfiles As IEnumerable(Of SelectedProfile) = aoAnalysis.SelectedProfiles.Where(Function(p) (p.FileKey.GetValue() = asFileKey))
			Dim oX As SelectedProfile = oProfiles.First()
			Dim ln, indx As Integer
			Dim lDataTable As New DataTable()

			lDataTable.Locale = CultureInfo.CurrentCulture

			' Columns 0 to 2 hold start location, stop location and length. Value columns start at
			' index 3, and the note column is always added last.
			lDataTable.Columns.Add(My.Resources.Strings.LocationStart, GetType(Single))
			lDataTable.Columns.Add(My.Resources.Strings.LocationStop, GetType(Single))
			lDataTable.Columns.Add(My.Resources.Strings.Length, GetType(Single))

			Dim loSelection As ExpandedSelection = oX.Expand(aoAnalysis.FilesReadOnly)
			' HRI, MRI and RN add one value column. The two-algorithm indices add three: the
			' combined index, then left and right IRI. IRI adds one column per profile of the
			' file. For example, with two IRI profiles the names get suffixes 3 and 4, because the
			' column count at the moment of each add is appended.
			Select Case aoAnalysis.RQIndex.GetValue()
				Case RQIndexType.eRQType.HRI
					lDataTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.HRI), GetType(Object)).Caption = Application.Project.Files.Item(asFileKey).Name
				Case RQIndexType.eRQType.HRIandIRI
					lDataTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.HRI), GetType(Object)).Caption = aoAnalysis.FilesReadOnly.Item(asFileKey).Name & My.Resources.Strings.SpaceColonSpace & RQIndexType.ToString(RQIndexType.eRQType.HRI)
					lDataTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.IRI) & My.Resources.Strings.Left, GetType(Object)).Caption = loSelection.File.Name & My.Resources.Strings.HyphenGreaterThan & loSelection.File.Profiles.ItemByType(eChannelType.LeftUpperCenter).Name.GetValue() & My.Resources.Strings.SpaceColonSpace & RQIndexType.ToString(RQIndexType.eRQType.IRI)
					lDataTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.IRI) & My.Resources.Strings.Right, GetType(Object)).Caption = loSelection.File.Name & My.Resources.Strings.HyphenGreaterThan & loSelection.File.Profiles.ItemByType(eChannelType.RightUpperCenter).Name.GetValue() & My.Resources.Strings.SpaceColonSpace & RQIndexType.ToString(RQIndexType.eRQType.IRI)
				Case RQIndexType.eRQType.IRI
					For Each loProfile As SelectedProfile In oProfiles
						lDataTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.IRI) & (lDataTable.Columns.Count).ToString(CultureInfo.InvariantCulture), GetType(Object)).Caption = loProfile.Expand(aoAnalysis.FilesReadOnly).Title
					Next
				Case RQIndexType.eRQType.MRI
					lDataTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.MRI), GetType(Object)).Caption = Application.Project.Files.Item(asFileKey).Name
				Case RQIndexType.eRQType.MRIandIRI
					lDataTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.MRI), GetType(Object)).Caption = Application.Project.Files.Item(asFileKey).Name & My.Resources.Strings.SpaceColonSpace & RQIndexType.ToString(RQIndexType.eRQType.MRI)
					lDataTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.IRI) & My.Resources.Strings.Left, GetType(Object)).Caption = loSelection.File.Name & My.Resources.Strings.HyphenGreaterThan & loSelection.File.Profiles.ItemByType(eChannelType.LeftUpperCenter).Name.GetValue() & My.Resources.Strings.SpaceColonSpace & RQIndexType.ToString(RQIndexType.eRQType.IRI)
					lDataTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.IRI) & My.Resources.Strings.Right, GetType(Object)).Caption = loSelection.File.Name & My.Resources.Strings.HyphenGreaterThan & loSelection.File.Profiles.ItemByType(eChannelType.RightUpperCenter).Name.GetValue() & My.Resources.Strings.SpaceColonSpace & RQIndexType.ToString(RQIndexType.eRQType.IRI)
				Case RQIndexType.eRQType.RN
					lDataTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.RN), GetType(Object)).Caption = Application.Project.Files.Item(asFileKey).Name
			End Select
			lDataTable.Columns.Add(My.Resources.Strings.FixedIntervalNote, GetType(String))
			' The rows come from the first profile's ResultsFixed1 segments. The loops below write
			' by row position, so a segment list longer than this one would index past the last
			' row.
			For Each segStat As SegmentStats In aoAnalysis.CurrentRQIndex.ResultsFixed1(oX.Key).SegmentStats
				Dim dataRow As DataRow = lDataTable.Rows.Add()
				dataRow.Item(0) = Globals.GetLocationValue(loSelection.File, segStat.StartIndex.GetValue())
				dataRow.Item(1) = Globals.GetLocationValue(loSelection.File, segStat.StopIndex.GetValue())
				dataRow.Item(2) = segStat.Length.GetValue
			Next

			' When ResultsFixed2 is empty, the index runs a single algorithm, and profile indx
			' writes into column 3 + indx. For example, the second profile fills column 4.
			If aoAnalysis.CurrentRQIndex.ResultsFixed2.Count = 0 Then
				For indx = 0 To (oProfiles.Count() - 1)
					ln = 0
					For Each segStat As SegmentStats In aoAnalysis.CurrentRQIndex.ResultsFixed1(oProfiles.ElementAtOrDefault(indx).Key).SegmentStats
						' Invalid or left-out segments leave the cell DBNull, but ln still
						' advances, so each later value stays on the row of its own segment.
						If segStat.Valid AndAlso (Not segStat.LeaveOut) Then
							lDataTable.Rows(ln).Item(3 + indx) = segStat.Value.GetValue
						End If
						ln += 1 ' skip invalid values
					Next
				Next
			Else
				' With a second result set, the three result sets of the first profile fill
				' columns 3, 4 and 5, matching the combined-index, left and right columns added
				' above.
				ln = 0
				For Each segStat As SegmentStats In aoAnalysis.CurrentRQIndex.ResultsFixed1(oX.Key).SegmentStats
					If segStat.Valid AndAlso (Not segStat.LeaveOut) Then
						lDataTable.Rows(ln).Item(3) = segStat.Value.GetValue
					End If
					ln += 1 ' skip invalid values
				Next


				ln = 0
				For Each segStat As SegmentStats In aoAnalysis.CurrentRQIndex.ResultsFixed2(oX.Key).SegmentStats
					If segStat.Valid AndAlso (Not segStat.LeaveOut) Then
						lDataTable.Rows(ln).Item(4) = segStat.Value.GetValue
					End If
					ln += 1 ' skip invalid values
				Next
				ln = 0
				For Each segStat As SegmentStats In aoAnalysis.CurrentRQIndex.ResultsFixed3(oX.Key).SegmentStats
					If segStat.Valid AndAlso (Not segStat.LeaveOut) Then
						lDataTable.Rows(ln).Item(5) = segStat.Value.GetValue
					End If
					ln += 1 ' skip invalid values
				Next
			End If

			Return lDataTable
		End Function

		' Create a table of full results.
		Public Shared Function CreateResultsFullTable(ByVal aoAnalysis As Analysis) As DataTable
			' Builds one row per selected profile with its full-length statistic. For the
			' two-algorithm indices it also adds the second and third statistics.
			Dim loTable As New DataTable()
			Dim loDataRow As DataRow
            Dim lsUnit As String = String.Empty
            Dim u As Unit = aoAnalysis.CurrentRQIndex.ContinuousThreshold.Unit
			' Without a unit the suffix stays empty, so the headers carry no unit text.
			If (u IsNot Nothing) Then lsUnit = u.ToString(eUnitFormat.Parenthetical)

            loTable.Locale = CultureInfo.CurrentCulture

			loTable.Columns.Add(My.Resources.Strings.File, GetType(String))
			loTable.Columns.Add(My.Resources.Strings.Profile, GetType(String))

			' File and Profile take columns 0 and 1, so the first statistic is always column 2.
			' The two-algorithm indices use columns 2 to 4, and RN gets no unit suffix.
			Select Case (aoAnalysis.RQIndex.GetValue())
				Case RQIndexType.eRQType.HRI
					' Human Response Index
					loTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.HRI) & lsUnit, GetType(Single))

				Case RQIndexType.eRQType.HRIandIRI
					' User defined index two algorithms
					loTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.HRI) & lsUnit, GetType(Single))
					loTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.IRI) & My.Resources.Strings.Left & lsUnit, GetType(Single))
					loTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.IRI) & My.Resources.Strings.Right & lsUnit, GetType(Single))

				Case RQIndexType.eRQType.IRI
					loTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.IRI) & lsUnit, GetType(Single))

				Case RQIndexType.eRQType.MRI
					' Multiple response index
					loTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.MRI) & lsUnit, GetType(Single))

				Case RQIndexType.eRQType.MRIandIRI
					' User defined index two algorithms
					loTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.MRI) & lsUnit, GetType(Single))
					loTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.IRI) & My.Resources.Strings.Left & lsUnit, GetType(Single))
					loTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.IRI) & My.Resources.Strings.Right & lsUnit, GetType(Single))

				Case RQIndexType.eRQType.RN
					loTable.Columns.Add(RQIndexType.ToString(RQIndexType.eRQType.RN), GetType(Single))
			End Select

			' Each value column's display format is stored under extended-property key 0 and taken
			' from the first selected profile's results. A column count other than 3 marks the
			' five-column, two-algorithm layout.
			If (aoAnalysis.SelectedProfiles.Count <> 0) Then
				Dim loProfile As ResultsFull = aoAnalysis.CurrentRQIndex.ResultsFull1(aoAnalysis.SelectedProfiles(0).Key)
				loTable.Columns(2).ExtendedProperties.Add(0, loProfile.Statistic.DisplayFormat)
				If (loTable.Columns.Count <> 3) Then
					loProfile = aoAnalysis.CurrentRQIndex.ResultsFull2(aoAnalysis.SelectedProfiles(0).Key)
					loTable.Columns(3).ExtendedProperties.Add(0, loProfile.Statistic.DisplayFormat)
					loProfile = aoAnalysis.CurrentRQIndex.ResultsFull3(aoAnalysis.SelectedProfiles(0).Key)
					loTable.Columns(4).ExtendedProperties.Add(0, loProfile.Statistic.DisplayFormat)
				End If
			End If

			For Each lrRow As SelectedProfile In aoAnalysis.SelectedProfiles
				Dim loSelection As ExpandedSelection = lrRow.Expand(aoAnalysis.FilesReadOnly)
				loDataRow = loTable.Rows.Add()
				loDataRow.Item(0) = loSelection.File.Name
				If aoAnalysis.RQIndex.GetValue() = RQIndexType.eRQType.IRI Then
					loDataRow.Item(1) = loSelection.Profile.Name.GetValue
				End If
				' Columns 3 and 4 are filled only when ResultsFull2 has entries, which is the same
				' condition that added those columns.
				loDataRow.Item(2) = aoAnalysis.CurrentRQIndex.ResultsFull1(lrRow.Key).Statistic.GetValue()
				If aoAnalysis.CurrentRQIndex.ResultsFull2.Count <> 0 Then
					loDataRow.Item(3) = aoAnalysis.CurrentRQIndex.ResultsFull2(lrRow.Key).Statistic.GetValue()
					loDataRow.Item(4) = aoAnalysis.CurrentRQIndex.ResultsFull3(lrRow.Key).Statistic.GetValue()
				End If
			Next

			' The column is dropped after the rows are filled, so the indices used above stay
			' fixed. Afterwards every statistic column shifts left by one.
			If aoAnalysis.RQIndex.GetValue() <> RQIndexType.eRQType.IRI Then
				loTable.Columns.RemoveAt(1)
			End If
			Return loTable
		End Function

		' Create a table of continuous results.
		Public Shared Function CreateResultsContinuousTable(ByVal aoAnalysis As Analysis, ByVal asSelectionKey As String,
		 ByVal asHeaderSeparator As String) As DataTable
			' Builds a three-column table of deviation segments for one selection: start location,
			' stop location and RQ value. When the selection has no segments, it returns the
			' headers with no rows.
			Dim loDataRow As DataRow
			Dim loTable As New DataTable() ' created table
			Dim u As Unit = aoAnalysis.CurrentRQIndex.ContinuousThreshold.Unit
			Dim lsUnits As String = String.Empty
			If (u IsNot Nothing) Then lsUnits = u.ToString(eUnitFormat.Tabular)

			loTable.Locale = CultureInfo.CurrentCulture
			loTable.Columns.Add(My.Resources.Strings.LocationStart & asHeaderSeparator & Application.Project.LocationText, GetType(Single))
			loTable.Columns.Add(My.Resources.Strings.LocationStop & asHeaderSeparator & Application.Project.LocationText, GetType(Single))
			loTable.Columns.Add(RQIndexType.ToString(aoAnalysis.RQIndex.GetValue()) & asHeaderSeparator & lsUnits, GetType(Single))

			Dim lNFI As NumberFormatInfo

			' Formats are attached only when segments exist, because the RQ value format is read
			' from the first segment.
			If aoAnalysis.CurrentRQIndex.ResultsContinuous.Item(asSelectionKey).DeviationSegments().Count() <> 0 Then
				'Get unit format info for start & end positions
				If Application.Project.UsingMileposts.GetValue() Then
					lNFI = Globals.CreateNumberFormatInfo(4)
					loTable.Columns.Item(0).ExtendedProperties.Add(0, lNFI)
					loTable.Columns.Item(1).ExtendedProperties.Add(0, lNFI)
				Else
					lNFI = Globals.CreateNumberFormatInfo(Application.Project.DistanceUnit)
					loTable.Columns.Item(0).ExtendedProperties.Add(0, lNFI)
					loTable.Columns.Item(1).ExtendedProperties.Add(0, lNFI)
				End If

				'get unit format info for RQ value
				lNFI = aoAnalysis.CurrentRQIndex.ResultsContinuous.Item(asSelectionKey).DeviationSegments(0).Value.DisplayFormat
				loTable.Columns.Item(2).ExtendedProperties.Add(0, lNFI)

				Dim loSelection As ExpandedSelection = aoAnalysis.SelectedProfiles().Item(asSelectionKey).Expand(aoAnalysis.FilesReadOnly)
				Dim loFile As File = loSelection.File

				For Each loSegment As SegmentStats In aoAnalysis.CurrentRQIndex.ResultsContinuous.Item(asSelectionKey).DeviationSegments
					loDataRow = loTable.Rows.Add()
					loDataRow.Item(0) = Globals.GetLocationValue(loFile, loSegment.StartIndex.GetValue())
					loDataRow.Item(1) = Globals.GetLocationValue(loFile, loSegment.StopIndex.GetValue())
					' When the threshold has no unit, the stored value is written as it is.
					' Otherwise the value is converted to the unit named in the header.
					If u Is Nothing Then
						loDataRow.Item(2) = loSegment.Value.GetValue()
					Else
						loDataRow.Item(2) = loSegment.Value.GetValue(u.ID)
					End If
				Next
			End If

			Return loTable
		End Function

#End Region
	End Class
End Namespace
