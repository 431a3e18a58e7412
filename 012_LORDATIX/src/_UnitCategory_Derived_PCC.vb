' Defines unit categories for maturity, pressure, temperature and temperature differential, each
' built on UnitCategory. Each constructor passes the base a category identifier and a display
' name. Three categories only supply multiplicative scale factors for pairs of units through the
' CalculateScaleFactor overrides. Temperature overrides the scalar and Single array conversions
' instead, because Celsius, Fahrenheit and Kelvin are related by offsets as well as factors. Any
' unit pair a class does not handle is either passed to the UnitCategory implementation or gets no
' factor from these overrides.
Option Explicit On
Option Strict On

Imports System.Convert

'''*****************************************************************************
'''
''' <summary>
'''     Mature unit category.</summary>
'''
''' <remarks>
''' </remarks>
'''
'''*****************************************************************************
Public Class Maturity
    Inherits UnitCategory
    '*** Properties

#Region " Fields "

    ''' <summary>
    ''' Degree-hours are temperature intervals times time, so only the 9/5 ratio applies and no
    ''' 32-degree offset is needed.
    ''' </summary>
    Private Const cfDeltaCtoF As Single = 9.0F / 5.0F
    Private Const cfDeltaFtoC As Single = 5.0F / 9.0F

#End Region

#Region " Constructors "

    Friend Sub New()

       ' Registers the category with the base using its enum identifier and the display text shown
       ' for it.
       MyBase.New(eUnitCategory.PCCMaturityTempTimeFactor, _
                  "PCC Maturity Temp-Time Factor") 

    End Sub
    '*** New

#End Region

#Region " Scale Factors "

    ''' <summary>
    ''' Worked example: 18 degree-F-hours becomes 18 × 5/9 = 10 degree-C-hours. Any other pair,
    ''' including the same unit on both sides, falls past the If and returns 0, the default Double
    ''' value.
    ''' </summary>
    Protected Overrides Function CalculateScaleFactorDouble(ByVal aiOldUnit As eUnit, _
                                                  ByVal aiNewUnit As eUnit) As Double
        If (aiOldUnit = eUnit.DegreeFHours) AndAlso (aiNewUnit = eUnit.DegreeCHours) Then
            ' Widening the Single constant keeps Single precision: 5/9 becomes about 0.5555555820
            ' rather than the nearer Double 0.5555555556.
            Return Convert.ToDouble(cfDeltaFtoC)
        ElseIf aiOldUnit = eUnit.DegreeCHours AndAlso aiNewUnit = eUnit.DegreeFHours Then
            Return Convert.ToDouble(cfDeltaCtoF)
        End If

    End Function
    '*** CalculateScaleFactorDouble

    Protected Overrides Function CalculateScaleFactorSingle(ByVal aiOldUnit As eUnit, _
                                                  ByVal aiNewUnit As eUnit) As Single
        If ((aiOldUnit = eUnit.DegreeFHours) AndAlso (aiNewUnit = eUnit.DegreeCHours)) Then
            Return cfDeltaFtoC
        ElseIf aiOldUnit = eUnit.DegreeCHours AndAlso aiNewUnit = eUnit.DegreeFHours Then
            Return cfDeltaCtoF
        End If

    End Function
    '*** CalculateScaleFactorSingle

#End Region

