Option Explicit On
Option Strict On
Option Infer Off

''' <summary>
''' Holds the output of a conversion over many points, with X(i) and Y(i) forming the i-th pair.
''' </summary>
Public Structure ArrayResult

#Region "Public Members"
   Public X As Double()
   Public Y As Double()
   Public Result As eConversionResult
   Public Exception As Exception
   ''' <summary>
   ''' The reference system that X and Y are in after a conversion.
   ''' </summary>
   Public SpatialReference As SpatialReferenceSystem
#End Region

   Public ReadOnly Property Length As Integer
      Get
         Return X.Length
      End Get
   End Property

#Region "Constructors"
   ''' <summary>
   ''' Gives both arrays aiSize zero-filled elements; aiSize 0 gives empty arrays.
   ''' </summary>
   Public Sub New(ByVal aiSize As Integer)
      X = New Double(aiSize - 1) {}
      Y = New Double(aiSize - 1) {}
   End Sub

   ''' <summary>
   ''' Holds the given arrays themselves, not copies.
   ''' </summary>
   Public Sub New(ByVal afX As Double(), ByVal afY As Double())
      X = afX
      Y = afY
   End Sub

#End Region

End Structure
