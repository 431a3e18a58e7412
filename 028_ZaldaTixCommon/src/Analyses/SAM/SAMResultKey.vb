' Identifies one stored result by its result type, item number and whether it comes after
' grinding, with optional data-file and profile key strings carried along.
Namespace Analyses.SAM

   Public Structure SAMResultKey
      Implements IEquatable(Of SAMResultKey)

      Public ReadOnly Property DataFileKey As String
      Public ReadOnly Property ProfileKey As String
      Public ReadOnly Property ItemType As eSAMResultType
      Public ReadOnly Property ItemNumber As eSAMResultItemNumber
      Public ReadOnly Property AfterGrinding As Boolean

      ''' <summary>
      ''' Short form used for lookups. The file and profile keys default to empty strings, which
      ''' still matches stored keys because equality ignores them.
      ''' </summary>
      Friend Sub New(aiType As eSAMResultType, aiItemNumber As eSAMResultItemNumber, abAfterGrinding As Boolean)
         Me.New(aiType, aiItemNumber, abAfterGrinding, "", "")
      End Sub

      Friend Sub New(aiType As eSAMResultType, aiItemNumber As eSAMResultItemNumber, abAfterGrinding As Boolean,
                     aDataFileKey As String, aProfileKey As String)
         _ItemType = aiType
         _ItemNumber = aiItemNumber
         _AfterGrinding = abAfterGrinding
         _DataFileKey = aDataFileKey
         _ProfileKey = aProfileKey
      End Sub

      ''' <summary>
      ''' Equality uses only ItemType, ItemNumber and AfterGrinding. Two keys that differ only in
      ''' DataFileKey or ProfileKey are equal and occupy the same dictionary slot.
      ''' </summary>
      Public Overloads Function Equals(other As SAMResultKey) As Boolean Implements IEquatable(Of SAMResultKey).Equals
         Return ItemType = other.ItemType AndAlso
                ItemNumber = other.ItemNumber AndAlso
                AfterGrinding = other.AfterGrinding
      End Function

      Public Overrides Function Equals(obj As Object) As Boolean
         Return TypeOf obj Is SAMResultKey AndAlso CType(Me, IEquatable(Of SAMResultKey)).Equals(DirectCast(obj, SAMResultKey))
      End Function

      Public Overrides Function GetHashCode() As Integer
         ' Hashes the same three fields that Equals compares, so equal keys always hash alike.
         Return Tuple.Create(ItemType, ItemNumber, AfterGrinding).GetHashCode()
      End Function

      Public Shared Operator =(left As SAMResultKey, right As SAMResultKey) As Boolean
         Return left.Equals(right)
      End Operator

      Public Shared Operator <>(left As SAMResultKey, right As SAMResultKey) As Boolean
         Return Not (left = right)
      End Operator

   End Structure

End Namespace
