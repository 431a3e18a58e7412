' Dictionary of analysis results keyed by SAMResultKey, with lookups by result type, item number
' and after-grinding flag. The typed accessors build a key, fetch the stored object and cast it to
' the expected result class, returning Nothing when it is absent or of another type.
' GetComparisons copies out all entries of one type, optionally narrowed to one item number.
' ClearAfterGrinding drops every after-grinding entry and leaves the rest.
Imports System.Collections.Generic
Imports System.Linq

Namespace Analyses.SAM

   Public NotInheritable Class SAMResults
      Inherits Dictionary(Of SAMResultKey, TGClass)

      Public Sub New()

      End Sub

      Public Overloads Function ContainsKey(aiType As eSAMResultType, aiChannel As eSAMResultItemNumber, abAfterGrinding As Boolean) As Boolean
         ' Scans every key instead of hashing, but matches the same three fields that the key's
         ' Equals uses, so it agrees with TryGetValue.
         Return Keys.Any(Function(item) item.AfterGrinding = abAfterGrinding AndAlso item.ItemNumber = aiChannel AndAlso item.ItemType = aiType)
      End Function

      Public Overloads Function TryGetValue(aiType As eSAMResultType, aiChannel As eSAMResultItemNumber, abAfterGrinding As Boolean, ByRef aoResult As TGClass) As Boolean
         ' The key built here has empty file and profile keys. The lookup still finds the stored
         ' entry because those strings take no part in equality.
         Dim roResultKey As SAMResultKey = New SAMResultKey(aiType, aiChannel, abAfterGrinding)
         Return MyBase.TryGetValue(roResultKey, aoResult)
      End Function

      Friend Sub ClearAfterGrinding()
         ' Keys are copied into an array first because removing entries while enumerating Keys
         ' would throw. An empty dictionary gives Keys.Count - 1 = -1, which declares an empty
         ' array, so the loop does nothing.
         Dim roKeys(Keys.Count - 1) As SAMResultKey
         Keys.CopyTo(roKeys, 0)

         For Each oKey In roKeys
            ' Example: with keys (Profilograph, item, False), (Profilograph, item, True) and
            ' (FixedInterval, item, True), only the first one remains.
            If oKey.AfterGrinding = True Then Remove(oKey)
         Next
      End Sub

      Default Public Overloads ReadOnly Property Item(aiType As eSAMResultType, aiChannel As eSAMResultItemNumber, abAfterGrinding As Boolean) As TGClass
         Get
            Dim oResult As TGClass = Nothing
            If Not TryGetValue(aiType, aiChannel, abAfterGrinding, oResult) Then
               oResult = Nothing
            End If
            Return oResult
         End Get
      End Property

      Public ReadOnly Property Profilograph(aiItemNumber As eSAMResultItemNumber, abAfterGrinding As Boolean) As Analyses.PG.Result
         Get
            ' TryCast yields Nothing both when nothing is stored under the key and when the stored
            ' object is not a PG.Result.
            Return TryCast(Item(eSAMResultType.Profilograph, aiItemNumber, abAfterGrinding), Analyses.PG.Result)
         End Get
      End Property

      Public ReadOnly Property Profile(aiItemNumber As eSAMResultItemNumber, abAfterGrinding As Boolean) As WavelengthFilterResults
         Get
            Return TryCast(Item(eSAMResultType.FilteredProfile, aiItemNumber, abAfterGrinding), WavelengthFilterResults)
         End Get
      End Property

      Public ReadOnly Property RQContinuous(aiItemNumber As eSAMResultItemNumber, abAfterGrinding As Boolean, aiContinuousType As eContinuousType) As RQ.ResultsContinuous
         Get
            ' Only the short and long continuous kinds map to a stored result type; any other
            ' eContinuousType returns Nothing.
            If aiContinuousType = eContinuousType.ShortContinuous Then
               Return TryCast(Item(eSAMResultType.ContinuousShort, aiItemNumber, abAfterGrinding), RQ.ResultsContinuous)
            ElseIf aiContinuousType = eContinuousType.LongContinuous Then
               Return TryCast(Item(eSAMResultType.ContinuousLong, aiItemNumber, abAfterGrinding), RQ.ResultsContinuous)
            End If
            Return Nothing
         End Get
      End Property

      Public ReadOnly Property RQFixed(aiItemNumber As eSAMResultItemNumber, abAfterGrinding As Boolean) As RQ.ResultsFixed
         Get
            Return TryCast(Item(eSAMResultType.FixedInterval, aiItemNumber, abAfterGrinding), RQ.ResultsFixed)
         End Get
      End Property

      Public ReadOnly Property Straightedge(aiItemNumber As eSAMResultItemNumber, abAfterGrinding As Boolean) As Analyses.RSE.Result
         Get
            Return TryCast(Item(eSAMResultType.RollingStraightedge, aiItemNumber, abAfterGrinding), Analyses.RSE.Result)
         End Get
      End Property

      ' Get the results with the given ComparisonType.
      Public Function GetComparisons(aComparisonType As eSAMResultType) As IReadOnlyDictionary(Of SAMResultKey, TGClass)
         ' Fills a new dictionary, so later additions or removals here do not change what the
         ' caller received.
         Dim oResults As New Dictionary(Of SAMResultKey, TGClass)

         For Each oKey In Me.Where(Function(item) item.Key.ItemType = aComparisonType)
            oResults.Add(oKey.Key, oKey.Value)
         Next

         Return oResults
      End Function

      ' Get the results with the given ComparisonType and ItemNumber.
      Public Function GetComparisons(aComparisonType As eSAMResultType, aItemNumber As eSAMResultItemNumber) As IReadOnlyDictionary(Of SAMResultKey, TGClass)
         Dim oResults As New Dictionary(Of SAMResultKey, TGClass)

         For Each oKey In Me. _
                Where(Function(item) item.Key.ItemType = aComparisonType AndAlso
                                     item.Key.ItemNumber = aItemNumber)
            ' Add cannot meet a duplicate, because the source keys are already unique under the
            ' same equality.
            oResults.Add(oKey.Key, oKey.Value)
         Next

         Return oResults
      End Function

   End Class

End Namespace
