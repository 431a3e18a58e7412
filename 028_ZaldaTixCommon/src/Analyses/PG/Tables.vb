' Builds the tables behind the profilograph views: ChartTable objects of paired titles and value
' arrays for plotting, and DataTable objects for grids. Each method walks
' aoAnalysis.SelectedProfiles and expands each selection against the analysis files to reach its
' file, profile and section. Methods that need a profile's Result look it up by that selection's
' key. Positions are shown in mileposts or distance according to the project settings. Some
' numeric columns carry a NumberFormatInfo under ExtendedProperties key 0 so the grid can format
' them.
Namespace Analyses.PG

    Public NotInheritable Class Tables

#Region " Constructors "

        ''' <summary>
        ''' Private so the class is reached only through its shared methods.
        ''' </summary>
        Private Sub New()

            MyBase.New()

        End Sub

#End Region

#Region " Shared Methods "

        ''' <summary>
        ''' Returns two series per selected profile, always added as a title and value pair, so
        ''' Titles and Values stay the same length and series 2k is the location axis for series
        ''' 2k+1; with no selected profiles both lists stay empty.
        ''' </summary>
        Public Shared Function CreateResponsesTable(ByVal aoAnalysis As Analysis) As ChartTable

            Dim loTable As New ChartTable()

            loTable = New ChartTable()

            Dim loResult As Result
            Dim loProfileExpanded As ExpandedSelection

            'Export Responses
            For Each loProfileSelected As SelectedProfile In aoAnalysis.SelectedProfiles
                loProfileExpanded = loProfileSelected.Expand(aoAnalysis.FilesReadOnly)
                loResult = aoAnalysis.Results(loProfileSelected.Key)
                'Time
                'Fill in the responses start and stop index on the table
                loTable.Titles.Add(loProfileExpanded.Title & " - " & Application.Project.LocationText)
                ' The result's distance indices are relative to the section, so the section start
                ' is added to reach file indices; for a section starting at index 1000 with
                ' distance indices 50 and 450, locations for file indices 1050 through 1450 are
                ' requested.
                loTable.Values.Add( _
                    Globals.GetLocations(loProfileExpanded.File, _
                        loProfileExpanded.Section.StartIndex + loResult.DistanceStartIndex.GetValue(), _
                        loProfileExpanded.Section.StartIndex + loResult.DistanceStopIndex.GetValue()))

                'Elevation
                'Fill in the trace data
                loTable.Titles.Add(loProfileExpanded.Title & " - " & _
                    My.Resources.Strings.ProfilographResponse & _
                    LORDATIX.UnitConversion.Unit(aoAnalysis.UnitInfo.ElevationUnit).ToString(LORDATIX.eUnitFormat.eUnitFormatSquareBrackets))
                ' The cropped trace is converted to the analysis elevation unit, which is the same
                ' unit named in the title just above.
                loTable.Values.Add(loResult.TraceCropped.GetValues(aoAnalysis.UnitInfo.ElevationUnit))

            Next

            Return loTable

        End Function

        ''' <summary>
        ''' Lists the scallop defects of one selection as rows of type, start, stop and height,
        ''' keeping only the type chosen by aiScallopView unless it is All; asHeaderSeparator sits
        ''' between each column label and its unit or location text.
        ''' </summary>
        Public Shared Function CreateScallopsResultsTable( _
                ByVal aoAnalysis As Analysis, _
                ByVal asSelectionKey As String, _
                ByVal aiScallopView As ScallopViewType.eScallopViewType, _
                ByVal asHeaderSeparator As String) As DataTable

            Dim loResult As New DataTable()

            Dim loProfileExpanded As ExpandedSelection = _
                aoAnalysis.SelectedProfiles(asSelectionKey).Expand(aoAnalysis.FilesReadOnly)

            Dim loFormat As System.Globalization.NumberFormatInfo

            Dim leUnit As LORDATIX.eUnit

            ' The unit follows the project choice of mileposts or distance, and the same choice
            ' picks the axis for the section start below, so lfStartX and the defect offsets share
            ' one unit.
            If Application.Project.UsingMileposts.GetValue() Then
                leUnit = Application.Project.MilepostUnit
            Else
                leUnit = Application.Project.DistanceUnit
            End If

            Dim lfStartX As Single

            If Application.Project.UsingMileposts.GetValue() Then
                ' Defect StartX and StopX are added to this section start to give absolute
                ' positions; a section starting at 12.5 with a defect at StartX 0.3 shows 12.8.
                lfStartX = CSng(loProfileExpanded.File.Mileposts.GetValue(loProfileExpanded.Section.StartIndex, leUnit))
            Else
                lfStartX = CSng(loProfileExpanded.File.Distance.GetValue(loProfileExpanded.Section.StartIndex, leUnit))
            End If

            loResult.Locale = System.Globalization.CultureInfo.CurrentCulture

            'Fill in the header
            loResult.Columns.Add(My.Resources.Strings.Scallop, GetType(String))
            loResult.Columns.Add(My.Resources.Strings.LocationStart & asHeaderSeparator & Application.Project.LocationText, GetType(Single))
            loResult.Columns.Add(My.Resources.Strings.LocationStop & asHeaderSeparator & Application.Project.LocationText, GetType(Single))
            loResult.Columns.Add( _
                My.Resources.Strings.Height & asHeaderSeparator & _
                LORDATIX.UnitConversion.Unit(Application.Project.ElevationUnit).ToString(LORDATIX.eUnitFormat.eUnitFormatBrackets), _
                GetType(Single))

            ' With no defects the table keeps its four headers and no rows, and no column formats
            ' are attached.
            If aoAnalysis.Results(asSelectionKey).DefectStats.Count <> 0 Then

                'Fill in the rows
                If Application.Project.UsingMileposts.GetValue() Then
                    loFormat = Globals.CreateNumberFormatInfo(4)
                    loResult.Columns(1).ExtendedProperties.Add(0, loFormat)
                    loResult.Columns(2).ExtendedProperties.Add(0, loFormat)
                Else
                    loFormat = Globals.CreateNumberFormatInfo(Application.Project.DistanceUnit)
                    loResult.Columns(1).ExtendedProperties.Add(0, loFormat)
                    loResult.Columns(2).ExtendedProperties.Add(0, loFormat)
                End If

                ' The height format is taken from the first defect and applied to the whole
                ' column.
                loFormat = CType( _
                    aoAnalysis.Results(asSelectionKey).DefectStats(0).Height, _
                    LORDATIX.Properties.IPropertyNumeric).DisplayFormat
                loResult.Columns(3).ExtendedProperties.Add(0, loFormat)

                For Each loItem As DefectStat In aoAnalysis.Results(asSelectionKey).DefectStats
                    If (aiScallopView = ScallopViewType.eScallopViewType.All) OrElse _
                            (aiScallopView = loItem.DefectType.GetValue()) Then
                        ' DefectType.ToString supplies the label text, while GetValue supplies the
                        ' number compared with aiScallopView above.
                        With loResult.Rows.Add()
                            .Item(0) = loItem.DefectType.ToString
                            .Item(1) = lfStartX + CType(loItem.StartX.GetValue(leUnit), Single)
                            .Item(2) = lfStartX + CType(loItem.StopX.GetValue(leUnit), Single)
                            .Item(3) = loItem.Height.GetValue(Application.Project.ElevationUnit)
                        End With
                    End If
                Next
            End If
            Return loResult

        End Function

        ''' <summary>
        ''' One row per selected profile describing its file, profile, whether it is the reference
        ''' as Boolean text, section and wavelength filter inputs.
        ''' </summary>
        Public Shared Function CreateSelectionTable(ByVal aoAnalysis As IAnalysis) As DataTable

            Dim loTable As New DataTable()

            Dim loProfileExpanded As ExpandedSelection

            loTable.Locale = System.Globalization.CultureInfo.CurrentCulture
            loTable.Columns.Add(My.Resources.Strings.File, GetType(String))
            loTable.Columns.Add(My.Resources.Strings.Profile, GetType(String))
            loTable.Columns.Add(My.Resources.Strings.Basis, GetType(String))
            loTable.Columns.Add(My.Resources.Strings.Section, GetType(String))
            loTable.Columns.Add(My.Resources.Strings.Filter, GetType(String))

            For Each loProfileSelected As SelectedProfile In aoAnalysis.SelectedProfiles

                loProfileExpanded = loProfileSelected.Expand(aoAnalysis.FilesReadOnly)

                With loTable.Rows.Add()
                    .Item(0) = loProfileExpanded.File.Name
                    .Item(1) = loProfileExpanded.Profile.Name.ToString
                    .Item(2) = loProfileSelected.IsReference.ToString
                    .Item(3) = loProfileExpanded.Section.Name
                    .Item(4) = loProfileSelected.WavelengthFilterInputs.ToString
                End With

            Next

            Return loTable

        End Function

        ''' <summary>
        ''' Builds one row per usable lot of the basis profile and one PI column per selected
        ''' profile, filling cells in two passes: location text from the basis lots, then PI text
        ''' from every result.
        ''' </summary>
        Public Shared Function CreateSimulationResultsTable( _
                ByVal aoAnalysis As Analysis, _
                ByVal asHeaderSeparator As String) As DataTable

            Dim loTable As New DataTable()

            loTable.Locale = System.Globalization.CultureInfo.CurrentCulture

            'Create the location columns
            'Save as string because these contain mixed units
            loTable.Columns.Add( _
                My.Resources.Strings.LocationStart & asHeaderSeparator & _
                Application.Project.LocationText, GetType(String))
            loTable.Columns.Add( _
                My.Resources.Strings.LocationStop & asHeaderSeparator & _
                Application.Project.LocationText, GetType(String))

            'Create the columns for the results
            Dim loProfileSelected As SelectedProfile

            Dim loColumn As DataColumn

            Dim loLotStat As LotStat

            For Each loProfileSelected In aoAnalysis.SelectedProfiles
                Dim loProfileExpanded As ExpandedSelection = loProfileSelected.Expand(aoAnalysis.FilesReadOnly)
                ' Columns are named by profile title and added in SelectedProfiles order, so
                ' column index minus 2 is the selection index; the caption adds the PI unit for
                ' the analysis unit system while the column name stays bare.
                loColumn = loTable.Columns.Add(loProfileExpanded.Title, GetType(String))
                If aoAnalysis.UsingMetric Then
                    loColumn.Caption = loColumn.ColumnName & asHeaderSeparator & _
                        LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.ePI).ToString(LORDATIX.eUnitFormat.eUnitFormatBrackets)
                Else
                    loColumn.Caption = loColumn.ColumnName & asHeaderSeparator & _
                        LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.ePIEnglish).ToString(LORDATIX.eUnitFormat.eUnitFormatBrackets)
                End If
            Next

            'The location is based on the basis
            'Get the lot stats from the basis
            Dim loProfileExpandedBasis As ExpandedSelection = _
                aoAnalysis.SelectedProfiles.BasisSelection.Expand(aoAnalysis.FilesReadOnly)
            Dim loFile As LORDATIX.Profiles.File = loProfileExpandedBasis.File

            Dim loDataRow As DataRow
            ' Only lots whose start and stop indices are both nonzero get a row, and the fill pass
            ' below applies the same test so lots and rows stay aligned; for basis lots with
            ' indices (0,0), (10,50) and (50,90), rows 0 and 1 come from the second and third
            ' lots.
            For Each loLotStatBasis As LotStat In aoAnalysis.Results(aoAnalysis.SelectedProfiles.BasisSelection.Key).LotStats
                If (loLotStatBasis.StartIndex.GetValue() <> 0) AndAlso (loLotStatBasis.StopIndex.GetValue() <> 0) Then
                    loDataRow = loTable.Rows.Add()

                    'Location
                    If Application.Project.UsingMileposts.GetValue() Then
                        ' Indices are turned into text in the project's milepost or distance unit
                        ' using the basis file, so every row's location refers to the basis
                        ' profile.
                        loDataRow(0) = loFile.Mileposts.ToString(loLotStatBasis.StartIndex.GetValue(), Application.Project.MilepostUnit)
                        loDataRow(1) = loFile.Mileposts.ToString(loLotStatBasis.StopIndex.GetValue(), Application.Project.MilepostUnit)
                    Else
                        loDataRow(0) = loFile.Distance.ToString(loLotStatBasis.StartIndex.GetValue(), Application.Project.DistanceUnit)
                        loDataRow(1) = loFile.Distance.ToString(loLotStatBasis.StopIndex.GetValue(), Application.Project.DistanceUnit)
                    End If

                End If
            Next
            loFile = Nothing

            'Loop thru each result and write the PI value to the row that it belongs
            Dim liColumnIndex As Int32
            Dim liRowIndex As Int32
            Dim loResult As Result
            liColumnIndex = 2
            ' Results are read in the enumeration order of Results.Values and matched to
            ' SelectedProfiles by position, so column 2 pairs with selection 0; this relies on
            ' both collections listing profiles in the same order.
            For Each loResult In aoAnalysis.Results.Values
                liRowIndex = 0
                loProfileSelected = aoAnalysis.SelectedProfiles(liColumnIndex - 2)
                For liIndex As Int32 = 0 To loResult.LotStats.Count - 1
                    loLotStat = loResult.LotStats(liIndex)
                    If (loLotStat.StartIndex.GetValue() <> 0) AndAlso _
                            (loLotStat.StopIndex.GetValue() <> 0) Then
                        ' The row advances for a valid lot, for a Not Applicable marker, and for an
                        ' invalid lot on the basis profile, which writes nothing.
                        If loLotStat.Valid.GetValue() Then
                            ' UseRoundedPI decides between rounded and raw PI text for every
                            ' written cell.
                            If aoAnalysis.UseRoundedPI.GetValue() Then
                                loTable.Rows(liRowIndex).Item(liColumnIndex) = loLotStat.RoundedPI.ToString
                            Else
                                loTable.Rows(liRowIndex).Item(liColumnIndex) = loLotStat.RawPI.ToString
                            End If

                            liRowIndex += 1
                        Else
                            ' The bound check keeps an invalid lot beyond the last basis row from
                            ' writing, and such a lot also leaves the row index unchanged.
                            If (liRowIndex < loTable.Rows.Count) Then
                                If (loProfileSelected.Key <> aoAnalysis.SelectedProfiles.BasisSelection.Key) Then
                                    loTable.Rows(liRowIndex).Item(liColumnIndex) = My.Resources.Strings.NotApplicable
                                End If
                                liRowIndex += 1
                            End If
                        End If
                    End If
                Next
                liColumnIndex += 1
            Next

            Return loTable

        End Function

        ''' <summary>
        ''' One row per wheel offset, labelled Offset: 1, Offset: 2 and so on from the zero-based
        ''' index, with the value column header naming the offsets' unit.
        ''' </summary>
        Public Shared Function CreateWheelOffsetsTable(ByVal aoAnalysis As Analysis) As DataTable

            Dim loTable As New DataTable()

            loTable.Locale = System.Globalization.CultureInfo.CurrentCulture

            'Create columns
            loTable.Columns.Add(My.Resources.Strings.Name, GetType(String))
            loTable.Columns.Add(My.Resources.Strings.Value & CType(aoAnalysis.WheelOffsets, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eUnitFormatSquareBrackets), GetType(Single))
            ' The value column gets the format built from 2, attached under ExtendedProperties key
            ' 0 like the other numeric columns in this class.
            Dim loFormat As System.Globalization.NumberFormatInfo = Globals.CreateNumberFormatInfo(2)
            loTable.Columns(1).ExtendedProperties.Add(0, loFormat)

            'Fill in the rows
            For liIndex As Int32 = 0 To CType(aoAnalysis.WheelOffsets, LORDATIX.Properties.IPropertyNumericArray).Length - 1
                With loTable.Rows.Add()
                    .Item(0) = My.Resources.Strings.Offset & ": " & (liIndex + 1).ToString(System.Globalization.CultureInfo.CurrentCulture)
                    .Item(1) = aoAnalysis.WheelOffsets.GetValue(liIndex)
                End With
            Next

            Return loTable

        End Function

#End Region

    End Class

End Namespace
