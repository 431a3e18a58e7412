Option Explicit On
Option Infer Off

''' <summary>
''' The private constructor means this class holds only Shared members and cannot be created.
''' </summary>
Public NotInheritable Class GeoUtils

#Region "Constructors"

   Private Sub New()
   End Sub

#End Region

#Region "Public Methods"
   ''' <summary>
   ''' Only checks that the number is between -90 and 90
   ''' </summary>
   ''' <param name="afValue">Value in decimal degrees.</param>
   Public Shared Function IsValidLatitude(ByVal afValue As Single) As Boolean

      ' Written as Not (>=) and Not (<=), so NaN fails both tests and returns False. Both
      ' bounds are included, so -90 and 90 are valid.
      If Not (afValue >= -90.0!) OrElse Not (afValue <= 90.0!) Then
         Return False
      Else
         Return True
      End If

   End Function
   ''' <summary>
   ''' Only checks that the number is between -90 and 90
   ''' </summary>
   ''' <param name="afValue">Value in decimal degrees.</param>
   Public Shared Function IsValidLatitude(ByVal afValue As Double) As Boolean

      ' The negated form makes NaN return False; -90 and 90 are valid.
      If Not (afValue >= -90.0#) OrElse Not (afValue <= 90.0#) Then
         Return False
      Else
         Return True
      End If

   End Function
   ''' <summary>
   ''' Only checks that the number is between -90 and 90.
   ''' </summary>
   ''' <param name="aiValue">Value in decimal degrees.</param>
   Public Shared Function IsValidLatitude(ByVal aiValue As Integer) As Boolean

      ' Both bounds are included, so -90 and 90 return True.
      If (aiValue < -90) OrElse (aiValue > 90) Then
         Return False
      Else
         Return True
      End If

   End Function
   ''' <summary>
   ''' Only checks that the number is between -180 and 180
   ''' </summary>
   ''' <param name="afValue">Value in decimal degrees.</param>
   Public Shared Function IsValidLongitude(ByVal afValue As Single) As Boolean

      ' The negated form makes NaN return False; -180 and 180 are valid.
      If Not (afValue >= -180.0!) OrElse Not (afValue <= 180.0!) Then
         Return False
      Else
         Return True
      End If

   End Function
   ''' <summary>
   ''' Only checks that the number is between -180 and 180.
   ''' </summary>
   ''' <param name="afValue">Value in decimal degrees.</param>
   Public Shared Function IsValidLongitude(ByVal afValue As Double) As Boolean

      ' The negated form makes NaN return False; -180 and 180 are valid.
      If Not (afValue >= -180.0#) OrElse Not (afValue <= 180.0#) Then
         Return False
      Else
         Return True
      End If

   End Function
   ''' <summary>
   ''' Only checks that the number is between -180 and 180.
   ''' </summary>
   ''' <param name="aiValue">Value in decimal degrees.</param>
   Public Shared Function IsValidLongitude(ByVal aiValue As Integer) As Boolean

      ' Both bounds are included, so -180 and 180 return True.
      If (aiValue < -180) OrElse (aiValue > 180) Then
         Return False
      Else
         Return True
      End If

   End Function
   ''' <summary>
   ''' Only checks that the array only contains values that are between -90 and 90.
   ''' </summary>
   ''' <param name="afValues">Array of values in decimal degrees.</param>
   Public Shared Function IsValidLatitudes(ByVal afValues As Double()) As Boolean

      ' afValues must not be Nothing. An empty array has no values to reject, so it returns
      ' True. The loop stops at the first value outside the range.
      For Each lfValue As Double In afValues
         If Not (lfValue >= -90.0#) OrElse Not (lfValue <= 90.0#) Then
            Return False
         End If
      Next

      Return True

   End Function
   ''' <summary>
   ''' Only checks that the array only contains values that are between -180 and 180.
   ''' </summary>
   ''' <param name="afValues">Array of values in decimal degress.</param>
   Public Shared Function IsValidLongitudes(ByVal afValues As Double()) As Boolean

      ' afValues must not be Nothing. An empty array returns True, and the loop stops at the
      ' first value outside the range.
      For Each lfValue As Double In afValues
         If Not (lfValue >= -180.0#) OrElse Not (lfValue <= 180.0#) Then
            Return False
         End If
      Next

      Return True

   End Function

   ''' <summary>
   ''' The hemisphere follows the mean latitude, so a set straddling the equator takes the side
   ''' of its mean, and a mean of exactly 0 counts as North. An empty array throws
   ''' InvalidOperationException from Average.
   ''' </summary>
   Public Shared Function HemisphereFromLatitudes(ByVal afValues As IEnumerable(Of Double)) As eHemisphere
      Dim lfAverageLatitude As Double = afValues.Average
      If lfAverageLatitude >= 0 Then Return eHemisphere.North
      Return eHemisphere.South
   End Function

   ''' <summary>
   ''' This follows the same rule as the Double overload, averaging in Single.
   ''' </summary>
   Public Shared Function HemisphereFromLatitudes(ByVal afValues() As Single) As eHemisphere
      Dim lfAverageLatitude As Single = afValues.Average
      If lfAverageLatitude >= 0 Then Return eHemisphere.North
      Return eHemisphere.South
   End Function

   ''' <summary>
   ''' The same rule for one latitude: 0 and above is North.
   ''' </summary>
   Public Shared Function HemisphereFromLatitude(ByVal afLatitude As Double) As eHemisphere
      If afLatitude >= 0 Then Return eHemisphere.North
      Return eHemisphere.South
   End Function

   Public Shared Function UTMZoneFromLongitude(ByVal afLongitude As Double) As Integer
      ' Zones are 6 degrees wide starting at -180. For -93: (-93 + 180) / 6 = 14.5, plus 1
      ' gives 15.5, and the floor is 15. The Double from Math.Floor is narrowed to Integer
      ' implicitly. Input is not wrapped, so 180 gives 61 and longitudes below -180 give 0
      ' or less.
      Return Math.Floor(1 + (afLongitude + 180) / 6)
   End Function

   Public Shared Function UTMZoneFromLongitudes(ByVal afLongitudes As IEnumerable(Of Double)) As Integer
      ' The mean ignores the antimeridian: points at 179 and -179 average to 0 and land in
      ' zone 31. An empty array throws InvalidOperationException from Average.
      Dim lfAverageLongitude As Double = afLongitudes.Average
      Return Math.Floor(1 + (lfAverageLongitude + 180) / 6)
   End Function

   Public Shared Function UTMZoneFromLongitudes(ByVal afLongitudes() As Single) As Integer
      Dim lfAverageLongitude As Single = afLongitudes.Average
      Return Math.Floor(1 + (lfAverageLongitude + 180) / 6)
   End Function

#End Region

End Class
