Option Explicit On
Option Strict On
Option Infer Off

''' <summary>
''' The private constructor means this class holds only Shared members and cannot be created.
''' </summary>
Public NotInheritable Class Utils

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
         If (lfValue < -90.0#) OrElse (lfValue > 90.0#) Then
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
         If (lfValue < -180.0#) OrElse (lfValue > 180.0#) Then
            Return False
         End If
      Next

      Return True

   End Function

#End Region

End Class
