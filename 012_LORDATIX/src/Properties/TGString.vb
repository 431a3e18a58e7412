' Holds a single string value for a property, identified by ID and name, and raises the base
' change notification only when an assignment actually alters the text.
Namespace Properties

Public NotInheritable Class TGString
	Inherits IProperty

#Region " Private Declarations  "

	Private msValue As String = ""

#End Region ' Private Declarations  

#Region " Public Methods  "


	''' <summary>
	''' Creates a new instance of TGString
	''' </summary>
	Sub New(aiID As Integer, asName As String)
		MyBase.ID = aiID
		MyBase.Name = asName
		MyBase.DataType = eDataType.DTString
		MyBase.HasUnits = False
		moReady.Push(True)
	End Sub

	Public Overloads ReadOnly Property Length As Integer
		Get
			Return If(msValue Is Nothing, 0, msValue.Length)
		End Get
	End Property

	Public Function GetValue() As String
		Return msValue
	End Function
	Public Sub SetValue(ByVal Value As String)
		' The ordinal comparison counts a change of case as a change. Nothing and an empty string
		' compare as unequal, so switching between them also notifies.
		If String.Compare(msValue, Value, StringComparison.Ordinal) <> 0 Then
			msValue = Value
			MyBase.OnValueChanged()
		End If
	End Sub
	Public Overloads Function ToString() As String
		Return If(msValue Is Nothing, "", msValue.ToString)
	End Function

#End Region ' Public Methods  

End Class
End Namespace
