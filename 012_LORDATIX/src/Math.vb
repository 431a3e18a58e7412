''' <summary>
''' Shared numeric helpers for parsing, pairwise averages, fit scoring and decimal truncation.
''' </summary>
Public NotInheritable Class Math

    Private Sub New()
        'static methods only
    End Sub

#Region "IsNumeric"

    ''' <summary>
    ''' TryParse here uses the current culture, so the decimal separator depends on the locale.
    ''' On failure, including for Nothing, afValue is set to 0 and False is returned.
    ''' </summary>
    Public Shared Function IsNumeric(ByVal asText As String, ByRef afValue As Single) As Boolean

        Return Single.TryParse(asText, afValue)

    End Function

    Public Shared Function IsNumeric(ByVal asText As String, ByRef afValue As Integer) As Boolean

        Return Integer.TryParse(asText, afValue)

    End Function

    Public Shared Function IsNumeric(ByVal asText As String, ByRef afValue As Double) As Boolean

        Return Double.TryParse(asText, afValue)

    End Function

    ''' <summary>
    ''' Parses only to test the text; the value is discarded.
    ''' </summary>
    Public Shared Function IsNumeric(ByVal asText As String) As Boolean

        Dim lfValue As Double
        Return Double.TryParse(asText, lfValue)

    End Function

#End Region

#Region "Average"

    ''' <summary>
    ''' calculate the average of two values
    ''' </summary>
    Public Shared Function Average(ByVal aiValue1 As Integer, ByVal aiValue2 As Integer) As Integer

        'returns the average of the two given values in a way
        'that avoids overflow
        Return aiValue1 + (aiValue2 - aiValue1) \ 2

    End Function

    ''' <summary>
    ''' calculate the average of two values
    ''' </summary>
    Public Shared Function Average(ByVal afValue1 As Single, ByVal afValue2 As Single) As Single

        'returns the average of the two given values in a way
        'that avoids overflow
        Return afValue1 + (afValue2 - afValue1) / 2

    End Function

    ''' <summary>
    ''' calculate the average of two values
    ''' </summary>
    Public Shared Function Average(ByVal afValue1 As Double, ByVal afValue2 As Double) As Double

        'returns the average of the two given values in a way
        'that avoids overflow
        Return afValue1 + (afValue2 - afValue1) / 2

    End Function

    ''' <summary>
    ''' calculate the average of two values
    ''' </summary>
    Public Shared Function Average(ByVal adValue1 As System.DateTime, ByVal adValue2 As System.DateTime) As System.DateTime

        'returns the average of the two given values in a way
        'that avoids overflow
        Return New System.DateTime(adValue1.Ticks + (adValue2.Ticks - adValue1.Ticks) \ 2)

    End Function

#End Region

#Region "CoefficientOfDetermination"

    ''' <summary>
    ''' calculate the coefficient of determination for an input array.
    ''' </summary>
    ''' <remarks>This routine assumes afObserved and afModeled are already normalized.</remarks>
    Public Shared Function CoefficientOfDetermination(ByVal afObserved As Single(), ByVal afModeled As Single()) As Single

        Dim lfRet As Single
        Dim lfAve As Single
        Dim lfSum1 As Single
        Dim lfSum2 As Single
        Dim lfTemp As Single

        ' Arrays of different length leave the result at 0.
        If afObserved.Length = afModeled.Length Then

            ' LINQ Average throws InvalidOperationException on an empty array. All sums are
            ' kept in Single.
            lfAve = afObserved.Average

            For liCtr As Integer = 0 To afObserved.Length - 1
                lfTemp = afObserved(liCtr) - lfAve
                lfSum1 = lfSum1 + lfTemp * lfTemp
            Next

            For liCtr As Integer = 0 To afObserved.Length - 1
                lfTemp = afObserved(liCtr) - afModeled(liCtr)
                lfSum2 = lfSum2 + lfTemp * lfTemp
            Next

            ' The result is 1 - lfSum2 / lfSum1 only when both sums are not NaN, lfSum1 is
            ' non-zero and lfSum2 <= lfSum1. Otherwise it stays 0, so it always lies in [0, 1]. For
            ' observed 1, 2, 3 and modeled 1, 2, 4, lfSum1 = 2 and lfSum2 = 1, so the result
            ' is 0.5.
            If Single.IsNaN(lfSum2) = False AndAlso lfSum2 >= 0 AndAlso Single.IsNaN(lfSum1) = False AndAlso lfSum1 <> 0 AndAlso lfSum2 <= lfSum1 Then
                lfTemp = 1 - lfSum2 / lfSum1
                lfRet = lfTemp
            End If
        End If

        CoefficientOfDetermination = lfRet

    End Function

#End Region

#Region "Truncate"

    ''' <summary>
    ''' truncates the value to the given number of decimal places
    ''' </summary>
    Public Shared Function Truncate(ByVal afValue As Single, ByVal aiNumDecimals As Integer) As Single

        If aiNumDecimals = 0 Then
            Return CSng(System.Math.Truncate(CDbl(afValue)))
        End If

        ' afValue is widened to Double before scaling, so the Single's own binary value is
        ' what gets truncated.
        Dim lfTen2The As Double = System.Math.Pow(10, aiNumDecimals)
        Return CSng(System.Math.Truncate(afValue * lfTen2The) / lfTen2The)

    End Function

    ''' <summary>
    ''' truncates the value to the given number of decimal places
    ''' </summary>
    Public Shared Function Truncate(ByVal afValue As Double, ByVal aiNumDecimals As Integer) As Double

        If aiNumDecimals = 0 Then
            Return System.Math.Truncate(afValue)
        End If

        ' Truncation is toward zero and acts on the binary value. 3.789 with 2 decimals gives
        ' 3.78, and -3.789 gives -3.78. 0.29 gives 0.28 because 0.29 * 100 is just under 29. A
        ' negative count truncates to tens, so 1234 with -1 gives 1230.
        Dim lfTen2The As Double = System.Math.Pow(10, aiNumDecimals)
        Return System.Math.Truncate(afValue * lfTen2The) / lfTen2The

    End Function

#End Region

End Class
