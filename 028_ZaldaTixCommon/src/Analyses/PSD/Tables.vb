' Builds the tables for the power spectral density views of an analysis. Four chart builders each
' append, per selected profile, an axis series (wave number or wave length) followed by its PSD
' series (elevation or slope). Titles and Values therefore grow in pairs, and series 2k is the
' axis for series 2k+1. Titles join the profile title, section name, quantity label and the unit
' of that result property. A DataTable builder lists each selection's file, profile, section and
' filter.
Namespace Analyses.PSD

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

        Public Shared Function CreateElevationWaveNumberTable(ByVal aoAnalysis As Analysis) As ChartTable

            Dim loTable As New ChartTable()

            For Each loProfileSelected As SelectedProfile In aoAnalysis.SelectedProfiles

                Dim loProfileExpanded As ExpandedSelection = _
                    loProfileSelected.Expand(aoAnalysis.FilesReadOnly)

                Dim loResult As Result = aoAnalysis.Results(loProfileSelected.Key)

                loTable.Titles.Add( _
                    loProfileExpanded.Title & " - " & loProfileExpanded.Section.Name & " - " & _
                    My.Resources.Strings.WaveNumber & _
                        CType(loResult.WaveNumber, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eUnitFormatSquareBrackets))
                ' Wave number values go in unchanged, in the order the result returns them, and so
                ' does the elevation PSD below.
                loTable.Values.Add(loResult.WaveNumber.GetValues())

                loTable.Titles.Add( _
                    loProfileExpanded.Title & " - " & loProfileExpanded.Section.Name & " - " & _
                    My.Resources.Strings.ElevationPSD & _
                        CType(loResult.Elevation, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eUnitFormatSquareBrackets))

                loTable.Values.Add(loResult.Elevation.GetValues())

            Next

            Return loTable

        End Function

        ''' <summary>
        ''' Same pairing as the wave-number table, but against wave length, with the PSD series
        ''' reversed.
        ''' </summary>
        Public Shared Function CreateElevationWaveLengthTable(ByVal aoAnalysis As Analysis) As ChartTable

            Dim loTable As New ChartTable()

            loTable = New ChartTable()

            Dim loTraceData As Single()

            For Each loProfileSelected As SelectedProfile In aoAnalysis.SelectedProfiles

                Dim loProfileExpanded As ExpandedSelection = _
                    loProfileSelected.Expand(aoAnalysis.FilesReadOnly)

                Dim loResult As Result = aoAnalysis.Results(loProfileSelected.Key)

                loTable.Titles.Add( _
                    loProfileExpanded.Title & " - " & loProfileExpanded.Section.Name & " - " & _
                    My.Resources.Strings.WaveLength & _
                        CType(loResult.WaveLength, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eUnitFormatSquareBrackets))
                loTable.Values.Add(loResult.WaveLength.GetValues())

                loTable.Titles.Add( _
                    loProfileExpanded.Title & " - " & loProfileExpanded.Section.Name & " - " & _
                    My.Resources.Strings.ElevationPSD & _
                        CType(loResult.Elevation, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eUnitFormatSquareBrackets))

                ' The elevation PSD is reversed while the wave length series is added as returned,
                ' so the last PSD value pairs with the first wave length; for three values a, b, c
                ' the PSD series becomes c, b, a.
                loTraceData = loResult.Elevation.GetValues()
                System.Array.Reverse(loTraceData)
                loTable.Values.Add(loTraceData)

            Next

            Return loTable

        End Function

        Public Shared Function CreateSlopeWaveNumberTable(ByVal aoAnalysis As Analysis) As ChartTable

            Dim loTable As New ChartTable()

            loTable = New ChartTable()

            For Each loProfileSelected As SelectedProfile In aoAnalysis.SelectedProfiles

                Dim loProfileExpanded As ExpandedSelection = _
                    loProfileSelected.Expand(aoAnalysis.FilesReadOnly)

                Dim loResult As Result = aoAnalysis.Results(loProfileSelected.Key)

                loTable.Titles.Add( _
                    loProfileExpanded.Title & " - " & loProfileExpanded.Section.Name & " - " & _
                    My.Resources.Strings.WaveNumber & _
                        CType(loResult.WaveNumber, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eUnitFormatSquareBrackets))
                loTable.Values.Add(loResult.WaveNumber.GetValues())

                loTable.Titles.Add( _
                    loProfileExpanded.Title & " - " & loProfileExpanded.Section.Name & " - " & _
                    My.Resources.Strings.SlopePSD & _
                        CType(loResult.Slope, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eUnitFormatSquareBrackets))
                ' Slope PSD goes in without reversal, matching the unreversed wave number series
                ' added above.
                loTable.Values.Add(loResult.Slope.GetValues())

            Next

            Return loTable

        End Function

        Public Shared Function CreateSlopeWaveLengthTable(ByVal aoAnalysis As Analysis) As ChartTable

            Dim loTable As New ChartTable()

            Dim loTraceData As Single()

            For Each loProfileSelected As SelectedProfile In aoAnalysis.SelectedProfiles

                Dim loProfileExpanded As ExpandedSelection = _
                    loProfileSelected.Expand(aoAnalysis.FilesReadOnly)

                Dim loResult As Result = aoAnalysis.Results(loProfileSelected.Key)

                loTable.Titles.Add( _
                    loProfileExpanded.Title & " - " & loProfileExpanded.Section.Name & " - " & _
                    My.Resources.Strings.WaveLength & _
                        CType(loResult.WaveLength, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eUnitFormatSquareBrackets))
                loTable.Values.Add(loResult.WaveLength.GetValues())

                loTable.Titles.Add( _
                    loProfileExpanded.Title & " - " & loProfileExpanded.Section.Name & " - " & _
                    My.Resources.Strings.SlopePSD & _
                        CType(loResult.Slope, LORDATIX.Properties.IPropertyNumeric).Unit.ToString(LORDATIX.eUnitFormat.eUnitFormatSquareBrackets))

                ' Reversed for the same pairing with wave length as in
                ' CreateElevationWaveLengthTable.
                loTraceData = loResult.Slope.GetValues()
                System.Array.Reverse(loTraceData)
                loTable.Values.Add(loTraceData)

            Next

            Return loTable

        End Function

        ''' <summary>
        ''' Unlike the profilograph selection table there is no basis column, so the filter text
        ''' sits in column 3.
        ''' </summary>
        Public Shared Function CreateSelectionTable(ByVal aoAnalysis As IAnalysis) As DataTable

            Dim loTable As New DataTable()

            loTable.Locale = System.Globalization.CultureInfo.CurrentCulture
            loTable.Columns.Add(My.Resources.Strings.File, GetType(String))
            loTable.Columns.Add(My.Resources.Strings.Profile, GetType(String))
            loTable.Columns.Add(My.Resources.Strings.Section, GetType(String))
            loTable.Columns.Add(My.Resources.Strings.Filter, GetType(String))

            Dim loProfileExpanded As ExpandedSelection

            For Each loProfileSelected As SelectedProfile In aoAnalysis.SelectedProfiles
                loProfileExpanded = loProfileSelected.Expand(aoAnalysis.FilesReadOnly)

                With loTable.Rows.Add()
                    .Item(0) = loProfileExpanded.File.Name
                    .Item(1) = loProfileExpanded.Profile.Name.ToString
                    .Item(2) = loProfileExpanded.Section.Name
                    .Item(3) = loProfileSelected.WavelengthFilterInputs.ToString
                End With

            Next

            Return loTable

        End Function

#End Region

    End Class

End Namespace
