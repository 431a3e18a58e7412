' Builds the DataTable objects that report the results of a PC analysis: the profile selection,
' accuracy and repeatability results, pairwise run matrices, summary statistics and per-comparison
' details. Each shared function reads an analysis object, or one of its results, and returns a new
' table whose locale is the current culture. Most tables are keyed by the run numbers of the
' selected profiles, and each looks up per-pair statistics in a ComparisonStats dictionary whose
' keys have the form "basisKey|candidateKey". Numeric columns carry a format object in their
' ExtendedProperties under Utils.EPND_TYPEFORMAT, so whatever renders the table can format the
' values. No call order is required between the functions, and no state is kept between calls.
Imports ZaldaTix.Common.Workspace
Imports LORDATIX.Properties
Imports ZaldaTix.Common.Analyses
Imports LORDATIX.Common

Namespace Analyses.PC
  ''' <summary>
  ''' Holds only shared functions; the private constructor stops callers from creating instances.
  ''' </summary>
  Public NotInheritable Class Tables
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns one row per selected profile with text cells for file name, channels present,
    ''' reference flag, run number and sample interval, in the order of aoAnalysis.SelectedProfiles.
    ''' </summary>
    Public Overloads Shared Function CreateSelectionTable(ByVal aoAnalysis As Common.IAnalysis) As DataTable
      Dim loDataTable As New DataTable
      Dim loRow As DataRow
      Dim loExpandedSelection As Common.ExpandedSelection

      ' Every table in this class uses the current culture as its locale, so sorting and
      ' comparisons inside the DataTable follow the user's settings.
      loDataTable.Locale = Globalization.CultureInfo.CurrentCulture
      loDataTable.Columns.Add(Languages.Strings.File, GetType(String))
      loDataTable.Columns.Add(Languages.Strings.Profiles, GetType(String))
      loDataTable.Columns.Add(Languages.Strings.Basis, GetType(String))
      loDataTable.Columns.Add(Languages.Strings.Run, GetType(String))
      loDataTable.Columns.Add(Languages.Strings.SampleInterval, GetType(String))

      For Each loSelectedProfile As Common.SelectedProfile In aoAnalysis.SelectedProfiles
        ' Expanding the selection against the read-only file set resolves the file the profile
        ' refers to, which supplies its name, its channels and its sample interval.
        loExpandedSelection = loSelectedProfile.Expand(aoAnalysis.FilesReadOnly)

        loRow = loDataTable.Rows.Add
        loRow(0) = loExpandedSelection.File.Name

        ' The profiles cell reads "Left + Right", "Left" or "Right" depending on which channels
        ' the file contains; if it has neither, the cell is left as DBNull.
        If loExpandedSelection.File.Profiles.Contains(LORDATIX.Profiles.eChannelType.Left) Then
          If loExpandedSelection.File.Profiles.Contains(LORDATIX.Profiles.eChannelType.Right) Then
            loRow(1) = Languages.Strings.Left + " + " + Languages.Strings.Right
          Else
            loRow(1) = Languages.Strings.Left
          End If
        ElseIf loExpandedSelection.File.Profiles.Contains(LORDATIX.Profiles.eChannelType.Right) Then
          loRow(1) = Languages.Strings.Right
        End If

        ' The Basis column shows the reference flag as text, so reference profiles can be told
        ' apart from the compared ones.
        loRow(2) = loSelectedProfile.IsReference.ToString
        loRow(3) = loSelectedProfile.RunNumber.ToString
        ' The sample interval is written in millimetres when the analysis uses metric units and in
        ' inches otherwise; the cell holds the formatted string, not a number.
        If aoAnalysis.UsingMetric Then
          loRow(4) = loExpandedSelection.File.SampleInterval.ToString(LORDATIX.Units.eUnit.Millimeters)
        Else
          loRow(4) = loExpandedSelection.File.SampleInterval.ToString(LORDATIX.Units.eUnit.Inches)
        End If
      Next

      Return loDataTable
    End Function

    ''' <summary>
    ''' Returns a table with a Run column plus a Left and/or Right column holding the correlation of
    ''' each run against that side's reference profile. If the analysis has not been analyzed, the
    ''' table has no columns and no rows.
    ''' </summary>
    Public Overloads Shared Function CreateAccuracyTable(ByVal aoAnalysis As Common.Analyses.PC.Analysis) As DataTable
      Dim lsTempBasisFileKey As String = ""
      Dim loDataTable As New DataTable
      ' One format object is shared by the Left and Right columns and is attached to each as an
      ' extended property.
      Dim loNumberFormatInfo As System.Globalization.NumberFormatInfo = Utils.CreateNumberFormatInfo(2)
      Dim llChildIndex As Integer

      loDataTable.Locale = Globalization.CultureInfo.CurrentCulture

      If aoAnalysis.Analyzed Then

        'First column will be run numbers
        Dim llRunNumbers() As Integer = aoAnalysis.SelectedProfiles.GetRunNumbers

        ' The rows are created up front in run-number order, so row index N always belongs to
        ' llRunNumbers(N); the per-side loops below depend on this when they write by position.
        loDataTable.Columns.Add(Languages.Strings.Run, GetType(Int32)) 'run number
        For Each liRunNumber As Integer In llRunNumbers
          loDataTable.Rows.Add().Item(0) = liRunNumber
        Next

        'Subsequent columns will be left and right analysis results
        If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue Then

          'Get the left basis filekey
          For Each loSelectedProfile As Common.SelectedProfile In aoAnalysis.SelectedProfiles
            ' The basis is the first selected profile marked as reference whose file has a Left
            ' channel. If no profile matches, the prefix keeps its earlier value.
            If loSelectedProfile.IsReference.GetValue AndAlso loSelectedProfile.Expand(aoAnalysis.FilesReadOnly).File.Profiles.Contains(LORDATIX.Profiles.eChannelType.Left) Then
              ' The trailing "|" makes the prefix match the "basis|candidate" form of the
              ' ComparisonStats keys; for example, basis file key "A" and run file key "B" give
              ' the lookup key "A|B".
              lsTempBasisFileKey = loSelectedProfile.FileKey.GetValue & "|"
              Exit For
            End If
          Next

          loDataTable.Columns.Add(Languages.Strings.Left, GetType(Single))
          ' Column 1 is the Left column here, because the Run column is always added first at
          ' index 0.
          loDataTable.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)

          ' llChildIndex walks the rows in step with llRunNumbers, so each value lands in the row
          ' that was created for that run.
          llChildIndex = 0

          For Each liRunNumber As Integer In llRunNumbers
            Dim lsAnalysisKey As String = lsTempBasisFileKey & aoAnalysis.SelectedProfiles.GetItemByRunNumber(liRunNumber).FileKey.GetValue
            Dim loComparisonStats As Common.Analyses.PC.ComparisonStats = Nothing

            ' Runs with no entry for this basis keep a DBNull cell instead of a zero, so a missing
            ' comparison stays visible as a blank.
            If aoAnalysis.ResultsAccuracyLeft.ComparisonStats.TryGetValue(lsAnalysisKey, loComparisonStats) Then
              loDataTable.Rows.Item(llChildIndex).Item(1) = loComparisonStats.Correlation.GetValue
            End If
            llChildIndex += 1
          Next
        End If

        If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() Then
          'Get the right Basis Filekey
          For Each loSelectedProfile As Common.SelectedProfile In aoAnalysis.SelectedProfiles
            ' The right pass repeats the left search with the Right channel. If no right reference
            ' is found, the prefix still holds the one set by the left pass, or stays empty when
            ' the left pass did not run.
            If loSelectedProfile.IsReference.GetValue AndAlso loSelectedProfile.Expand(aoAnalysis.FilesReadOnly).File.Profiles.Contains(LORDATIX.Profiles.eChannelType.Right) Then
              lsTempBasisFileKey = loSelectedProfile.FileKey.GetValue & "|"
              Exit For
            End If
          Next

          loDataTable.Columns.Add(Languages.Strings.Right, GetType(Single))
          ' Count - 1 always addresses the column just added, which is index 1 when the Left
          ' column is absent and index 2 when it is present.
          loDataTable.Columns(loDataTable.Columns.Count - 1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)

          llChildIndex = 0

          For Each liRunNumber As Integer In llRunNumbers
            Dim lsAnalysisKey As String = lsTempBasisFileKey & aoAnalysis.SelectedProfiles.GetItemByRunNumber(liRunNumber).FileKey.GetValue
            Dim loComparisonStats As Common.Analyses.PC.ComparisonStats = Nothing
            If aoAnalysis.ResultsAccuracyRight.ComparisonStats.TryGetValue(lsAnalysisKey, loComparisonStats) Then
              ' Right-side correlations go into the last column, using the same run-ordered row
              ' walk as the left pass.
              loDataTable.Rows.Item(llChildIndex).Item(loDataTable.Columns.Count - 1) = loComparisonStats.Correlation.GetValue
            End If
            llChildIndex += 1
          Next
        End If
      End If

      Return loDataTable
    End Function

    ''' <summary>
    ''' Has the same layout and basis-key lookup as CreateAccuracyTable, but each cell holds the
    ''' comparison's AdjustedInterval instead of its correlation.
    ''' </summary>
    Public Overloads Shared Function CreateAccuracyIntervalTable(ByVal aoAnalysis As Common.Analyses.PC.Analysis) As DataTable
      Dim lsTempBasisFileKey As String = ""
      Dim loDataTable As New DataTable
      Dim loNumberFormatInfo As System.Globalization.NumberFormatInfo = Utils.CreateNumberFormatInfo(2)
      Dim llChildIndex As Integer

      loDataTable.Locale = Globalization.CultureInfo.CurrentCulture

      If aoAnalysis.Analyzed Then
        'First column will be run numbers
        Dim llRunNumbers() As Integer = aoAnalysis.SelectedProfiles.GetRunNumbers

        loDataTable.Columns.Add(Languages.Strings.Run, GetType(Int32)) 'run number
        For Each liRunNumber As Integer In llRunNumbers
          loDataTable.Rows.Add().Item(0) = liRunNumber
        Next

        'Subsequent columns will be left and right analysis results
        If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue Then

          'Get the left basis filekey
          For Each loSelectedProfile As Common.SelectedProfile In aoAnalysis.SelectedProfiles
            If loSelectedProfile.IsReference.GetValue AndAlso loSelectedProfile.Expand(aoAnalysis.FilesReadOnly).File.Profiles.Contains(LORDATIX.Profiles.eChannelType.Left) Then
              lsTempBasisFileKey = loSelectedProfile.FileKey.GetValue & "|"
              Exit For
            End If
          Next

          loDataTable.Columns.Add(Languages.Strings.Left, GetType(Single))
          loDataTable.Columns(1).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)

          llChildIndex = 0

          For Each liRunNumber As Integer In llRunNumbers
            Dim loComparisonStats As Common.Analyses.PC.ComparisonStats = Nothing

            Dim lsAnalysisKey As String = lsTempBasisFileKey & aoAnalysis.SelectedProfiles.GetItemByRunNumber(liRunNumber).FileKey.GetValue

            If aoAnalysis.ResultsAccuracyLeft.ComparisonStats.TryGetValue(lsAnalysisKey, loComparisonStats) Then
              ' The left interval value goes into column 1, next to the Run column.
              loDataTable.Rows.Item(llChildIndex).Item(1) = loComparisonStats.AdjustedInterval.GetValue
            End If
            llChildIndex += 1
          Next
        End If

        If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() Then
          Dim liColumnIndex As Integer

          'Get the right Basis Filekey
          For Each loSelectedProfile As Common.SelectedProfile In aoAnalysis.SelectedProfiles
            If loSelectedProfile.IsReference.GetValue AndAlso loSelectedProfile.Expand(aoAnalysis.FilesReadOnly).File.Profiles.Contains(LORDATIX.Profiles.eChannelType.Right) Then
              lsTempBasisFileKey = loSelectedProfile.FileKey.GetValue & "|"
              Exit For
            End If
          Next

          loDataTable.Columns.Add(Languages.Strings.Right, GetType(Single))
          ' The index of the Right column is saved once, since it is either 1 or 2 depending on
          ' whether the Left column was added.
          liColumnIndex = loDataTable.Columns.Count - 1
          loDataTable.Columns(liColumnIndex).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)

          llChildIndex = 0

          For Each liRunNumber As Integer In llRunNumbers
            Dim loComparisonStats As Common.Analyses.PC.ComparisonStats = Nothing
            Dim lsAnalysisKey As String = lsTempBasisFileKey & aoAnalysis.SelectedProfiles.GetItemByRunNumber(liRunNumber).FileKey.GetValue

            If aoAnalysis.ResultsAccuracyRight.ComparisonStats.TryGetValue(lsAnalysisKey, loComparisonStats) Then
              loDataTable.Rows.Item(llChildIndex).Item(liColumnIndex) = loComparisonStats.AdjustedInterval.GetValue
            End If
            llChildIndex += 1
          Next
        End If

      End If

      Return loDataTable
    End Function

    ''' <summary>
    ''' Builds an upper-triangle matrix of correlations between every pair of selected runs for one
    ''' result, then drops the rows and columns that stay empty.
    ''' </summary>
    Public Overloads Shared Function CreateCorrelationTable(ByVal aoAnalysis As Common.Analyses.PC.Analysis, ByVal aoResult As Common.Analyses.PC.Result) As DataTable
      Dim loDataTable As New DataTable
      Dim loNumberFormatInfo As System.Globalization.NumberFormatInfo = Utils.CreateNumberFormatInfo(2)

      loDataTable.Locale = Globalization.CultureInfo.CurrentCulture

      ' Without analyzed results the table is returned with no columns and no rows.
      If aoResult.Analyzed.GetValue() Then
        'Only populate top echelon of table; due to symetry, the bottom will be filled in.

        'First column will be run numbers
        Dim llRunNumbers() As Integer = aoAnalysis.SelectedProfiles.GetRunNumbers

        loDataTable.Columns.Add(Languages.Strings.Run, GetType(Int32)) 'run number
        'First row will be run numbers
        For liIndex As Integer = 1 To llRunNumbers.Length - 1
          ' Data columns are named after runs 1..n-1 of llRunNumbers, so column index i matches
          ' llRunNumbers(i). For runs {3, 5, 8} the columns are Run, "5" and "8".
          loDataTable.Columns.Add(llRunNumbers(liIndex).ToString(System.Globalization.CultureInfo.CurrentCulture), GetType(Single))
          loDataTable.Columns(liIndex).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)
        Next

        ' Rows cover runs 0..n-2 because the last run has no later run to pair with. With runs {3,
        ' 5, 8}, row "3" holds the 3|5 and 3|8 cells and row "5" holds the 5|8 cell. With fewer
        ' than two runs, no rows are added.
        For liBasisIndex As Integer = 0 To llRunNumbers.Length - 2
          Dim lsAnalysisKey As String
          Dim loBasisProfile As Common.SelectedProfile
          Dim loRow As DataRow

          'Get the right Basis Filekey
          loBasisProfile = aoAnalysis.SelectedProfiles.GetItemByRunNumber(llRunNumbers(liBasisIndex))

          loRow = loDataTable.Rows.Add
          loRow(0) = llRunNumbers(liBasisIndex)

          'Subsequent columns will be run numbers for left and right analysis results
          For liCalcProfileIndex As Integer = liBasisIndex + 1 To llRunNumbers.Length - 1

            ' These keys are built from SelectedProfile.Key, not FileKey as in the accuracy
            ' tables, and always put the earlier run first; a pair stored only in the reverse
            ' order stays blank.
            lsAnalysisKey = loBasisProfile.Key & "|" & aoAnalysis.SelectedProfiles.GetItemByRunNumber(llRunNumbers(liCalcProfileIndex)).Key
            Dim loComparisonStats As Common.Analyses.PC.ComparisonStats = Nothing

            If aoResult.ComparisonStats.TryGetValue(lsAnalysisKey, loComparisonStats) Then
              ' liCalcProfileIndex doubles as the column index because of how the columns were
              ' created above; cells below the diagonal are never written and stay DBNull.
              loRow(liCalcProfileIndex) = loComparisonStats.Correlation.GetValue
            End If

          Next 'CalcProfiles

        Next 'BasisProfiles

        'Remove empty rows and/or colums
        For liIndex As Integer = loDataTable.Rows.Count - 1 To 0 Step -1
          Dim lbEmptyRow As Boolean

          lbEmptyRow = True
          ' Only the data cells are checked, starting at column 1, because the Run cell of a row
          ' is always filled.
          For liColIndex As Integer = 1 To loDataTable.Columns.Count - 1
            If Not loDataTable.Rows(liIndex).IsNull(liColIndex) Then
              lbEmptyRow = False
              Exit For
            End If
          Next liColIndex

          If lbEmptyRow Then
            ' Rows are scanned from last to first, so removing one does not shift the indices that
            ' remain to be checked.
            loDataTable.Rows.RemoveAt(liIndex)
          End If

        Next liIndex

        ' Columns are checked only after the empty rows are gone, so a column is judged on the
        ' surviving rows alone. The loop stops at index 1, so the Run column is always kept.
        For liIndex As Integer = loDataTable.Columns.Count - 1 To 1 Step -1
          Dim lbEmptyCol As Boolean

          lbEmptyCol = True
          For liRowIndex As Integer = 0 To loDataTable.Rows.Count - 1
            If Not loDataTable.Rows(liRowIndex).IsNull(liIndex) Then
              lbEmptyCol = False
              Exit For
            End If
          Next liRowIndex

          If lbEmptyCol Then
            loDataTable.Columns.RemoveAt(liIndex)
          End If

        Next liIndex

      End If

      Return loDataTable
    End Function

    ''' <summary>
    ''' Has the same upper-triangle layout and empty-row and empty-column pruning as
    ''' CreateCorrelationTable, but each cell holds the OptimalDistanceOffset of the pair.
    ''' </summary>
    Public Overloads Shared Function CreateOffsetsTable(ByVal aoAnalysis As Common.Analyses.PC.Analysis, ByVal aoResult As Common.Analyses.PC.Result) As DataTable
      Dim loDataTable As New DataTable

      loDataTable.Locale = Globalization.CultureInfo.CurrentCulture

      If aoResult.Analyzed.GetValue() Then
        'First column will be run numbers
        Dim llRunNumbers() As Integer = aoAnalysis.SelectedProfiles.GetRunNumbers

        loDataTable.Columns.Add(Languages.Strings.Run, GetType(Int32)) 'run number
        For liIndex As Integer = 1 To llRunNumbers.Length - 1
          loDataTable.Columns.Add(llRunNumbers(liIndex).ToString(System.Globalization.CultureInfo.CurrentCulture), GetType(Single))
          ' Every column takes its display format from the offset of the first ComparisonStats
          ' entry, so all offset columns share that one format.
          loDataTable.Columns(liIndex).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, aoResult.ComparisonStats.First.Value.OptimalDistanceOffset.DisplayFormat)
        Next

        For liBasisIndex As Integer = 0 To llRunNumbers.Length - 2
          Dim lsAnalysisKey As String
          Dim loBasisProfile As Common.SelectedProfile
          Dim loRow As DataRow

          'Get the right Basis Filekey
          loBasisProfile = aoAnalysis.SelectedProfiles.GetItemByRunNumber(llRunNumbers(liBasisIndex))

          loRow = loDataTable.Rows.Add
          loRow(0) = llRunNumbers(liBasisIndex)

          'Subsequent columns will be run numbers for left and right analysis results
          For liCalcProfileIndex As Integer = liBasisIndex + 1 To llRunNumbers.Length - 1

            ' The keys are built from SelectedProfile.Key in earlier-run|later-run order, as in
            ' the correlation matrix.
            lsAnalysisKey = loBasisProfile.Key & "|" & aoAnalysis.SelectedProfiles.GetItemByRunNumber(llRunNumbers(liCalcProfileIndex)).Key
            Dim loComparisonStats As Common.Analyses.PC.ComparisonStats = Nothing

            If aoResult.ComparisonStats.TryGetValue(lsAnalysisKey, loComparisonStats) Then
              ' Pairs with no statistics leave DBNull cells, which the pruning below depends on to
              ' find empty rows and columns.
              loRow(liCalcProfileIndex) = loComparisonStats.OptimalDistanceOffset.GetValue
            End If

          Next 'CalcProfiles

        Next 'BasisProfiles

        'Remove empty rows and/or colums
        For liIndex As Integer = loDataTable.Rows.Count - 1 To 0 Step -1
          Dim lbEmptyRow As Boolean = True

          For liColIndex As Integer = 1 To loDataTable.Columns.Count - 1
            If Not loDataTable.Rows(liIndex).IsNull(liColIndex) Then
              lbEmptyRow = False
              Exit For
            End If
          Next liColIndex

          If lbEmptyRow Then
            ' Removing the row at the current index is safe only because the scan runs backward.
            loDataTable.Rows.RemoveAt(liIndex)
          End If

        Next liIndex

        For liIndex As Integer = loDataTable.Columns.Count - 1 To 1 Step -1
          Dim lbEmptyCol As Boolean

          lbEmptyCol = True
          For liRowIndex As Integer = 0 To loDataTable.Rows.Count - 1
            If Not loDataTable.Rows(liRowIndex).IsNull(liIndex) Then
              lbEmptyCol = False
              Exit For
            End If
          Next liRowIndex

          If lbEmptyCol Then
            ' Pruning columns after rows means a column whose only values were in removed rows is
            ' also dropped.
            loDataTable.Columns.RemoveAt(liIndex)
          End If

        Next liIndex

      End If

      Return loDataTable
    End Function

    ''' <summary>
    ''' Has the same triangular layout and pruning as the correlation matrix, but fills each cell
    ''' with the pair's AdjustedInterval and uses the shared format object for every column.
    ''' </summary>
    Public Overloads Shared Function CreateRepeatabilityIntervalTable(ByVal aoAnalysis As Common.Analyses.PC.Analysis, ByVal aoResult As Common.Analyses.PC.Result) As DataTable
      Dim loDataTable As New DataTable
      Dim loNumberFormatInfo As System.Globalization.NumberFormatInfo = Utils.CreateNumberFormatInfo(2)

      loDataTable.Locale = Globalization.CultureInfo.CurrentCulture

      If aoResult.Analyzed.GetValue() Then

        'Only populate top echelon of table; due to symetry, the bottom will be filled in.

        'First column will be run numbers
        Dim llRunNumbers() As Integer = aoAnalysis.SelectedProfiles.GetRunNumbers

        loDataTable.Columns.Add(Languages.Strings.Run, GetType(Int32)) 'run number
        'First row will be run numbers
        For liIndex As Integer = 1 To llRunNumbers.Length - 1
          loDataTable.Columns.Add(llRunNumbers(liIndex).ToString(System.Globalization.CultureInfo.CurrentCulture), GetType(Single))
          loDataTable.Columns(liIndex).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)
        Next

        For liBasisIndex As Integer = 0 To llRunNumbers.Length - 2
          Dim lsAnalysisKey As String
          Dim loBasisProfile As Common.SelectedProfile
          Dim loRow As DataRow

          'Get the right Basis Filekey
          loBasisProfile = aoAnalysis.SelectedProfiles.GetItemByRunNumber(llRunNumbers(liBasisIndex))

          loRow = loDataTable.Rows.Add
          loRow(0) = llRunNumbers(liBasisIndex)

          'Subsequent columns will be run numbers for left and right analysis results
          For liCalcProfileIndex As Integer = liBasisIndex + 1 To llRunNumbers.Length - 1

            lsAnalysisKey = loBasisProfile.Key & "|" & aoAnalysis.SelectedProfiles.GetItemByRunNumber(llRunNumbers(liCalcProfileIndex)).Key
            Dim loComparisonStats As Common.Analyses.PC.ComparisonStats = Nothing

            If aoResult.ComparisonStats.TryGetValue(lsAnalysisKey, loComparisonStats) Then
              ' Each cell is set only when the earlier-run|later-run key exists in this result's
              ' statistics.
              loRow(liCalcProfileIndex) = loComparisonStats.AdjustedInterval.GetValue
            End If

          Next 'CalcProfiles

        Next 'BasisProfiles

        'Remove empty rows and/or colums
        For liIndex As Integer = loDataTable.Rows.Count - 1 To 0 Step -1
          Dim lbEmptyRow As Boolean = True

          For liColIndex As Integer = 1 To loDataTable.Columns.Count - 1
            If Not loDataTable.Rows(liIndex).IsNull(liColIndex) Then
              lbEmptyRow = False
              Exit For
            End If
          Next liColIndex

          If lbEmptyRow Then
            loDataTable.Rows.RemoveAt(liIndex)
          End If

        Next liIndex

        For liIndex As Integer = loDataTable.Columns.Count - 1 To 1 Step -1
          Dim lbEmptyCol As Boolean

          lbEmptyCol = True
          For liRowIndex As Integer = 0 To loDataTable.Rows.Count - 1
            If Not loDataTable.Rows(liRowIndex).IsNull(liIndex) Then
              lbEmptyCol = False
              Exit For
            End If
          Next liRowIndex

          If lbEmptyCol Then
            loDataTable.Columns.RemoveAt(liIndex)
          End If

        Next liIndex

      End If

      Return loDataTable
    End Function

    ''' <summary>
    ''' Builds a fixed seven-row summary, with statistic names in the first column and up to four
    ''' result columns for left and right repeatability and accuracy. Columns whose result is not
    ''' analyzed are removed at the end.
    ''' </summary>
    Public Overloads Shared Function CreateStatsTable(ByVal aoAnalysis As Common.Analyses.PC.Analysis) As DataTable
      Dim loDataTable As DataTable = New DataTable()
      Dim loRows As DataRowCollection

      loDataTable.Locale = Globalization.CultureInfo.CurrentCulture

      loDataTable.Columns.Add(Languages.Strings.Statistic, GetType(String))
      loDataTable.Columns.Add(Languages.Strings.RepeatabilityLeft, GetType(String))
      loDataTable.Columns.Add(Languages.Strings.RepeatabilityRight, GetType(String))
      loDataTable.Columns.Add(Languages.Strings.AccuracyLeft, GetType(String))
      loDataTable.Columns.Add(Languages.Strings.AccuracyRight, GetType(String))

      'The table will have 5 columns, the first for the statistic names, the next 2 for left and right repeatability
      '  results and the last 2 for left and right accuracy results.
      'The table will have 7 rows, one for each statistic.
      loRows = loDataTable.Rows
      ' Exactly seven rows are added, and the headings and values below address them by index 0
      ' through 6, so adding a statistic means adding a row here and a matching index in each
      ' block.
      loRows.Add()
      loRows.Add()
      loRows.Add()
      loRows.Add()
      loRows.Add()
      loRows.Add()
      loRows.Add()

      'Set the row headings
      loRows.Item(0).Item(0) = Languages.Strings.PCComparisonCount
      loRows.Item(1).Item(0) = Languages.Strings.PCPercentPassing
      loRows.Item(2).Item(0) = Languages.Strings.Mean
      loRows.Item(3).Item(0) = Languages.Strings.Minimum
      loRows.Item(4).Item(0) = Languages.Strings.Maximum
      loRows.Item(5).Item(0) = Languages.Strings.StandardDeviation
      loRows.Item(6).Item(0) = Languages.Strings.Grade

      'Add data for left repeatability results
      If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue Then
        ' The comparison count is the number of entries in that result's ComparisonStats
        ' dictionary.
        loRows.Item(0).Item(1) = aoAnalysis.ResultsRepeatLeft.ComparisonStats.Count.ToString(System.Globalization.CultureInfo.CurrentCulture)
        loRows.Item(1).Item(1) = aoAnalysis.ResultsRepeatLeft.PercentPassing.ToString
        loRows.Item(2).Item(1) = aoAnalysis.ResultsRepeatLeft.Mean.ToString()
        loRows.Item(3).Item(1) = aoAnalysis.ResultsRepeatLeft.Min.ToString()
        loRows.Item(4).Item(1) = aoAnalysis.ResultsRepeatLeft.Max.ToString()
        loRows.Item(5).Item(1) = aoAnalysis.ResultsRepeatLeft.Deviation.ToString()
        ' The Grade row holds the localized "Passed" or "Failed" text, taken from the result's
        ' Passed flag.
        If aoAnalysis.ResultsRepeatLeft.Passed.GetValue() Then
          loRows.Item(6).Item(1) = Languages.Strings.Passed
        Else
          loRows.Item(6).Item(1) = Languages.Strings.Failed
        End If
      End If

      'Add data for right repeatability results
      If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue Then
        loRows.Item(0).Item(2) = aoAnalysis.ResultsRepeatRight.ComparisonStats.Count.ToString(System.Globalization.CultureInfo.CurrentCulture)
        loRows.Item(1).Item(2) = aoAnalysis.ResultsRepeatRight.PercentPassing.ToString
        loRows.Item(2).Item(2) = aoAnalysis.ResultsRepeatRight.Mean.ToString()
        loRows.Item(3).Item(2) = aoAnalysis.ResultsRepeatRight.Min.ToString()
        loRows.Item(4).Item(2) = aoAnalysis.ResultsRepeatRight.Max.ToString()
        loRows.Item(5).Item(2) = aoAnalysis.ResultsRepeatRight.Deviation.ToString()
        If aoAnalysis.ResultsRepeatRight.Passed.GetValue() Then
          loRows.Item(6).Item(2) = Languages.Strings.Passed
        Else
          loRows.Item(6).Item(2) = Languages.Strings.Failed
        End If
      End If

      'Add data for left accuracy results
      If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue Then
        loRows.Item(0).Item(3) = aoAnalysis.ResultsAccuracyLeft.ComparisonStats.Count.ToString(System.Globalization.CultureInfo.CurrentCulture)
        loRows.Item(1).Item(3) = aoAnalysis.ResultsAccuracyLeft.PercentPassing.ToString
        loRows.Item(2).Item(3) = aoAnalysis.ResultsAccuracyLeft.Mean.ToString()
        loRows.Item(3).Item(3) = aoAnalysis.ResultsAccuracyLeft.Min.ToString()
        loRows.Item(4).Item(3) = aoAnalysis.ResultsAccuracyLeft.Max.ToString()
        loRows.Item(5).Item(3) = aoAnalysis.ResultsAccuracyLeft.Deviation.ToString()
        If aoAnalysis.ResultsAccuracyLeft.Passed.GetValue() Then
          loRows.Item(6).Item(3) = Languages.Strings.Passed
        Else
          loRows.Item(6).Item(3) = Languages.Strings.Failed
        End If
      End If

      'Add data for right accuracy results
      If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue Then
        loRows.Item(0).Item(4) = aoAnalysis.ResultsAccuracyRight.ComparisonStats.Count.ToString(System.Globalization.CultureInfo.CurrentCulture)
        loRows.Item(1).Item(4) = aoAnalysis.ResultsAccuracyRight.PercentPassing.ToString
        loRows.Item(2).Item(4) = aoAnalysis.ResultsAccuracyRight.Mean.ToString()
        loRows.Item(3).Item(4) = aoAnalysis.ResultsAccuracyRight.Min.ToString()
        loRows.Item(4).Item(4) = aoAnalysis.ResultsAccuracyRight.Max.ToString()
        loRows.Item(5).Item(4) = aoAnalysis.ResultsAccuracyRight.Deviation.ToString()
        If aoAnalysis.ResultsAccuracyRight.Passed.GetValue() Then
          loRows.Item(6).Item(4) = Languages.Strings.Passed
        Else
          loRows.Item(6).Item(4) = Languages.Strings.Failed
        End If
      End If
      loRows = Nothing

      'Remove columns with no contents
      If Not aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue() Then
        ' The columns are removed from highest index to lowest, so each RemoveAt still points at
        ' its intended column. Removing index 2 first, for example, would move the accuracy
        ' columns to 2 and 3, and RemoveAt(4) would then fail.
        loDataTable.Columns.RemoveAt(4)
      End If
      If Not aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue() Then
        loDataTable.Columns.RemoveAt(3)
      End If
      If Not aoAnalysis.ResultsRepeatRight.Analyzed.GetValue() Then
        loDataTable.Columns.RemoveAt(2)
      End If
      If Not aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue() Then
        loDataTable.Columns.RemoveAt(1)
      End If

      Return loDataTable
    End Function

    ''' <summary>
    ''' Returns one row per ComparisonStats entry with basis and comparison file names, seven
    ''' numeric statistics and, when abUseAdjustedInterval is set, a tenth AdjustedInterval column.
    ''' </summary>
    Public Shared Function CreateDetailedResults(ByVal aoResult As Common.Analyses.PC.Result, ByVal abUseSingleLineCaptions As Boolean, ByVal abUseAdjustedInterval As Boolean) As DataTable
      Dim loDt As DataTable = New DataTable()
      loDt.Locale = Globalization.CultureInfo.CurrentCulture

      If aoResult.Analyzed.GetValue() Then
        Dim loDataRow As DataRow
        Dim lsAnalysisKey As String
        Dim lsRunNumbers() As String
        Dim lsLineBreak As String

        ' Single-line captions join the label and the unit with a space; otherwise CrLf places the
        ' unit on a second caption line.
        If abUseSingleLineCaptions Then
          lsLineBreak = " "
        Else
          lsLineBreak = ControlChars.CrLf
        End If

        loDt.Columns.Add("BasisFile", GetType(String))
        loDt.Columns(0).Caption = Languages.Strings.Basis

        loDt.Columns.Add("CompFile", GetType(String))
        loDt.Columns(1).Caption = Languages.Strings.Comparison

        Dim loComparisonStat1 As Common.Analyses.PC.ComparisonStats = Nothing

        'Set corr column properties to convert automatically
        Dim kvp As System.Collections.Generic.KeyValuePair(Of String, Common.Analyses.PC.ComparisonStats) = aoResult.ComparisonStats.First
        ' Units and display formats for the numeric columns come from the first dictionary entry,
        ' so every row is shown with that entry's units and formats.
        loComparisonStat1 = kvp.Value
        loDt.Columns.Add("Correlation", GetType(Single))
        ' The caption joins the localized label with the unit's long name in parentheses, using
        ' the separator chosen above.
        loDt.Columns(2).Caption = Languages.Strings.Correlation & lsLineBreak & loComparisonStat1.Correlation.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameParantheses)
        loDt.Columns(2).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loComparisonStat1.Correlation.DisplayFormat)

        'Set ShapeCoef column properties to convert automatically
        loDt.Columns.Add("ShapeCoefficient", GetType(Single))
        loDt.Columns(3).Caption = Languages.Strings.ShapeCoefficient
        loDt.Columns(3).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loComparisonStat1.ShapeCoefficient.DisplayFormat)

        'Set RoughnessCoef column properties to convert automatically
        loDt.Columns.Add("RoughnessCoefficient", GetType(Single))
        loDt.Columns(4).Caption = Languages.Strings.RoughnessCoefficient
        loDt.Columns(4).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loComparisonStat1.RoughnessCoefficient.DisplayFormat)

        'Set Offset column properties to convert automatically
        loDt.Columns.Add("Offset", GetType(Single))
        loDt.Columns(5).Caption = Languages.Strings.Offset & lsLineBreak & loComparisonStat1.OptimalDistanceOffset.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameParantheses)
        loDt.Columns(5).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loComparisonStat1.OptimalDistanceOffset.DisplayFormat)

        'Set BasisIRI column properties to convert automatically
        loDt.Columns.Add("BasisIRI", GetType(Single))
        loDt.Columns(6).Caption = Languages.Strings.BasisIRI & lsLineBreak & loComparisonStat1.BasisIRI.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameParantheses)
        loDt.Columns(6).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loComparisonStat1.BasisIRI.DisplayFormat)

        'Set CompIRI column properties to convert automatically
        loDt.Columns.Add("CompIRI", GetType(Single))
        loDt.Columns(7).Caption = Languages.Strings.ComparisonIRI & lsLineBreak & loComparisonStat1.CandidateIRI.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameParantheses)
        loDt.Columns(7).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loComparisonStat1.CandidateIRI.DisplayFormat)

        'Set IRIPercentDifference column properties to convert automatically
        loDt.Columns.Add("PercentDifference", GetType(Single))
        loDt.Columns(8).Caption = Languages.strings.IRIPercentDifference & lsLineBreak & loComparisonStat1.IRIPercentDifference.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameParantheses)
        loDt.Columns(8).ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loComparisonStat1.IRIPercentDifference.DisplayFormat)

        'If options allow, set AdjustedInterval column to convert automatically
        If abUseAdjustedInterval Then
          Dim loNumberFormatInfo As System.Globalization.NumberFormatInfo = Utils.CreateNumberFormatInfo(2)
          ' The AdjustedInterval column uses the shared format object built here instead of the
          ' statistic's own DisplayFormat.
          Dim loColumn As DataColumn = loDt.Columns.Add("AdjustedInterval", GetType(Single))

          loColumn.Caption = Languages.strings.AdjustedInterval & lsLineBreak & loComparisonStat1.AdjustedInterval.Unit.ToString(LORDATIX.Units.UnitFormat.LongNameParantheses)
          loColumn.ExtendedProperties.Add(Utils.EPND_TYPEFORMAT, loNumberFormatInfo)
        End If
        loComparisonStat1 = Nothing

        '/******************************************************************************************************************/
        '/************** Add values to the datatable.  Loop through each run information and build a row  **************/
        '/******************************************************************************************************************/
        For Each lsAnalysisKey In aoResult.ComparisonStats.Keys
          ' Each key splits at "|" into the basis and candidate keys, which are then used to look
          ' up the two file names in Project.Files.
          lsRunNumbers = lsAnalysisKey.Split(CChar("|"))
          loDataRow = loDt.Rows.Add()
          ' Columns 0 and 1 store file names, not run numbers, even though the split array is
          ' named for run numbers.
          loDataRow(0) = Project.Files.Item(lsRunNumbers(0)).Name
          loDataRow(1) = Project.Files.Item(lsRunNumbers(1)).Name
          loDataRow(2) = aoResult.ComparisonStats.Item(lsAnalysisKey).Correlation.GetValue
          loDataRow(3) = aoResult.ComparisonStats.Item(lsAnalysisKey).ShapeCoefficient.GetValue
          loDataRow(4) = aoResult.ComparisonStats.Item(lsAnalysisKey).RoughnessCoefficient.GetValue
          loDataRow(5) = aoResult.ComparisonStats.Item(lsAnalysisKey).OptimalDistanceOffset.GetValue
          loDataRow(6) = aoResult.ComparisonStats.Item(lsAnalysisKey).BasisIRI.GetValue
          loDataRow(7) = aoResult.ComparisonStats.Item(lsAnalysisKey).CandidateIRI.GetValue
          loDataRow(8) = aoResult.ComparisonStats.Item(lsAnalysisKey).IRIPercentDifference.GetValue
          ' Column 9 exists only when abUseAdjustedInterval is set, so this check has to match the
          ' one that added the column.
          If abUseAdjustedInterval Then
            loDataRow(9) = aoResult.ComparisonStats.Item(lsAnalysisKey).AdjustedInterval.GetValue
          End If
        Next 'aoResult.ComparisonStats.Keys (aoDt loop - analysis result values)
      End If

      Return loDt
    End Function

  End Class
End Namespace