End Class
'*** Maturity
'''*****************************************************************************
'''
''' <summary>
'''     Pressure unit category.</summary>
'''
''' <remarks>
'''     Pounds per Square Inch
'''     Kilopascal
'''     Megapascal</remarks>
'''
'''*****************************************************************************
Public NotInheritable Class Pressure
    Inherits UnitCategory
    '*** Properties

#Region " Fields "

    ''' <summary>
    ''' Each constant has a reciprocal partner below, with kPa and MPa related exactly by 1000; for
    ''' example, 100 PSI × 6.894757 ≈ 689.48 kPa.
    ''' </summary>
    Private Const cfPSItoKPa As Single = 6.894757F
    Private Const cfKPatoPSI As Single = 0.1450377F
    Private Const cfPSItoMPa As Single = 0.006894757F
    Private Const cfMPatoPSI As Single = 145.0377F
    Private Const cfKPatoMPa As Single = 0.001F
    Private Const cfMPatoKPa As Single = 1000.0F

#End Region

#Region " Constructors "

    Friend Sub New()

        MyBase.New(eUnitCategory.Pressure, "Pressure")

    End Sub
    '*** New

#End Region

#Region " Scale Factors "

    ''' <summary>
    ''' The Double literals are the Single constants widened. For example, 0.001F becomes
    ''' 0.0010000000474974513, so Single and Double conversions give the same factor.
    ''' </summary>
    Protected Overrides Function CalculateScaleFactorDouble(ByVal aiOldUnit As eUnit, _
                                                  ByVal aiNewUnit As eUnit) As Double
        If (aiOldUnit = eUnit.PSI) AndAlso (aiNewUnit = eUnit.KiloPa) Then
            Return 6.89475679397583

        ElseIf (aiOldUnit = eUnit.KiloPa) AndAlso (aiNewUnit = eUnit.PSI) Then
            Return 0.1450376957654953

        ElseIf (aiOldUnit = eUnit.PSI) AndAlso (aiNewUnit = eUnit.MegaPa) Then
            Return 0.00689475703984499

        ElseIf (aiOldUnit = eUnit.MegaPa) AndAlso (aiNewUnit = eUnit.PSI) Then
            Return 145.03770446777344

        ElseIf (aiOldUnit = eUnit.KiloPa) AndAlso (aiNewUnit = eUnit.MegaPa) Then
            Return 0.0010000000474974513

        ElseIf (aiOldUnit = eUnit.MegaPa) AndAlso (aiNewUnit = eUnit.KiloPa) Then
            ' Only these six ordered pairs are handled; any other pair, such as PSI to PSI,
            ' returns 0, the default Double value.
            Return 1000.0
        End If

    End Function
    '*** CalculateScaleFactorDouble

    Protected Overrides Function CalculateScaleFactorSingle(ByVal aiOldUnit As eUnit, _
                                                  ByVal aiNewUnit As eUnit) As Single

        ' The same six pairs as the Double version, returning the Single constants directly.
        If (aiOldUnit = eUnit.PSI) AndAlso (aiNewUnit = eUnit.KiloPa) Then
            Return cfPSItoKPa

        ElseIf (aiOldUnit = eUnit.KiloPa) AndAlso (aiNewUnit = eUnit.PSI) Then
            Return cfKPatoPSI

        ElseIf (aiOldUnit = eUnit.PSI) AndAlso (aiNewUnit = eUnit.MegaPa) Then
            Return cfPSItoMPa

        ElseIf (aiOldUnit = eUnit.MegaPa) AndAlso (aiNewUnit = eUnit.PSI) Then
            Return cfMPatoPSI

        ElseIf (aiOldUnit = eUnit.KiloPa) AndAlso (aiNewUnit = eUnit.MegaPa) Then
            Return cfKPatoMPa

        ElseIf (aiOldUnit = eUnit.MegaPa) AndAlso (aiNewUnit = eUnit.KiloPa) Then
            Return cfMPatoKPa
        End If

    End Function
    '*** CalculateScaleFactorSingle

#End Region

End Class
'*** Pressure
''' <summary>
'''     Temperature unit category.</summary>
Public NotInheritable Class Temperature
    Inherits UnitCategory
    '*** Properties

#Region " Fields "

    ''' <summary>
    ''' The Single constants serve the Single overloads; the Double constants are used only by the
    ''' Double scalar overload.
    ''' </summary>
    Private Const cSingleDeltaCtoF As Single = 9.0F / 5.0F
    Private Const cSingleDeltaFtoC As Single = 5.0F / 9.0F
    ' Use for Rankine and Kelvin Conversions
    Private Const cDoubleDeltaCtoF As Double = 9.0 / 5.0
    Private Const cDoubleDeltaFtoC As Double = 5.0 / 9.0

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Creates a new instance of this object.
    ''' </summary>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Friend Sub New()

        MyBase.New(eUnitCategory.Temperature, "Temperature")

    End Sub
    '*** New

#End Region

