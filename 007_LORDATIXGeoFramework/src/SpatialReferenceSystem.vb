Option Explicit On
Option Strict On
Option Infer Off

Imports ProjNet.CoordinateSystems

''' <summary>
''' A coordinate reference system that Projection converts between, read from its well-known text.
''' KnownSpatialReferences creates the ones the program uses.
''' </summary>
Public NotInheritable Class SpatialReferenceSystem

   Friend ReadOnly Property CoordinateSystem As CoordinateSystem

   Friend Sub New(ByVal asWkt As String)
      CoordinateSystem = New CoordinateSystemFactory().CreateFromWkt(asWkt)
   End Sub

   Public Overrides Function ToString() As String
      Return CoordinateSystem.Name
   End Function

End Class
