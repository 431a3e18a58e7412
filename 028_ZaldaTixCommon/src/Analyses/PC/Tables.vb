' Builds DataTable views of a PC analysis's results: a listing of the selected profiles, per-run
' accuracy correlations against a reference profile, run-by-run correlation and offset matrices, a
' summary of statistics per result set, and a detail list of every comparison. Each method is a
' shared function that reads an Analysis, or an Analysis and a Result, and returns a new table
' whose locale is the current culture. Several of them return a table with no columns when the
' result they read is not analyzed. Comparison results are found in ComparisonStats under keys
' that join two identifiers with "|", basis first. Numeric columns carry a format object in
' ExtendedProperties under key 0.
Imports System.Data
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports LORDATIX
Imports LORDATIX.Profiles
Imports LORDATIX.Properties
Imports ZaldaTix.Common.My.Resources

Namespace Analyses.PC
  ''' <summary>
  ''' Class responsible for creating <see cref="DataTable"/> instances holding
  ''' results for a PC analysis in suitable form.
  ''' </summary>
  Public NotInheritable Class Tables
    ''' <summary>
    ''' The private constructor prevents instances; every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Lists one row per selected profile, in the order SelectedProfiles enumerates them, with file
    ''' name, channels present, reference flag, run number and sample interval, all as text.
    ''' </summary>
    Public Shared Function CreateSelectionTable(ByVal aoAnalysis As IAnalysis) As DataTable
      Dim lo_table As New DataTable
      Dim lo_row As DataRow
      lo_table.Locale = CultureInfo.CurrentCulture
      lo_table.Columns.Add(Strings.File, GetType(String))
      lo_table.Columns.Add(Strings.Profiles, GetType(String))
      lo_table.Columns.Add(Strings.Basis, GetType(String))
      lo_table.Columns.Add(Strings.Run, GetType(String))
      lo_table.Columns.Add(Strings.SampleInterval, GetType(String))
      Dim loExSel As ExpandedSelection
      For Each lo_profile As SelectedProfile In aoAnalysis.SelectedProfiles
        ' Expanding against the analysis's read-only files gives the file the profile refers to;
        ' its channels and sample interval come from that file.
        loExSel = lo_profile.Expand(aoAnalysis.FilesReadOnly)
        lo_row = lo_table.Rows.Add
        lo_row(0) = loExSel.File.Name
        ' Yields "Left, Right" when both channels exist, a single name when one exists, and leaves
        ' the cell DBNull when the file has neither.
        If loExSel.File.Profiles.Contains(eChannelType.Left) Then
          If loExSel.File.Profiles.Contains(eChannelType.Right) Then
            lo_row(1) = Strings.Left & ", " & Strings.Right
          Else
            lo_row(1) = Strings.Left
          End If
        ElseIf loExSel.File.Profiles.Contains(eChannelType.Right) Then
          lo_row(1) = Strings.Right
        End If
        lo_row(2) = lo_profile.IsReference.ToString
        lo_row(3) = lo_profile.RunNumber.ToString
        ' The interval is written in millimetres for metric analyses and in inches otherwise,
        ' using the unit-aware ToString of the sample interval property.
        If aoAnalysis.UsingMetric Then
          lo_row(4) = loExSel.File.SampleInterval.ToString(eUnit.Millimeter)
        Else
          lo_row(4) = loExSel.File.SampleInterval.ToString(eUnit.Inch)
        End If
      Next
      Return lo_table
    End Function

    ''' <summary>
    ''' Gives one row per run number with a correlation column for each analyzed channel, each value
    ''' taken from the comparison between that channel's reference profile and the run's profile.
    ''' Returns a table with no columns when the analysis is not analyzed.
    ''' </summary>
    Public Shared Function CreateAccuracyTable(ByVal aoAnalysis As Analysis) As DataTable
      Dim lo_table As New DataTable
      Dim lsBaseIdLeft As String
      Dim lsBaseIdRight As String
      Dim lsThisId As String
      Dim lnThisRun As Integer
      Dim lanRuns() As Integer

      ' One format object with two decimal places is shared by both correlation columns.
      Dim loFormatInfo As NumberFormatInfo = CreateNumberFormatInfo()
      loFormatInfo.NumberDecimalDigits = 2
      Dim lnRow As Integer

      lo_table.Locale = System.Globalization.CultureInfo.CurrentCulture
      If aoAnalysis.Analyzed Then
        ' Row order follows RunNumbers, and the Left and Right loops below walk the same array
        ' with a separate counter, so row n always belongs to lanRuns(n).
        lanRuns = aoAnalysis.SelectedProfiles.RunNumbers()

        'first add the run number column
        lo_table.Columns.Add(Strings.Run, GetType(Integer)) '0
        For Each lnThisRun In lanRuns
          lo_table.Rows.Add()(0) = lnThisRun
        Next

        'Left profile results
        If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue Then
          'determine the file key in the base profile to use in locating
          'results in the results collection
          For Each lo_profile As SelectedProfile In aoAnalysis.SelectedProfiles
            ' The first reference profile whose file has a Left channel is the basis; its FileKey
            ' plus "|" forms the prefix of every lookup key below.
            If lo_profile.IsReference.GetValue Then
              If lo_profile.Expand(aoAnalysis.FilesReadOnly).File.Profiles.
                  Contains(eChannelType.Left) Then
                lsBaseIdLeft = lo_profile.FileKey.GetValue & "|"
                Exit For
              End If
            End If
          Next
          'add column for the correlation
          lo_table.Columns.Add(Strings.Left, GetType(Single))  '1
          ' The Left column is always index 1 here because it is the first column added after Run.
          lo_table.Columns.Item(1).ExtendedProperties.Add(0, loFormatInfo)
          'add the correlation for each run number
          lnRow = 0
          For Each lnThisRun In lanRuns
            ' The lookup key is basis FileKey, "|", then the FileKey of the profile with this run
            ' number. Accuracy keys use FileKey, whereas the matrix tables below use the profile
            ' Key.
            lo_table.Rows(lnRow)(1) = aoAnalysis.ResultsAccuracyLeft.ComparisonStats.
                Item(lsBaseIdLeft & aoAnalysis.SelectedProfiles.
                ItemByRunNumber(lnThisRun).FileKey.GetValue).Correlation.GetValue
            lnRow += 1
          Next
        End If

        'Right profile results
        If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue Then
          'determine the file key in the base profile to use in locating
          'results in the results collection
          For Each lo_profile As SelectedProfile In aoAnalysis.SelectedProfiles
            ' Same search as for Left, but for the first reference profile whose file has a Right
            ' channel.
            If lo_profile.IsReference.GetValue Then
              If lo_profile.Expand(aoAnalysis.FilesReadOnly).File.Profiles.
                  Contains(eChannelType.Right) Then
                lsBaseIdRight = lo_profile.FileKey.GetValue & "|"
                Exit For
              End If
            End If
          Next
          'add column for the correlation
          lo_table.Columns.Add(Strings.Right,  '2
                           GetType(Single))
          ' Columns.Count - 1 is used because the Right column sits at index 2 when Left was added
          ' and at index 1 when it was not; for example, with only Right analyzed the table is
          ' Run, Right and the values go to index 1.
          lo_table.Columns.Item(lo_table.Columns.Count - 1).ExtendedProperties.Add _
              (0, loFormatInfo)
          'add the correlation for each run number
          lnRow = 0
          For Each lnThisRun In lanRuns
            lo_table.Rows(lnRow)(lo_table.Columns.Count - 1) = aoAnalysis.
                ResultsAccuracyRight.ComparisonStats.
                Item(lsBaseIdRight & aoAnalysis.SelectedProfiles.
                ItemByRunNumber(lnThisRun).FileKey.GetValue).Correlation.GetValue
            lnRow += 1
          Next
        End If
      End If
      Return lo_table
    End Function

    ''' <summary>
    ''' Builds an upper-triangular matrix of correlations between runs: rows are every run but the
    ''' last, columns are every run but the first, and cell (row i, column j) holds the correlation
    ''' for the pair of runs i and j with j later in RunNumbers order. Empty rows and columns are
    ''' then dropped.
    ''' </summary>
    Public Shared Function CreateCorrelationTable(
                              ByVal aoAnalysis As Analysis,
                              ByVal aoResult As Result) _
                              As DataTable
      Dim lo_thistable As New DataTable
      Dim lo_thisprofile As SelectedProfile
      Dim lanRuns() As Integer = Nothing
      Dim lo_formatinfo As NumberFormatInfo = CreateNumberFormatInfo()
      lo_formatinfo.NumberDecimalDigits = 2
      Dim lo_row As DataRow
      Dim lnIndex As Integer
      Dim lnIndex2 As Integer
      Dim lsKey As String
      Dim loResults As Dictionary(Of String, ComparisonStats)

      lo_thistable.Locale = System.Globalization.CultureInfo.CurrentCulture
      ' Guards against a missing Analyzed property as well as a false one; otherwise the table has
      ' no columns.
      If aoResult.Analyzed IsNot Nothing AndAlso aoResult.Analyzed.GetValue Then
        lanRuns = aoAnalysis.SelectedProfiles.RunNumbers

        'Set the column names
        lo_thistable.Columns.Add(Strings.Run, GetType(Integer)) '0
        ' Column lnIndex is named after lanRuns(lnIndex), so a column's index equals the index of
        ' its run in lanRuns; the row loop below relies on this. With runs {1, 2, 3} the columns
        ' are Run, "2", "3".
        For lnIndex = 1 To lanRuns.Length - 1
          lo_thistable.Columns.Add(
            lanRuns(lnIndex).ToString(CultureInfo.CurrentCulture),
            GetType(Single))
          lo_thistable.Columns(lnIndex).ExtendedProperties.Add(0, lo_formatinfo)
        Next

        'Add the rows
        For lnIndex = 0 To lanRuns.Length - 2
          lo_thisprofile = aoAnalysis.SelectedProfiles.ItemByRunNumber(lanRuns(lnIndex))
          lo_row = lo_thistable.Rows.Add
          lo_row(0) = lanRuns(lnIndex)
          For lnIndex2 = lnIndex + 1 To lanRuns.Length - 1
            ' Only the key with the earlier run's profile Key first is looked up; a pair with no
            ' entry leaves the cell DBNull.
            lsKey = lo_thisprofile.Key & "|" &
                    aoAnalysis.SelectedProfiles.ItemByRunNumber(lanRuns(lnIndex2)).Key
            loResults = aoResult.ComparisonStats
            If loResults IsNot Nothing Then
              If loResults.ContainsKey(lsKey) Then
                ' The correlation is converted to Single to match the column type.
                lo_row(lnIndex2) = CSng(loResults.Item(lsKey).Correlation.GetValue)
              End If
            End If
          Next
        Next
        'Remove rows that have no comparisons
        For lnIndex = lo_thistable.Rows.Count - 1 To 0 Step -1
          Dim lbDelete As Boolean = False
          For lnIndex2 = 1 To lo_thistable.Columns.Count - 1
            If Not lo_thistable.Rows(lnIndex).IsNull(lnIndex2) Then
              ' Here True means a value was found and the row is kept.
              lbDelete = True
              Exit For
            End If
          Next
          If Not lbDelete Then lo_thistable.Rows.RemoveAt(lnIndex)
        Next

        'Remove columns that have no comparisons
        For lnIndex = lo_thistable.Columns.Count - 1 To 1 Step -1
          Dim lbDelete As Boolean = False
          For lnIndex2 = 0 To lo_thistable.Rows.Count - 1
            If Not lo_thistable.Rows(lnIndex2).IsNull(lnIndex) Then
              lbDelete = True
              Exit For
            End If
          Next
          If Not lbDelete Then lo_thistable.Columns.RemoveAt(lnIndex)
        Next
      End If
      Return lo_thistable
    End Function

    ''' <summary>
    ''' Same triangular layout and pruning as CreateCorrelationTable, but each cell holds the
    ''' optimal distance offset for the pair of runs.
    ''' </summary>
    Public Shared Function CreateOffsetsTable(
                              ByVal aoAnalysis As Analysis,
                              ByVal aoResult As Result) _
                              As DataTable
      Dim lo_thistable As New DataTable
      Dim lanRuns() As Integer = Nothing
      lo_thistable.Locale = System.Globalization.CultureInfo.CurrentCulture
      If aoResult.Analyzed.GetValue Then
        lanRuns = aoAnalysis.SelectedProfiles.RunNumbers
        Dim lo_row As System.Data.DataRow
        Dim lnIndex As Integer
        Dim lnIndex2 As Integer
        Dim lsKey As String
        Dim lnCol As Integer
        Dim lo_thisprofile As SelectedProfile
        Dim loResults As Dictionary(Of String, ComparisonStats)

        'Set the column names
        lo_thistable.Columns.Add(Strings.Run, GetType(Integer)) '0
        For lnIndex = 1 To lanRuns.Length - 1
          lo_thistable.Columns.Add(
            lanRuns(lnIndex).ToString(CultureInfo.CurrentCulture),
            GetType(Single))
          ' Every column uses the display format of the offset in the first ComparisonStats entry,
          ' so the collection must be non-empty when there are at least two runs, as First throws
          ' on an empty sequence.
          lo_thistable.Columns(lnIndex).ExtendedProperties.
              Add(0, _
                  CType(aoResult.ComparisonStats.First.Value.
                  OptimalDistanceOffset, Properties.IPropertyNumeric).DisplayFormat)
        Next

        'Add the rows
        For lnIndex = 0 To lanRuns.Length - 2
          lo_thisprofile = aoAnalysis.SelectedProfiles.ItemByRunNumber(lanRuns(lnIndex))
          lo_row = lo_thistable.Rows.Add
          lo_row(0) = lanRuns(lnIndex)
          For lnIndex2 = lnIndex + 1 To lanRuns.Length - 1
            lsKey = lo_thisprofile.Key & "|" &
                    aoAnalysis.SelectedProfiles.ItemByRunNumber(lanRuns(lnIndex2)).Key
            loResults = aoResult.ComparisonStats
            If loResults IsNot Nothing Then
              If loResults.ContainsKey(lsKey) Then
                lnCol = lnIndex2
                ' The offset value is stored as returned by GetValue into a Single column.
                lo_row(lnCol) = loResults.Item(lsKey).OptimalDistanceOffset.GetValue
              End If
            End If
          Next
        Next
        'Remove rows that have no comparisons
        For lnIndex = lo_thistable.Rows.Count - 1 To 0 Step -1
          ' In this method True means delete: the flag is cleared as soon as any comparison cell
          ' in the row holds a value.
          Dim lbDelete As Boolean = True

          For lnIndex2 = 1 To lo_thistable.Columns.Count - 1
            If Not lo_thistable.Rows(lnIndex).IsNull(lnIndex2) Then
              lbDelete = False
              Exit For
            End If
          Next
          If lbDelete Then lo_thistable.Rows.RemoveAt(lnIndex)
        Next

        'Remove columns that have no comparisons
        For lnIndex = lo_thistable.Columns.Count - 1 To 1 Step -1
          Dim lbDelete As Boolean = True
          For lnIndex2 = 0 To lo_thistable.Rows.Count - 1
            If Not lo_thistable.Rows(lnIndex2).IsNull(lnIndex) Then
              lbDelete = False
              Exit For
            End If
          Next
          If lbDelete Then lo_thistable.Columns.RemoveAt(lnIndex)
        Next
      End If
      Return lo_thistable
    End Function

    ''' <summary>
    ''' Builds a fixed seven-row summary, one column per result set, filling only the columns whose
    ''' result set is analyzed and then removing the rest.
    ''' </summary>
    Public Shared Function CreateStatsTable(
                              ByVal aoAnalysis As Analysis) _
                              As DataTable
      Dim lo_table As New DataTable
      lo_table.Locale = System.Globalization.CultureInfo.CurrentCulture
      lo_table.Columns.Add(Strings.Statistic, GetType(String))
      lo_table.Columns.Add(Strings.RepeatabilityLeft, GetType(String))
      lo_table.Columns.Add(Strings.RepeatabilityRight, GetType(String))
      lo_table.Columns.Add(Strings.AccuracyLeft, GetType(String))
      lo_table.Columns.Add(Strings.AccuracyRight, GetType(String))

      Dim loRows As DataRowCollection = lo_table.Rows
      ' Seven rows are added first so they can be addressed by index: 0 count, 1 percent passing,
      ' 2 mean, 3 minimum, 4 maximum, 5 standard deviation, 6 grade.
      loRows.Add()
      loRows.Add()
      loRows.Add()
      loRows.Add()
      loRows.Add()
      loRows.Add()
      loRows.Add()
      loRows.Item(0).Item(0) = Strings.PCComparisonCount
      loRows.Item(1).Item(0) = Strings.PCPercentPassing
      loRows.Item(2).Item(0) = Strings.Mean
      loRows.Item(3).Item(0) = Strings.Minimum
      loRows.Item(4).Item(0) = Strings.Maximum
      loRows.Item(5).Item(0) = Strings.StandardDeviation
      loRows.Item(6).Item(0) = Strings.Grade

      ' Column 1 is Repeatability Left, 2 Repeatability Right, 3 Accuracy Left, 4 Accuracy Right;
      ' each block writes its column only, and these indexes hold only while no column has been
      ' removed.
      If aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue Then
        ' The comparison count is formatted with the current culture; the other statistics use
        ' their own ToString.
        loRows.Item(0).Item(1) =
          aoAnalysis.ResultsRepeatLeft.ComparisonStats.Count.ToString(CultureInfo.CurrentCulture)
        loRows.Item(1).Item(1) = aoAnalysis.ResultsRepeatLeft.PercentPassing.ToString
        loRows.Item(2).Item(1) = aoAnalysis.ResultsRepeatLeft.Mean.ToString
        loRows.Item(3).Item(1) = aoAnalysis.ResultsRepeatLeft.Min.ToString
        loRows.Item(4).Item(1) = aoAnalysis.ResultsRepeatLeft.Max.ToString
        loRows.Item(5).Item(1) = aoAnalysis.ResultsRepeatLeft.Deviation.ToString
        ' The grade row holds the localized Passed or Failed text.
        If aoAnalysis.ResultsRepeatLeft.Passed.GetValue Then
          loRows.Item(6).Item(1) = Strings.Passed
        Else
          loRows.Item(6).Item(1) = Strings.Failed
        End If
      End If
      If aoAnalysis.ResultsRepeatRight.Analyzed.GetValue Then
        loRows.Item(0).Item(2) =
          aoAnalysis.ResultsRepeatRight.ComparisonStats.Count.ToString(CultureInfo.CurrentCulture)
        loRows.Item(1).Item(2) = aoAnalysis.ResultsRepeatRight.PercentPassing.ToString
        loRows.Item(2).Item(2) = aoAnalysis.ResultsRepeatRight.Mean.ToString
        loRows.Item(3).Item(2) = aoAnalysis.ResultsRepeatRight.Min.ToString
        loRows.Item(4).Item(2) = aoAnalysis.ResultsRepeatRight.Max.ToString
        loRows.Item(5).Item(2) = aoAnalysis.ResultsRepeatRight.Deviation.ToString
        If aoAnalysis.ResultsRepeatRight.Passed.GetValue Then
          loRows.Item(6).Item(2) = Strings.Passed
        Else
          loRows.Item(6).Item(2) = Strings.Failed
        End If
      End If
      If aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue Then
        loRows.Item(0).Item(3) =
          aoAnalysis.ResultsAccuracyLeft.ComparisonStats.Count.ToString(CultureInfo.CurrentCulture)
        loRows.Item(1).Item(3) = aoAnalysis.ResultsAccuracyLeft.PercentPassing.ToString
        loRows.Item(2).Item(3) = aoAnalysis.ResultsAccuracyLeft.Mean.ToString
        loRows.Item(3).Item(3) = aoAnalysis.ResultsAccuracyLeft.Min.ToString
        loRows.Item(4).Item(3) = aoAnalysis.ResultsAccuracyLeft.Max.ToString
        loRows.Item(5).Item(3) = aoAnalysis.ResultsAccuracyLeft.Deviation.ToString
        If aoAnalysis.ResultsAccuracyLeft.Passed.GetValue Then
          loRows.Item(6).Item(3) = Strings.Passed
        Else
          loRows.Item(6).Item(3) = Strings.Failed
        End If
      End If
      If aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue Then
        loRows.Item(0).Item(4) =
          aoAnalysis.ResultsAccuracyRight.ComparisonStats.Count.ToString(CultureInfo.CurrentCulture)
        loRows.Item(1).Item(4) = aoAnalysis.ResultsAccuracyRight.PercentPassing.ToString
        loRows.Item(2).Item(4) = aoAnalysis.ResultsAccuracyRight.Mean.ToString
        loRows.Item(3).Item(4) = aoAnalysis.ResultsAccuracyRight.Min.ToString
        loRows.Item(4).Item(4) = aoAnalysis.ResultsAccuracyRight.Max.ToString
        loRows.Item(5).Item(4) = aoAnalysis.ResultsAccuracyRight.Deviation.ToString
        If aoAnalysis.ResultsAccuracyRight.Passed.GetValue Then
          loRows.Item(6).Item(4) = Strings.Passed
        Else
          loRows.Item(6).Item(4) = Strings.Failed
        End If
      End If
      loRows = Nothing

      'Remove unanalyzed results
      If Not aoAnalysis.ResultsAccuracyRight.Analyzed.GetValue Then
        lo_table.Columns.RemoveAt(4)
      End If
      If Not aoAnalysis.ResultsAccuracyLeft.Analyzed.GetValue Then
        lo_table.Columns.RemoveAt(3)
      End If
      If Not aoAnalysis.ResultsRepeatRight.Analyzed.GetValue Then
        lo_table.Columns.RemoveAt(2)
      End If
      If Not aoAnalysis.ResultsRepeatLeft.Analyzed.GetValue Then
        lo_table.Columns.RemoveAt(1)
      End If
      Return lo_table
    End Function

    ''' <summary>
    ''' Lists every comparison in the result with basis and candidate file names and nine measured
    ''' values. Column names come from eDataColumnId, and the display text is set separately as
    ''' Caption. Returns a table with no columns when the result is not analyzed.
    ''' </summary>
    Public Shared Function CreateDetailedResults(
                              ByVal aoResult As Result,
                              ByVal abUseSingleLineCaptions As Boolean) _
                              As DataTable
      Dim lo_table As New DataTable
      lo_table.Locale = System.Globalization.CultureInfo.CurrentCulture
      Dim lsFieldSeparator As String

      If aoResult.Analyzed.GetValue Then
        ' Captions that carry a unit join name and unit either on one line with a separator
        ' between spaces or on two lines with CrLf.
        If abUseSingleLineCaptions Then
          lsFieldSeparator = " " & ChrW(9135) & " "
        Else
          lsFieldSeparator = ControlChars.CrLf
        End If
        lo_table.Columns.Add(eDataColumnId.Basis, GetType(String))
        lo_table.Columns(0).Caption = Strings.Basis
        lo_table.Columns.Add(eDataColumnId.Candidate, GetType(String))
        lo_table.Columns(1).Caption = Strings.Comparison
        ' Units and display formats for all columns are taken from the first comparison, so every
        ' entry is treated as sharing them. First throws if ComparisonStats is empty.
        Dim loPair As KeyValuePair(Of String, ComparisonStats) =
          aoResult.ComparisonStats.First
        Dim loData As ComparisonStats = loPair.Value

        ' Each numeric column's caption, format and later row value use the same index 2 to 8, so
        ' adding or reordering a column means changing all three together.
        lo_table.Columns.Add(eDataColumnId.Correlation, GetType(Single))
        lo_table.Columns(2).Caption = Strings.Correlation & lsFieldSeparator &
          CType(loData.Correlation, Properties.IPropertyNumeric).Unit.ToString(
          eUnitFormat.Abbreviation)
        lo_table.Columns(2).ExtendedProperties.
          Add(0, CType(loData.Correlation, Properties.IPropertyNumeric).DisplayFormat)

        lo_table.Columns.Add(eDataColumnId.ShapeCoefficient, GetType(Single))
        lo_table.Columns(3).Caption = Strings.ShapeCoefficient
        lo_table.Columns(3).ExtendedProperties.
          Add(0, CType(loData.ShapeCoefficient, Properties.IPropertyNumeric).DisplayFormat)

        lo_table.Columns.Add(eDataColumnId.RoughnessCoefficient, GetType(Single))
        lo_table.Columns(4).Caption = Strings.RoughnessCoefficient
        lo_table.Columns(4).ExtendedProperties.
          Add(0, CType(loData.RoughnessCoefficient, Properties.IPropertyNumeric).
          DisplayFormat)

        lo_table.Columns.Add(eDataColumnId.Offset, GetType(Single))
        lo_table.Columns(5).Caption = Strings.Offset & lsFieldSeparator &
          CType(loData.OptimalDistanceOffset, Properties.IPropertyNumeric).Unit.
          ToString(eUnitFormat.Abbreviation)
        lo_table.Columns(5).ExtendedProperties.Add _
            (0, CType(loData.OptimalDistanceOffset, Properties.IPropertyNumeric).
            DisplayFormat)

        lo_table.Columns.Add(eDataColumnId.BasisIRI, GetType(Single))
        lo_table.Columns(6).Caption = Strings.BasisIRI & lsFieldSeparator &
          CType(loData.BasisIRI, Properties.IPropertyNumeric).Unit.ToString(
          eUnitFormat.Abbreviation)
        lo_table.Columns(6).ExtendedProperties.
          Add(0, CType(loData.BasisIRI, Properties.IPropertyNumeric).DisplayFormat)

        lo_table.Columns.Add(eDataColumnId.CandidateIRI, GetType(Single))
        lo_table.Columns(7).Caption = Strings.ComparisonIRI & lsFieldSeparator &
          CType(loData.CandidateIRI, Properties.IPropertyNumeric).Unit.ToString(
          eUnitFormat.Abbreviation)
        lo_table.Columns(7).ExtendedProperties.
          Add(0, CType(loData.CandidateIRI, Properties.IPropertyNumeric).DisplayFormat)


        lo_table.Columns.Add(eDataColumnId.IRIDiff, GetType(Single))
        lo_table.Columns(8).Caption = Strings.IRIPercentDifference & lsFieldSeparator &
          CType(loData.IRIPercentDifference, Properties.IPropertyNumeric).Unit.
          ToString(eUnitFormat.Abbreviation)
        lo_table.Columns(8).ExtendedProperties.
          Add(0, CType(loData.IRIPercentDifference, Properties.IPropertyNumeric).
          DisplayFormat)

        loData = Nothing
        Dim lanDetails() As String

        For Each lsKey As String In aoResult.ComparisonStats.Keys
          ' The key holds two file keys separated by "|", basis first then candidate; each is
          ' looked up in the project's files to get the displayed name.
          lanDetails = lsKey.Split("|"c)
          Dim lo_row As DataRow = lo_table.Rows.Add
          lo_row(0) = Application.Project.Files(lanDetails(0)).Name
          lo_row(1) = Application.Project.Files(lanDetails(1)).Name
          ' Values are written in the same order as the columns were added above.
          lo_row(2) = aoResult.ComparisonStats.Item(lsKey).Correlation.GetValue
          lo_row(3) = aoResult.ComparisonStats.Item(lsKey).ShapeCoefficient.GetValue
          lo_row(4) = aoResult.ComparisonStats.Item(lsKey).RoughnessCoefficient.GetValue
          lo_row(5) = aoResult.ComparisonStats.Item(lsKey).OptimalDistanceOffset.GetValue
          lo_row(6) = aoResult.ComparisonStats.Item(lsKey).BasisIRI.GetValue
          lo_row(7) = aoResult.ComparisonStats.Item(lsKey).CandidateIRI.GetValue
          lo_row(8) = aoResult.ComparisonStats.Item(lsKey).IRIPercentDifference.GetValue
        Next
      End If
      Return lo_table
    End Function

  End Class
End Namespace
