''' <summary>
''' Mutable point with double X and Y coordinates; because it is a structure, assignments copy it,
''' so calling Offset on a copy leaves the original unchanged.
''' </summary>
Public Structure PointD

  Public Sub New(ByVal afX As Double, ByVal afY As Double)
    Me.mfX = afX : Me.mfY = afY
  End Sub 'New
  '--------------------------------------------------------------------------------------------------
  Private mfX, mfY As Double
  Public Property X() As Double
    Get
      Return Me.mfX
    End Get
    Set(ByVal afValue As Double)
      Me.mfX = afValue
    End Set
  End Property

  Public Property Y() As Double
    Get
      Return Me.mfY
    End Get
    Set(ByVal afValue As Double)
      Me.mfY = afValue
    End Set
  End Property

  Public ReadOnly Property IsEmpty() As Boolean
    Get
      ' Only the origin counts as empty; -0.0 equals 0, so (-0.0, 0) is empty too, while (0,
      ' 1E-300) is not.
      Return Me.X = 0 AndAlso Me.Y = 0
    End Get
  End Property

  Public Sub Offset(ByVal afX As Double, ByVal afY As Double)
    Me.mfX += afX : Me.mfY += afY
  End Sub 'Offset
  '--------------------------------------------------------------------------------------------------
End Structure 'PointD
