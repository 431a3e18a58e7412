Imports LORDATIX.Localization
Namespace Properties

''' <summary>
''' Single-precision scalar with an optional unit, range and decimal enforcement.
''' </summary>
Public NotInheritable Class TGSingle
	Inherits IPropertyNumeric


#Region " Public Properties  "


	Private mfMin As Single
	Private mfMax As Single

	''' <summary>
	''' When enabled, the value assigned to the property will be persisted to the file
	''' as the unit’s specified DecimalDigit value. If no units are defined then the value
	''' will be rounded-off to two places.
	''' </summary>
	''' <remarks>This feature may be used to carry a figure to a set accuracy.</remarks>
	Public Property EnforceDecimals() As Boolean
		Get
			Return mbEnforceDecimals
		End Get
		Set(ByVal Value As Boolean)
			mbEnforceDecimals = Value
			' Turning the flag on rounds the value already held, not only later assignments.
			If value Then mfValue = Round(mfValue)
		End Set
	End Property

#End Region ' Public Properties  

#Region " Private Declarations  "

	Private mfValue As Single
	Private mbEnforceDecimals As Boolean

#End Region ' Private Declarations  

#Region " Public Methods   "

	''' <summary>
	''' Creates a new instance of TGSingle
	''' </summary>
	''' <param name="aiID">aiD for this property</param>
	Sub New(ByVal aiID As Integer)
		MyBase.ID = aiID
		MyBase.DataType = eDataType.DTSingle
		moReady.Push(True)
	End Sub
	''' <summary>
	''' Creates a new instance of TGSingle
	''' </summary>
	''' <param name="aiID">aiD for this property</param>
	Sub New(ByVal aiID As Integer, ByVal afValue As Single)
		MyBase.DataType = eDataType.DTSingle
		MyBase.ID = aiID
		mfValue = afValue
		moReady.Push(True)
	End Sub
	''' <summary>
	''' Creates a new instance of TGSingle
	''' </summary>
	''' <param name="aiID">aiD for this property</param>
	''' <param name="asName">Name you prefer to use when referring to this property</param>
	Sub New(ByVal aiID As Integer, ByVal asName As String)
		MyBase.ID = aiID
		MyBase.Name = asName
		MyBase.DataType = eDataType.DTSingle
		moReady.Push(True)
	End Sub

	''' <summary>
	''' Used to add the value provided to the current value.
	''' </summary>
	''' <param name="Value">The value to add.</param>
	Public Sub Add(ByVal Value As Single)
		' Unlike SetValue, the sum is not rounded even when EnforceDecimals is on.
		mfValue += Value
		MyBase.OnValueChanged()
	End Sub

	Public Overloads Function GetValue() As Single
		Return mfValue
	End Function

	Public Overloads Function GetValue(ByVal aiUnitID As eUnit) As Single
		Dim lfResult As Single
		' If the requested units are the same as these then just return the value
		If aiUnitID = eUnit.NoUnits Then Return mfValue
		' If the conversion fails, the function returns the default value of 0.
		If ConvertUnit(mfValue, lfResult, MyBase.Unit.ID, aiUnitID) Then Return lfResult
	End Function

	Public Overloads Function GetValue(ByVal aoUnit As Unit) As Single
		Return GetValue(aoUnit.ID)
	End Function

	Public Function RangeMaxToString() As String
		Return mfMax.ToString("n", DisplayFormat)
	End Function

	Public Function RangeMinToString() As String
		Return mfMin.ToString("n", DisplayFormat)
	End Function
	Public Overrides Sub SetUnit(ByVal aiNewUnit As eUnit, ByVal abConvert As Boolean)
		Dim lfValue As Single
		If abConvert Then
			' The value and its range bounds are converted from the old unit, because MyBase.Unit
			' has not been changed yet at this point.
			If ConvertUnit(mfValue, lfValue, MyBase.Unit, aiNewUnit) Then mfValue = lfValue
			If MyBase.HasRange Then
				If ConvertUnit(mfMin, lfValue, MyBase.Unit, aiNewUnit) Then mfMin = lfValue
				If ConvertUnit(mfMax, lfValue, MyBase.Unit, aiNewUnit) Then mfMax = lfValue
			End If
		End If
		' Rounding comes after the unit change, so it uses the new unit's DecimalDigits.
		MyBase.SetUnit(aiNewUnit)

		If Me.EnforceDecimals Then mfValue = Round(mfValue)
	End Sub

	Public Sub SetValue(ByVal Value As Single)
		If EnforceDecimals Then
			mfValue = Round(Value)
		Else
			mfValue = Value
		End If
		MyBase.OnValueChanged()
	End Sub

	Public Sub SetValue(ByVal Value As Single, ByVal aiUnit As eUnit)

		Dim lfValue As Single
		' If the conversion fails, the value is left unchanged and no change event is raised.
		If ConvertUnit(Value, lfValue, aiUnit, MyBase.Unit) Then SetValue(lfValue)

	End Sub
	''' <summary>
	''' Used to convert this value to its formatted string representation.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overloads Function ToString() As String
		Return mfValue.ToString("n", DisplayFormat)
	End Function

	''' <summary>
	''' Used to convert this value to its formatted string representation.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overloads Function ToString(ByVal aiUnit As eUnit) As String
		Return GetValue(aiUnit).ToString("n", DisplayFormat)
	End Function

	Public Function ValidateRange() As Boolean
		If Not MyBase.HasRange Then Return True
		' Both bounds are inclusive. A property with no range always passes.
		Return (mfValue >= mfMin AndAlso mfValue <= mfMax)
	End Function

#End Region ' Public Methods  

#Region " Private Methods  "

	Private Function Round(afValue As Single) As Single
		' A NumberDecimalDigits of -1 means the unit's DecimalDigits decides the precision.
		If MyBase.NumberDecimalDigits = -1 Then
			If MyBase.HasUnits AndAlso MyBase.Unit IsNot Nothing Then
				' The rounding is done in Decimal, and Math.Round rounds halves to even. For
				' example, 2.125 to two places gives 2.12.
				Round = CSng(System.Math.Round(CDec(afValue), MyBase.Unit.DecimalDigits))
				Exit Function 
			End If
		Else
			Round = CSng(System.Math.Round(CDec(afValue), MyBase.NumberDecimalDigits))
			Exit Function 
		End If
		Round = CSng(System.Math.Round(CDec(afValue), 2))
	End Function

#End Region ' Private Methods  

End Class
End Namespace