#Region " Public "

    ''' <summary>
    ''' Overrides the scalar conversion because temperature scales differ by an offset, which a
    ''' single scale factor cannot represent. The method returns True for every pair handled here;
    ''' any other pair returns whatever the base conversion returns.
    ''' </summary>
    Friend Overrides Function ConvertScalar(ByVal afOldValue As Single, _
                                            ByRef afNewValue As Single, _
                                            ByVal aiOldUnit As eUnit, _
                                            ByVal aiNewUnit As eUnit) As Boolean
        ' Perform no conversion?
        If (aiOldUnit = aiNewUnit) Then
             afNewValue = afOldValue
        ElseIf (aiOldUnit = eUnit.DegreesF) AndAlso (aiNewUnit = eUnit.DegreesC) Then
             ' Example: 212 °F gives (212 − 32) × 5/9 = 100 °C.
             afNewValue = (afOldValue - 32.0F) * cSingleDeltaFtoC
        ElseIf aiOldUnit = eUnit.DegreesC AndAlso aiNewUnit = eUnit.DegreesF Then
             ' Example: 100 °C gives 100 × 9/5 + 32 = 212 °F.
             afNewValue = afOldValue * cSingleDeltaCtoF + 32.0F
        ElseIf aiOldUnit = eUnit.DegreesC AndAlso aiNewUnit = eUnit.DegreesK Then
             ' Example: 25 °C gives 298.15 K; Kelvin shares the Celsius degree size, so only the
             ' offset changes.
             afNewValue = afOldValue + 273.15F
        ElseIf (aiOldUnit = eUnit.DegreesF) AndAlso (aiNewUnit = eUnit.DegreesK) Then
             ' Example: 212 °F goes to 100 °C first and then to 373.15 K.
             afNewValue = (afOldValue - 32.0F) * cSingleDeltaFtoC + 273.15F
        Else
             ' Pairs not listed above, such as Kelvin back to Celsius or Fahrenheit, are left to
             ' UnitCategory.
             Return MyBase.ConvertScalar(afOldValue, afNewValue, aiOldUnit, aiNewUnit)
        End If

        Return True

    End Function
    '*** ConvertScalar

    Friend Overrides Function ConvertScalar(ByVal afOldValue As Double, _
                                            ByRef afNewValue As Double, _
                                            ByVal aiOldUnit As eUnit, _
                                            ByVal aiNewUnit As eUnit) As Boolean

        ' Unlike the Single overload, this one has no same-unit check, so identical units go to
        ' the base conversion.
        If (aiOldUnit = eUnit.DegreesF) AndAlso (aiNewUnit = eUnit.DegreesC) Then
            afNewValue = (afOldValue - 32.0) * cDoubleDeltaFtoC
        ElseIf aiOldUnit = eUnit.DegreesC AndAlso aiNewUnit = eUnit.DegreesF Then
            afNewValue = afOldValue * cDoubleDeltaCtoF + 32.0
        ElseIf aiOldUnit = eUnit.DegreesC AndAlso aiNewUnit = eUnit.DegreesK Then
            afNewValue = afOldValue + 273.15
        ElseIf (aiOldUnit = eUnit.DegreesF) AndAlso (aiNewUnit = eUnit.DegreesK) Then
            afNewValue = (afOldValue - 32.0) * cDoubleDeltaFtoC + 273.15
        Else
            Return MyBase.ConvertScalar(afOldValue, afNewValue, aiOldUnit, aiNewUnit)
        End If

        Return True

    End Function
    '*** ConvertScalar

    Public Overrides Function ConvertArray(ByVal afOldValues() As Single, _
                                           ByRef afNewValues() As Single, _
                                           ByVal aiOldUnit As eUnit, _
                                           ByVal aiNewUnit As eUnit) As Boolean

        ' Perform no conversion?
        If (aiOldUnit = aiNewUnit) Then
            ' Only copy if data and repository are not one in the same.
            If (Not ReferenceEquals(afOldValues, afNewValues)) Then
                ' New array yet to be allocated?
                If ((afNewValues Is Nothing) OrElse _
                    (afOldValues.Length <> afNewValues.Length)) Then
                    ' The output is reallocated when it is Nothing or has the wrong length, so the
                    ' caller may pass Nothing and get back a new array of matching size.
                    ReDim afNewValues(afOldValues.Length() - 1)
                End If
                ' Copy data values.
                Array.Copy(afOldValues, afNewValues, afOldValues.Length())
            End If

            ' When both arguments refer to the same array, nothing is copied and the values stay
            ' as they are.
            Return True

        Else
            ' Need an array preallocated and all set to 0.0 so that if an
            ' unanticipated conversion occurs then the convert array returns with
            ' all 0's so it is apparent that there is a problem.
            Dim lafArray(afOldValues.Length() - 1) As Single
        
            ' Conversions fill a new local array, so the caller's afNewValues is replaced rather
            ' than written into; an input array of length 0 yields a new empty array.
            If (aiOldUnit = eUnit.DegreesF) AndAlso (aiNewUnit = eUnit.DegreesC) Then
                ' Perform conversion.
                Dim liIndex As Int32
                For liIndex = 0 To afOldValues.Length - 1
                    lafArray(liIndex) = (afOldValues(liIndex) - 32.0F) * cSingleDeltaFtoC
                Next

            ElseIf aiOldUnit = eUnit.DegreesC AndAlso aiNewUnit = eUnit.DegreesF Then
                ' Perform conversion.
                Dim liIndex As Int32
                For liIndex = 0 To afOldValues.Length - 1
                    lafArray(liIndex) = afOldValues(liIndex) * cSingleDeltaCtoF + 32.0F
                Next

            ElseIf aiOldUnit = eUnit.DegreesC AndAlso aiNewUnit = eUnit.DegreesK Then
                ' Perform conversion.
                Dim liIndex As Int32
                For liIndex = 0 To afOldValues.Length - 1
                    lafArray(liIndex) = afOldValues(liIndex) + 273.15F
                Next

            ElseIf (aiOldUnit = eUnit.DegreesF) AndAlso (aiNewUnit = eUnit.DegreesK) Then
                ' Perform conversion.
                Dim liIndex As Int32
                For liIndex = 0 To afOldValues.Length - 1
                    lafArray(liIndex) = (afOldValues(liIndex) - 32.0F) * cSingleDeltaFtoC + 273.15F
                Next

            Else
                ' For unhandled pairs the base conversion fills afNewValues and the local array is
                ' discarded.
                Return MyBase.ConvertArray(afOldValues, afNewValues, aiOldUnit, aiNewUnit)
            End If

            ' Copy the converted data.
            If (lafArray.Length <> 0) Then
                ' Both exits assign the new array and return True, so the length test does not
                ' change the result.
                afNewValues = lafArray
                Return True
            End If

            afNewValues = lafArray
            Return True

        End If

    End Function
    '*** ConvertArray

    Public Overrides Function ConvertArray(ByRef afOldValue() As Double, _
                                           ByRef afNewValue() As Double, _
                                           ByVal aiOldUnit As eUnit, _
                                           ByVal aiNewUnit As eUnit) As Boolean
        ' Double arrays are passed straight to UnitCategory with no offset handling in this class.
        Return MyBase.ConvertArray(afOldValue, afNewValue, aiOldUnit, aiNewUnit)
    End Function
    '*** ConvertArray

#End Region

End Class
'*** Temperature
''' <summary>
'''     Temperature Differential unit category.</summary>
''' <remarks>
'''     Used for heating season values.</remarks>
Public Class TemperatureDifferential
    Inherits UnitCategory
    '*** Properties

#Region " Fields "

    ''' <summary>
    ''' Differences between temperatures scale by 9/5 without the 32-degree offset; for example, a
    ''' rise of 10 °C is a rise of 18 °F.
    ''' </summary>
    Private Const cfDeltaCtoF As Single = 9.0F / 5.0F
    Private Const cfDeltaFtoC As Single = 5.0F / 9.0F

#End Region

#Region " Constructors "

    Friend Sub New()

        ' Registers this category under TemperatureDifferential with its display name, the same
        ' way as the other categories.
        MyBase.New(eUnitCategory.TemperatureDifferential, "Temperature Differential")

    End Sub
    '*** New

#End Region
    '*** Constructors

    Protected Overrides Function CalculateScaleFactorDouble(ByVal aiOldUnit As eUnit, _
                                                 ByVal aiNewUnit As eUnit) As Double
        ' Degree F. Hours
        If (aiOldUnit = eUnit.DegreeFHours) AndAlso (aiNewUnit = eUnit.DegreeCHours) Then
            ' Only the two degree-hour pairs get a factor; for example, 36 degree-F-hours × 5/9 =
            ' 20 degree-C-hours, and any other pair returns 0.
            Return Convert.ToDouble(cfDeltaFtoC)
        ElseIf (aiOldUnit = eUnit.DegreeCHours) AndAlso (aiNewUnit = eUnit.DegreeFHours) Then
            Return Convert.ToDouble(cfDeltaCtoF)
        End If
        
    End Function
    '*** CalculateScaleFactorDouble

    Protected Overrides Function CalculateScaleFactorSingle(ByVal aiOldUnit As eUnit, _
                                                  ByVal aiNewUnit As eUnit) As Single
        ' Degree F. Hours
        If (aiOldUnit = eUnit.DegreeFHours) AndAlso (aiNewUnit = eUnit.DegreeCHours) Then
            Return cfDeltaFtoC
        ElseIf (aiOldUnit = eUnit.DegreeCHours) AndAlso (aiNewUnit = eUnit.DegreeFHours) Then
            Return cfDeltaCtoF
        End If

    End Function
    '*** CalculateScaleFactorSingle

End Class
'*** TemperatureDifferential
