' Keeps a growable in-memory array of strings whose count is tracked in the base Length. Each
' mutation raises the array change notification, with -1 for whole-array changes or the slot index
' for a single value. Disk mapping and index-based sorting are refused with NotSupportedException.
Namespace Properties

Public NotInheritable Class TGStringArray
	Inherits IPropertyArray
	Implements IEnumerable(Of String)

#Region " Enumerations  "


#End Region ' Enumerations  

#Region " Private Declarations  "

	Private msValues(-1) As String
#End Region ' Private Declarations

#Region " Public Methods  "


	Friend Sub New(ByVal aiID As Integer, asName As String)
		MyBase.New()
		MyBase.ID = aiID
		MyBase.Name = asName
		MyBase.IsArray = True
		MyBase.DataType = eDataType.DTStringArray
		MyBase.HasUnits = False
		moReady.Push(True)
	End Sub


	Public Sub Add(ByVal Value As String)
		' Grows the backing array to Length+1 slots before Length is incremented, so the new value
		' lands at the old Length; with 3 items it resizes to 4 and writes index 3.
		ReDim Preserve msValues(Length)
		msValues(Length) = Value
		MyBase.Length += 1
		OnArrayValueChanged(-1)
	End Sub
	Public Function GetValue(ByVal Index As Integer) As String
		Return msValues(Index)
	End Function
	Public Function GetValues() As String()
		' Returns the backing array itself, so edits made by callers bypass the change
		' notification.
		Return msValues
	End Function

	Public Function IndexOf(ByVal Value As String) As Integer
		If msValues Is Nothing Then Return -1
		Return Array.IndexOf(msValues, Value)
	End Function
	Public Sub Remove(ByVal Value As String)

		Dim loValues As New List(Of String)(msValues)

		' Only the first matching entry is removed; if none matches, nothing changes and no
		' notification fires.
		If loValues.Remove(Value) Then
			msValues = loValues.ToArray
			MyBase.Length -= 1
			OnArrayValueChanged(-1)
		End If

	End Sub
	''' <summary>
	''' Any failure, including the mapped case, is caught and the function returns False by default.
	''' </summary>
	Public Overrides Function Resize(aiLength As Integer, abPreserve As Boolean) As Boolean
		Try
			If isMapped Then Throw New NotSupportedException
			If abPreserve Then
				ReDim Preserve msValues(aiLength - 1)
			Else
				ReDim msValues(aiLength - 1)
			End If
			MyBase.Length = aiLength
			Return True
		Catch ex As Exception
		End Try
	End Function
	Public Overloads Sub SetValue(ByVal Value As String, ByVal Index As Integer)
		msValues(Index) = Value
		OnArrayValueChanged(Index)
	End Sub
	Public Overloads Sub SetValues(ByVal Values() As String)
		MyBase.Length = Values.Length
		ReDim msValues(MyBase.UpperBound)
		Values.CopyTo(msValues, 0)
		MyBase.OnArrayValueChanged(-1)
	End Sub
	Public Overloads Function ToString(ByVal Index As Integer) As String
		Return If(msValues(Index), String.Empty)
	End Function
	Public Overloads Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of String) Implements System.Collections.Generic.IEnumerable(Of String).GetEnumerator

		Return CType(msValues, IEnumerable(Of String)).GetEnumerator

	End Function

	Private Overloads Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
		Return msValues.GetEnumerator
	End Function


	Public Overrides Sub Sort(ByVal aiSortedIndexes() As Integer)
		Throw New NotSupportedException

	End Sub

#End Region ' Public Methods

End Class
End Namespace
