Option Explicit On
Option Strict On
Option Infer Off

Imports ProjNet.CoordinateSystems.Transformations

''' <summary>
''' Converts coordinates from one spatial reference system to another. X is longitude or easting
''' and Y is latitude or northing. The work is handed on to ProjNET.
''' </summary>
Public NotInheritable Class Projection

   Private Sub New()
   End Sub

   ''' <summary>
   ''' The point count comes from afX only, so afY must have at least as many elements. Any
   ''' exception, including one from a short afY or a missing reference system, is caught and
   ''' returned in the result rather than thrown; the result then holds no coordinates.
   ''' </summary>
   Public Shared Function ArrayConversion(ByVal afX() As Double, ByVal afY() As Double,
                                          ByVal aoSource As SpatialReferenceSystem, ByVal aoTarget As SpatialReferenceSystem) As ArrayResult
      Dim loReturn As ArrayResult
      Try
         loReturn = New ArrayResult(afX.Length)
         Array.Copy(afX, loReturn.X, afX.Length)
         Array.Copy(afY, loReturn.Y, afX.Length)
         Transform(aoSource, aoTarget, loReturn.X, loReturn.Y)
         loReturn.SpatialReference = aoTarget
         loReturn.Result = eConversionResult.Success
      Catch loError As Exception
         loReturn = New ArrayResult()
         loReturn.Exception = loError
      End Try

      Return loReturn
   End Function

   ''' <summary>
   ''' On an exception, X, Y and Result keep their default values and only Exception is set.
   ''' </summary>
   Public Shared Function ScalarConversion(ByVal afX As Double, ByVal afY As Double,
                                           ByVal aoSource As SpatialReferenceSystem, ByVal aoTarget As SpatialReferenceSystem) As ScalarResult
      Dim loReturn As ScalarResult
      Try
         Dim lfX() As Double = {afX}
         Dim lfY() As Double = {afY}
         Transform(aoSource, aoTarget, lfX, lfY)
         loReturn.X = lfX(0)
         loReturn.Y = lfY(0)
         loReturn.Result = eConversionResult.Success
      Catch loError As Exception
         loReturn.Exception = loError
      End Try

      Return loReturn
   End Function

   ''' <summary>
   ''' Converts the arrays in place. Returns False, with the arrays unchanged, when the conversion
   ''' fails.
   ''' </summary>
   Public Shared Function ConvertArray(ByVal aoSource As SpatialReferenceSystem, ByVal aoTarget As SpatialReferenceSystem,
                                       ByVal afX() As Double, ByVal afY() As Double) As Boolean
      Dim loResult As ArrayResult = ArrayConversion(afX, afY, aoSource, aoTarget)
      If loResult.Result <> eConversionResult.Success Then Return False
      Array.Copy(loResult.X, afX, afX.Length)
      Array.Copy(loResult.Y, afY, afX.Length)
      Return True
   End Function

   Private Shared Sub Transform(ByVal aoSource As SpatialReferenceSystem, ByVal aoTarget As SpatialReferenceSystem,
                                ByVal afX() As Double, ByVal afY() As Double)
      Dim loTransform As MathTransform = New CoordinateTransformationFactory().CreateFromCoordinateSystems(aoSource.CoordinateSystem, aoTarget.CoordinateSystem).MathTransform
      For liIndex As Integer = 0 To afX.Length - 1
         Dim lfPoint() As Double = loTransform.Transform(New Double() {afX(liIndex), afY(liIndex)})
         afX(liIndex) = lfPoint(0)
         afY(liIndex) = lfPoint(1)
      Next
   End Sub

End Class
