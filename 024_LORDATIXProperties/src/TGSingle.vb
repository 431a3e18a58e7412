Imports LORDATIX.Units

''' <summary>
''' Represents a single-precision value.
''' </summary>
Public NotInheritable Class TGSingle
	Inherits IPropertyNumeric

	''' <summary>
	''' The range bounds are held in the current unit and converted together with the value in
	''' SetUnit; they apply only when HasRange is True.
	''' </summary>
	Private mfMin As Single
	Private mfMax As Single
	Private mfValue As Single
	Dim mbEnforceDecimals As Boolean

	''' <summary>
	''' Creates a new instance of this class.
	''' </summary>
	Public Sub New(ByVal aiID As Integer)
		Me.ID = aiID
		Me.DataType = eDataType.DTSingle
		moReady.Push(True)
	End Sub

	''' <summary>
	''' Creates a new instance of this class with the provided value.
	''' </summary>
	''' <param name="aiID"></param>
	''' <param name="afValue"></param>
	''' <remarks></remarks>
	Public Sub New(ByVal aiID As Integer, ByVal afValue As Single)
		Me.DataType = eDataType.DTSingle
		Me.ID = aiID
		mfValue = afValue
		moReady.Push(True)
	End Sub

	''' <summary>
	''' Creates a new instance of this class.
	''' </summary>
	Public Sub New(ByVal aiID As Integer, ByVal asName As String)
		Me.ID = aiID
		Me.Name = asName
		Me.DataType = eDataType.DTSingle
		moReady.Push(True)
	End Sub

	''' <summary>
	''' If True, the number is rounded to the same number of decimals as
	''' the current unit.
	''' </summary>
	Public Property EnforceDecimals() As Boolean
		Get
			Return mbEnforceDecimals
		End Get
		Set(ByVal Value As Boolean)
			mbEnforceDecimals = Value
			' Turning this on rounds the stored value at once; turning it off leaves the value
			' as it is.
			If Value = True Then mfValue = Me.Round(mfValue)
		End Set
	End Property

	''' <summary>
	''' Adds the supplied value to the current value.
	''' </summary>
	Public Sub Add(ByVal Value As Single)
		mfValue += Value
		Me.OnValueChanged()
	End Sub

	''' <summary>
	''' Returns the current value as a Single without applying the units.
	''' </summary>
	Public Function GetValue() As Single
		Return mfValue
	End Function

	''' <summary>
	''' Returns the current value in the specified unit.
	''' </summary>
	Public Function GetValue(ByVal aiUnitID As eUnit) As Single
		' Unit 0 returns the stored value without conversion.
		If aiUnitID = 0 Then
			Return mfValue
		Else
			Dim lfTemp As Single
			If UnitConversion.ConvertScalar(mfValue, lfTemp, Me.Unit.ID, aiUnitID) = True Then
				Return lfTemp
			End If
		End If
	End Function

	''' <summary>
	''' Returns the current value in the specified unit.
	''' </summary>
	Public Function GetValue(ByVal aoUnit As Unit) As Single
		Return Me.GetValue(aoUnit.ID)
	End Function

	''' <summary>
	''' Returns the maximum value of the range as a string.
	''' </summary>
	Public Function RangeMaxToString() As String
		Return mfMax.ToString("n", DisplayFormat)
	End Function

	''' <summary>
	''' Returns the minimum value of the range as a string.
	''' </summary>
	Public Function RangeMinToString() As String
		Return mfMin.ToString("n", DisplayFormat)
	End Function

	''' <summary>
	''' Sets the current Unit of the property. 
	''' </summary>
	''' <param name="abConvert">Specifies whether the value and range of 
	''' the property should be converted to the new unit.</param>
	Public Overrides Sub SetUnit(ByVal aiNewUnit As eUnit, ByVal abConvert As Boolean)
		If abConvert Then
			Dim lfValue As Single
			' Value and range are converted before the unit changes below, because each
			' conversion reads Me.Unit.ID as its source unit.
			If UnitConversion.ConvertScalar(mfValue, lfValue, Me.Unit.ID, aiNewUnit) = True Then
				mfValue = lfValue
			End If
			If Me.HasRange Then
				If UnitConversion.ConvertScalar(mfMin, lfValue, Me.Unit.ID, aiNewUnit) = True Then
					mfMin = lfValue
				End If
				If UnitConversion.ConvertScalar(mfMax, lfValue, Me.Unit.ID, aiNewUnit) = True Then
					mfMax = lfValue
				End If
			End If
		End If
		Me.SetUnit(aiNewUnit)
		' Rounding comes after the unit change so the decimal count of the new unit is used.
		If EnforceDecimals = True Then mfValue = Me.Round(mfValue)
	End Sub

	''' <summary>
	''' Sets the value WITHOUT applying the current units.
	''' </summary>
	Public Overloads Sub SetValue(ByVal Value As Single)
		If EnforceDecimals = True Then
			mfValue = Me.Round(Value)
		Else
			mfValue = Value
		End If
		Me.OnValueChanged()
	End Sub

	''' <summary>
	''' Sets the value assuming the supplied value is in the given unit.
	''' </summary>
	Public Overloads Sub SetValue(ByVal Value As Single, ByVal aiUnit As eUnit)
		Dim lfValue As Single
		' The supplied value is converted into the current unit; when the conversion fails
		' nothing is stored and no change is raised.
		If UnitConversion.ConvertScalar(Value, lfValue, aiUnit, Me.Unit.ID) = True Then
			Me.SetValue(lfValue)
		End If
	End Sub

	''' <summary>
	''' Returns a string of the value WITHOUT applying the current units.
	''' </summary>
	Public Overloads Function ToString() As String
		Return mfValue.ToString("n", DisplayFormat)
	End Function

	''' <summary>
	''' Returns the value as a string IN the specified unit.
	''' </summary>
	Public Overloads Function ToString(ByVal aiUnit As eUnit) As String
		Return Me.GetValue(aiUnit).ToString("n", DisplayFormat)
	End Function

	''' <summary>
	''' Returns TRUE if the value is within the range specified, otherwise FALSE
	''' </summary>
	Public Function ValidateRange() As Boolean
		If Me.HasRange Then
			' Both bounds are inclusive, e.g. a range of 0 to 10 accepts 0 and 10.
			Return (mfValue >= mfMin AndAlso mfValue <= mfMax)
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' A NumberDecimalDigits of -1 means the unit's decimal count is used, or two places without a
	''' unit. Decimal.Round rounds midpoints to even, e.g. 2.5 with 0 digits gives 2.
	''' </summary>
	Private Function Round(ByVal afValue As Single) As Single
		If Me.NumberDecimalDigits = -1 Then
			If Me.HasUnits Then
				If Me.Unit IsNot Nothing Then
					Return Decimal.Round(CDec(afValue), Unit.DecimalDigits)
				End If
			End If
		Else
			Return Decimal.Round(CDec(afValue), NumberDecimalDigits)
		End If
		Return Decimal.Round(CDec(afValue), 2)
	End Function

End Class
