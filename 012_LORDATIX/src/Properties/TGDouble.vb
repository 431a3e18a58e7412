' A Double property whose value is stored in its current unit and converted through UnitConversion
' on read, write, display and unit change. SetUnit with conversion rewrites the stored value, and
' the min and max when HasRange is set, before the protected base SetUnit swaps the unit, so each
' conversion still sees the old unit. Value writes notify through OnValueChanged. Each ToString
' overload that takes a unit or digit count, or runs with units set, rewrites the digit count on
' the shared DisplayFormat.
Imports System.Globalization

Namespace Properties

    ''' <remarks></remarks>
    Public NotInheritable Class TGDouble
        Inherits IPropertyNumeric

#Region "Attributes"

        ''' <summary>
        ''' The value and, when HasRange is set, its bounds are all held in the current unit.
        ''' </summary>
        Private mfMin, mfMax, mfValue As Double

#End Region

#Region "Constructors"

        Sub New(ByVal aiID As Integer)
            ID = aiID
            DataType = eDataType.DTDouble
            moReady.Push(True)
        End Sub

        Sub New(ByVal aiID As Integer, ByVal asName As String)
            ID = aiID
            Name = asName
            DataType = eDataType.DTDouble
            moReady.Push(True)
        End Sub

        ''' <summary>
        ''' Sets an initial value without a name; no units are set here, so unit-based reads need
        ''' InitializeUnits first.
        ''' </summary>
        Sub New(ByVal aiID As Integer, ByVal afValue As Double)
            DataType = eDataType.DTDouble
            ID = aiID
            mfValue = afValue
            moReady.Push(True)
        End Sub

#End Region 'Constructors

#Region "Methods"

        Public Sub Add(ByVal Value As Double)
            ' Raises a change on every call, even when Value is 0.
            mfValue += Value
            OnValueChanged()
        End Sub

        Public Function GetValue() As Double
            Return mfValue
        End Function

        Public Function GetValue(ByVal aiUnitID As eUnit) As Double

            Dim lfConvertedValue As Double

            ' eUnit.None returns the stored value unconverted.
            If aiUnitID = eUnit.None Then

                Return mfValue

            Else

                ' If ConvertUnit reports failure, the function ends without a Return and yields 0.
                If UnitConversion.ConvertUnit(mfValue, lfConvertedValue, Unit.ID, aiUnitID) Then

                    Return lfConvertedValue

                End If

            End If

        End Function

        Public Function GetValue(ByVal aoUnit As Unit) As Double
            Return GetValue(aoUnit.ID)
        End Function

        Public Overrides Sub SetUnit(ByVal aiNewUnit As eUnit, ByVal abConvert As Boolean)

            Dim lfConvertedValue As Double

            ' Without conversion the number stays the same and is simply read in the new unit from
            ' then on.
            If abConvert Then

                If UnitConversion.ConvertUnit(mfValue, lfConvertedValue, Unit, aiNewUnit) Then
                    mfValue = lfConvertedValue
                End If

                If HasRange Then

                    If UnitConversion.ConvertUnit(mfMin, lfConvertedValue, Unit, aiNewUnit) Then
                        mfMin = lfConvertedValue
                    End If

                    If UnitConversion.ConvertUnit(mfMax, lfConvertedValue, Unit, aiNewUnit) Then
                        mfMax = lfConvertedValue
                    End If

                End If

            End If

            ' Must come after the conversions, which read the old Unit; called first, it would
            ' make them convert from the new unit to itself.
            SetUnit(aiNewUnit)

        End Sub

        ''' <summary>
        ''' Set value in current unit.
        ''' </summary>
        ''' <param name="Value">Current value.</param>
        ''' <remarks></remarks>
        Public Sub SetValue(ByVal Value As Double)
            mfValue = Value
            OnValueChanged()
        End Sub

        ''' <summary>
        ''' Set value in specified unit.
        ''' </summary>
        ''' <param name="Value">Current value in specified unit.</param>
        ''' <param name="aiUnit">Specified unit.</param>
        ''' <remarks></remarks>
        Public Sub SetValue(ByVal Value As Double, ByVal aiUnit As eUnit)

            Dim lfConvertedValue As Double

            ' Converts from the given unit into the current one; on failure the value stays
            ' unchanged and no notification is raised.
            If UnitConversion.ConvertUnit(Value, lfConvertedValue, aiUnit, Unit) Then
                mfValue = lfConvertedValue
                OnValueChanged()
            End If

        End Sub

        ''' <summary>
        ''' Display value in current unit.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function ToString() As String

            If HasUnits Then

                ' Overwrites the shared format's digit count with the unit's, ignoring any
                ' explicit NumberDecimalDigits, and that setting stays for later users of
                ' DisplayFormat.
                DisplayFormat.NumberDecimalDigits = Unit.DecimalDigits
                Return mfValue.ToString("n", DisplayFormat)

            Else

                ' Without units, the current culture's own default digit count applies.
                Return mfValue.ToString("n", CultureInfo.CurrentCulture)

            End If

        End Function

        ''' <summary>
        ''' Display value in specified unit.
        ''' </summary>
        ''' <param name="aiUnit"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function ToString(ByVal aiUnit As eUnit) As String
            ' Digits come from the target unit, not the current one.
            DisplayFormat.NumberDecimalDigits = UnitConversion.Unit(aiUnit).DecimalDigits
            Return GetValue(aiUnit).ToString("n", DisplayFormat)
        End Function

        ''' <summary>
        ''' Display value in specified unit.
        ''' </summary>
        ''' <param name="aiUnit"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function ToString(ByVal aiUnit As eUnit, ByVal aiDecimalDigits As Integer) As String
            DisplayFormat.NumberDecimalDigits = aiDecimalDigits
            Return GetValue(aiUnit).ToString("n", DisplayFormat)
        End Function

        ''' <summary>
        ''' display value, ignore unit assignment
        ''' </summary>
        ''' <param name="aiDecimalDigits"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function ToString(ByVal aiDecimalDigits As Integer) As String
            ' Formats the stored number as is and leaves the caller's digit count on DisplayFormat
            ' afterwards.
            DisplayFormat.NumberDecimalDigits = aiDecimalDigits
            Return mfValue.ToString("n", DisplayFormat)
        End Function

#End Region 'Methods

    End Class

End Namespace
