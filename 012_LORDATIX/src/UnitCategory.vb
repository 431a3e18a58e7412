' Converts values between units of one category, one value at a time or as whole Single and Double
' arrays. Equal units are copied straight through. Otherwise, scalar and Single array conversions
' ask the overridable CalculateScaleFactorSingle or CalculateScaleFactorDouble for a multiplier;
' when it is 0 they fall back to native routines, which receive the unit IDs and values through
' the structures and arrays declared here. Double array conversions of different units call the
' native routines directly. The base factor methods return 0, so a plain instance sends every
' conversion of different units to native code.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices


''' <summary>
''' uncv
''' </summary>

Public Class UnitCategory

    ''' <summary>
    ''' Passed by reference to the single precision native routine, which reads both unit IDs and
    ''' fOldValue and writes fNewValue. Field order and types fix the layout the native side sees.
    ''' </summary>
    Private Structure ConversionParameters
    Public iOldUnit As eUnit
    Public iNewUnit As eUnit
    Public fOldValue As Single
    Public fNewValue As Single
    End Structure   'ConversionParameters

    Private Structure ConversionParametersD
        Public iOldUnit As eUnit
        Public iNewUnit As eUnit
        Public fOldValue As Double
        Public fNewValue As Double
    End Structure   'ConversionParametersD

    Private msName As String
    Private miCategory As eUnitCategory

#Region "Properties..."

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property ID() As eUnitCategory
        Get
            Return miCategory
        End Get
    End Property
#End Region

#Region "Constructors..."

    ''' <summary>
    ''' Being private, it keeps code outside this class from creating a category without an ID and a
    ''' name.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Friend Sub New(ByVal aiID As eUnitCategory, ByVal asName As String)
        Me.miCategory = aiID
        Me.msName = asName
    End Sub

#End Region 'Constructors...

#Region "Functions..."

    ''' <summary>
    ''' Each native routine returns 1 on success, and the callers below treat any other value as
    ''' failure. The array routines take the element count explicitly. Their flag is set by the
    ''' callers to 1 when a separate result array is passed, and to 0 when one array serves as both
    ''' input and output.
    ''' </summary>
    Private Declare Function uncv_dll Lib "TGF_unitcv.dll" Alias "uncv_dll" (<[In](), Out()> ByRef tUnitConv As ConversionParameters) As Integer
    Private Declare Function uncv_dll_dp Lib "TGF_unitcv.dll" Alias "uncv_dll_dp" (<[In](), Out()> ByRef tUnitConv As ConversionParametersD) As Integer
    Private Declare Function uncvarr_dll Lib "TGF_unitcv.dll" Alias "uncvarr_dll" (<[In]()> ByVal iFillNewArr As Integer, <[In]()> ByVal iOldUnit As eUnit, <[In]()> ByVal iNewUnit As eUnit, <[In]()> ByVal iArrSize As Integer, <[In](), Out()> ByVal xOldValArr() As Single, <Out()> ByVal xNewValArr() As Single) As Integer
    Private Declare Function uncvarr_dll_dp Lib "TGF_unitcv.dll" Alias "uncvarr_dll_dp" (<[In]()> ByVal iFillNewArr As Integer, <[In]()> ByVal iOldUnit As eUnit, <[In]()> ByVal iNewUnit As eUnit, <[In]()> ByVal iArrSize As Integer, <[In](), Out()> ByVal xOldValArr() As Double, <Out()> ByVal xNewValArr() As Double) As Integer


#End Region 'Functions...

