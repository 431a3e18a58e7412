' Holds a single double together with the unit it is expressed in, plus a min and max that are
' converted along with it when the unit changes and HasRange is set. Reads and writes may name
' another unit and are converted through UnitConversion.ConvertScalar to or from Unit.ID. A failed
' conversion leaves the stored value as it was. Setters and Add raise OnValueChanged, and each
' ToString overload sets the digit count on DisplayFormat before formatting.
Imports LORDATIX.Units

''' <summary>
''' Stores and provides scalars for physical properties.
''' </summary>
Public NotInheritable Class TGDouble
	Inherits IPropertyNumeric

#Region "Dim's"

	''' <summary>
	''' Range bounds are kept in the same unit as the value, and they are converted only when
	''' HasRange is set.
	''' </summary>
	Private mfMin As Double
	Private mfMax As Double
	Private mfValue As Double

#End Region

#Region "Constructors"

	Public Sub New(ByVal aiID As Int32)
		ID = aiID
		DataType = eDataType.DTDouble
		moReady.Push(True)
	End Sub

	Public Sub New(ByVal aiID As Int32, ByVal asName As String)
		ID = aiID
		Name = asName
		DataType = eDataType.DTDouble
		moReady.Push(True)
	End Sub

	Public Sub New(ByVal aiID As Int32, ByVal afValue As Double)
		DataType = eDataType.DTDouble
		ID = aiID
		mfValue = afValue
		moReady.Push(True)
	End Sub

#End Region

	Public Sub Add(ByVal Value As Double)
		mfValue += Value
		OnValueChanged()
	End Sub

#Region "Get values"

	Public Overloads Function GetValue() As Double
		Return mfValue
	End Function

	''' <summary>
	''' eUnit.NONE returns the raw value; if the conversion fails, the function ends without a
	''' Return and yields 0.
	''' </summary>
	Public Overloads Function GetValue(ByVal aiUnitID As eUnit) As Double
		If aiUnitID = eUnit.NONE Then
			Return mfValue
		Else
			Dim dblValue As Double

			If UnitConversion.ConvertScalar(mfValue, dblValue, Unit.ID, aiUnitID) Then
				Return dblValue
			End If
		End If

	End Function

	Public Overloads Function GetValue(ByVal aoUnit As Unit) As Double
		Return GetValue(aoUnit.ID)
	End Function

#End Region

#Region "Set values"

	''' <summary>
	''' Specify the unit of this double value.
	''' </summary>
	''' <param name="abConvert">True to convert the stored value into the new unit.</param>
	Public Overloads Overrides Sub SetUnit(ByVal aiNewUnit As eUnit, ByVal abConvert As Boolean)
		Dim ldblValue As Double

		' With abConvert False, the number stays as it is and only the unit changes, so 1000
		' stored in metres would then read as 1000 in the new unit.
		If abConvert Then
			'convert the stored value to the new unit
			If UnitConversion.ConvertScalar(mfValue, ldblValue, Unit.ID, aiNewUnit) Then
				mfValue = ldblValue
			End If

			If HasRange Then
				If UnitConversion.ConvertScalar(mfMin, ldblValue, Unit.ID, aiNewUnit) Then
					mfMin = ldblValue
				End If
				If UnitConversion.ConvertScalar(mfMax, ldblValue, Unit.ID, aiNewUnit) Then
					mfMax = ldblValue
				End If
			End If
		End If

		' The base SetUnit runs after the conversions because they still need the old Unit.ID.
		MyBase.SetUnit(aiNewUnit)
	End Sub

	Public Sub SetValue(ByVal Value As Double)
		mfValue = Value
		OnValueChanged()
	End Sub

	''' <summary>
	''' Converts from aiUnit into the stored unit; on failure, neither the value nor the listeners
	''' are touched.
	''' </summary>
	Public Sub SetValue(ByVal Value As Double, ByVal aiUnit As eUnit)
		Dim ldblValue As Double

		'convert the value in this values unit
		If UnitConversion.ConvertScalar(Value, ldblValue, aiUnit, Unit.ID) Then
			mfValue = ldblValue
			OnValueChanged()
		End If
	End Sub

#End Region

#Region "Display values"

	''' <summary>
	''' With units, the unit's decimal digits drive the "n" format, so 1234.5 with two digits
	''' becomes 1,234.50 under comma grouping.
	''' </summary>
	Public Overloads Function ToString() As String
		If HasUnits Then
			DisplayFormat.NumberDecimalDigits = Unit.DecimalDigits
			Return mfValue.ToString("n", DisplayFormat)
		Else
			Return mfValue.ToString("n", Globalization.CultureInfo.CurrentCulture)
		End If
	End Function

	''' <summary>
	''' The digit count comes from the target unit, not from the stored one.
	''' </summary>
	Public Overloads Function ToString(ByVal aiUnit As eUnit) As String
		DisplayFormat.NumberDecimalDigits = UnitConversion.Units(aiUnit).DecimalDigits
		Return GetValue(aiUnit).ToString("n", DisplayFormat)
	End Function

	Public Overloads Function ToString(ByVal aiUnit As eUnit, ByVal aiDecimalDigits As Integer) As String
		DisplayFormat.NumberDecimalDigits = aiDecimalDigits
		Return GetValue(aiUnit).ToString("n", DisplayFormat)
	End Function

	Public Overloads Function ToString(ByVal aiDecimalDigits As Integer) As String
		DisplayFormat.NumberDecimalDigits = aiDecimalDigits
		Return mfValue.ToString("n", DisplayFormat)
	End Function

#End Region

End Class
