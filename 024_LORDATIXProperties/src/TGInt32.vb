''' <summary>
''' Stores and provides integer values.
''' </summary>
Public Class TGInt32
	Inherits IPropertyNumeric

#Region "Dim's"

	''' <summary>
	''' Protected, so derived classes such as TGInheritedInt32 can reach the stored value.
	''' </summary>
	Protected miValue As Int32

#End Region

#Region "Constructors"

	''' <summary>
	''' Leaves ID, name and data type unset for derived classes that assign their own.
	''' </summary>
	Protected Sub New()
	End Sub

	Public Sub New(ByVal aiID As Int32)
		Me.New(aiID, "")
	End Sub

	Public Sub New(ByVal aiID As Int32, ByVal asName As String)
		ID = aiID
		Name = asName
		DataType = eDataType.DTInt32
		moReady.Push(True)
	End Sub

	Public Sub New(ByVal aiID As Int32, ByVal aiValue As Int32)
		DataType = eDataType.DTInt32
		ID = aiID
		miValue = aiValue
		moReady.Push(True)
	End Sub

#End Region

	''' <summary>
	''' Raises the change event even when Value is 0.
	''' </summary>
	Public Sub Add(ByVal Value As Int32)
		miValue += Value
		OnValueChanged()
	End Sub

#Region "Get values"

	Public Function GetValue() As Int32
		Return miValue
	End Function

#End Region

#Region "Set values"

	''' <summary>
	''' Raises the change event only when the value actually differs.
	''' </summary>
	Public Sub SetValue(ByVal Value As Int32)
		If miValue <> Value Then
			miValue = Value
			OnValueChanged()
		End If
	End Sub

#End Region

#Region "Display values"

	''' <summary>
	''' Integers always show zero decimal digits but keep group separators.
	''' </summary>
	Public Overrides Function ToString() As String
		DisplayFormat.NumberDecimalDigits = 0
		Return miValue.ToString("n", DisplayFormat)

	End Function

#End Region

End Class
