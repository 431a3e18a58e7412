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
#End Region

#Region "Constructors"
   ''' <summary>
   ''' Gives both arrays aiSize zero-filled elements; aiSize 0 gives empty arrays.
   ''' </summary>
   Friend Sub New(ByVal aiSize As Integer)
      X = New Double(aiSize - 1) {}
      Y = New Double(aiSize - 1) {}
   End Sub

#End Region

End Structure