#Region "Methods and functions to be overridden..."
    Public Overrides Function ToString() As String

        Return Me.Name

    End Function
    ''' <summary>
    ''' Returns Nothing, which for Single is 0. Callers read 0 as "no known factor" and turn to the
    ''' native routine, so an override must return a nonzero multiplier to handle a unit pair
    ''' itself.
    ''' </summary>
    Protected Overridable Function CalculateScaleFactorSingle(ByVal aiOldUnit As eUnit, ByVal aiNewUnit As eUnit) As Single

        Return Nothing

    End Function
    Protected Overridable Function CalculateScaleFactorDouble(ByVal aiOldUnit As eUnit, ByVal aiNewUnit As eUnit) As Double

        Return Nothing

    End Function

    Friend Overridable Function ConvertScalar(ByVal afOldValue As Single, _
                                              ByRef afNewValue As Single, _
                                              ByVal aiOldUnit As eUnit, _
                                              ByVal aiNewUnit As eUnit) As Boolean


        Dim fScaleFactor As Single = CalculateScaleFactorSingle(aiOldUnit, aiNewUnit)
        Dim t As ConversionParameters

        If aiOldUnit = aiNewUnit Then
            afNewValue = afOldValue
            Return True
        End If
        ' Comparing with Nothing means comparing with 0. A factor of 2.5 turns 4 into 10 without
        ' native code, while a factor of 0 sends the pair to uncv_dll.
        If fScaleFactor <> Nothing Then
            afNewValue = afOldValue * fScaleFactor
            Return True
        Else
            t.iOldUnit = aiOldUnit
            t.iNewUnit = aiNewUnit
            t.fOldValue = afOldValue
            t.fNewValue = afNewValue
            If uncv_dll(t) = 1 Then
                ' afNewValue is written only when the native routine returns 1, so on failure the
                ' caller's value stays as it was passed in.
                afNewValue = t.fNewValue
                Return True
            Else
                Return False
            End If
        End If

    End Function

    Friend Overridable Function ConvertScalar(ByVal afOldValue As Double, _
                                              ByRef afNewValue As Double, _
                                              ByVal aiOldUnit As eUnit, _
                                              ByVal aiNewUnit As eUnit) As Boolean


        Dim fScaleFactor As Double = CalculateScaleFactorDouble(aiOldUnit, aiNewUnit)
        Dim t As ConversionParametersD

        If aiOldUnit = aiNewUnit Then
            afNewValue = afOldValue
            Return True
        End If
        If fScaleFactor <> Nothing Then
            afNewValue = afOldValue * fScaleFactor
            Return True
        Else
            t.iOldUnit = aiOldUnit
            t.iNewUnit = aiNewUnit
            t.fOldValue = afOldValue
            t.fNewValue = afNewValue
            If uncv_dll_dp(t) = 1 Then
                afNewValue = t.fNewValue
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Passes afValues as both source and ByRef target. For different units, the overload below
    ''' therefore replaces afValues with a newly built array holding the results.
    ''' </summary>
    Friend Overloads Function ConvertArray(ByRef afValues() As Single, _
                                           ByVal aiOldUnit As eUnit, _
                                           ByVal aiNewUnit As eUnit) As Boolean

        Return Me.ConvertArray(afValues, _
                               afValues, _
                               aiOldUnit, _
                               aiNewUnit)

    End Function
    Public Overloads Overridable Function ConvertArray(ByVal afOldValues() As Single, _
                                                       ByRef afNewValues() As Single, _
                                                       ByVal aiOldUnit As eUnit, _
                                                       ByVal aiNewUnit As eUnit) As Boolean

        Dim fScaleFactor As Single = CalculateScaleFactorSingle(aiOldUnit, aiNewUnit)
        Dim i As Int32

        If aiOldUnit = aiNewUnit Then
            ' When called through the in-place overload, both parameters are the same array and
            ' nothing is copied. Otherwise afNewValues is resized if it is Nothing or of another
            ' length, so it ends with exactly afOldValues.Length elements.
            If Object.ReferenceEquals(afOldValues, afNewValues) = False Then
                If afNewValues Is Nothing OrElse afOldValues.Length <> afNewValues.Length Then
                    ReDim afNewValues(afOldValues.Length - 1)
                End If
                Array.Copy(afOldValues, afNewValues, afOldValues.Length)
            End If
            Return True
        End If

        If fScaleFactor <> Nothing Then
            ' Results fill a fresh array that replaces afNewValues only after the loop; an empty
            ' afOldValues gives an empty result array.
            Dim fNewArr(afOldValues.Length - 1) As Single
            For i = 0 To afOldValues.Length - 1
                fNewArr(i) = afOldValues(i) * fScaleFactor
            Next i
            afNewValues = fNewArr
            Return True
        Else
            Dim fNewArr(afOldValues.Length - 1) As Single
            ' If the native routine reports failure, afNewValues keeps the array it held before
            ' the call.
            If uncvarr_dll(1, _
                           aiOldUnit, _
                           aiNewUnit, _
                           afOldValues.Length, _
                           afOldValues, _
                           fNewArr) = 1 Then

                afNewValues = fNewArr
                Return True
            Else
                Return False
            End If
        End If

    End Function
    ''' <summary>
    ''' Converts in place without consulting CalculateScaleFactorDouble, handing the same array to
    ''' the native routine as input and output with flag 0. An empty array returns False.
    ''' </summary>
    Public Overloads Overridable Function ConvertArray(ByRef afValues() As Double, _
                                                       ByVal aiOldUnit As eUnit, _
                                                       ByVal aiNewUnit As eUnit) As Boolean

        If aiOldUnit = aiNewUnit Then
            Return True
        End If

        If afValues.Length <> 0 AndAlso _
           uncvarr_dll_dp(0, _
                          aiOldUnit, _
                          aiNewUnit, _
                          afValues.Length, _
                          afValues, _
                          afValues) = 1 Then
            Return True
        End If

        Return False

    End Function
    Public Overloads Overridable Function ConvertArray(ByRef afOldValues() As Double, _
                                                       ByRef afNewValues() As Double, _
                                                       ByVal aiOldUnit As eUnit, _
                                                       ByVal aiNewUnit As eUnit) As Boolean

        ' Arrays of different length are refused before anything is written. Equal units copy the
        ' values, starting at afNewValues' lower bound.
        If afOldValues.Length <> afNewValues.Length Then Return False

        If aiOldUnit = aiNewUnit Then
            afOldValues.CopyTo(afNewValues, afNewValues.GetLowerBound(0))
            Return True
        End If

        ' Results go straight into the caller's afNewValues, which must already be allocated.
        ' Double arrays are blittable, so the marshaller pins them and the native writes land in
        ' the managed array.
        If uncvarr_dll_dp(1, _
                          aiOldUnit, _
                          aiNewUnit, _
                          afOldValues.Length, _
                          afOldValues, _
                          afNewValues) = 1 Then
            Return True
        End If

        Return False

    End Function

#End Region

End Class    'UnitCategory
