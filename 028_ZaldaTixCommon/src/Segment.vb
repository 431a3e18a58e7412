''' <summary>
''' Describes a stretch of a profile by start and stop sample indices, a GUID key and an optional
''' route of points, and formats its location range using a file's distance unit. SegmentStats adds
''' per-segment results and flags. It can also shift both indices by an offset while keeping a
''' running total of the shift, and can test overlap with an index range.
''' </summary>
Public Class Segment

#Region " Member Variables "

  ''' <summary>
  ''' Each new segment gets a fresh GUID key; derived classes can replace it through the protected
  ''' setter.
  ''' </summary>
  Private msKey As String = CreateGUID()
  Private miStartIndex As New LORDATIX.Properties.TGInt32(0, String.Empty)
  Private miStopIndex As New LORDATIX.Properties.TGInt32(0, String.Empty)
  Private moRoute As New Collections.ObjectModel.Collection(Of System.Windows.Point)

#End Region
#Region " Constructor "

  Friend Sub New()
  End Sub

#End Region
#Region " Properties "

  Public Property Key() As String
    Get
      Return Me.msKey
    End Get
    Protected Set(ByVal value As String)
      Me.msKey = value
    End Set
  End Property

  Public Overridable ReadOnly Property StartIndex() As LORDATIX.Properties.TGInt32
    Get
      Return miStartIndex
    End Get
  End Property
  Public Overridable ReadOnly Property StopIndex() As LORDATIX.Properties.TGInt32
    Get
      Return miStopIndex
    End Get
  End Property

  Public ReadOnly Property Route() As IList(Of System.Windows.Point)
    Get
      Return moRoute
    End Get
  End Property

#End Region
#Region " Method "

  ''' <summary>
  ''' Indices are turned into locations through the given file, so it must be the file the indices
  ''' refer to. Both ends use that file's distance unit format and are joined by HYPHEN.
  ''' </summary>
  Public Overloads Function ToString(ByVal aoFile As LORDATIX.Profiles.File) As String
    Dim oNumberFormatInfo As System.Globalization.NumberFormatInfo = CreateNumberFormatInfo(DirectCast(aoFile.Distance, LORDATIX.Properties.IPropertyNumeric).Unit.ID)
    Return GetLocationValue(aoFile, StartIndex.GetValue).ToString("F", oNumberFormatInfo) & HYPHEN &
           GetLocationValue(aoFile, StopIndex.GetValue).ToString("F", oNumberFormatInfo)
  End Function

#End Region

End Class

''' <summary>
''' Segment with a computed length and value, validity, exclusion and threshold flags, and the index
''' of a parent segment.
''' </summary>
Public NotInheritable Class SegmentStats
  Inherits Segment

#Region " Member Variables "

  Private miAddedOffset As Integer
  Private moLength As LORDATIX.Properties.TGSingle
  Private moValue As LORDATIX.Properties.TGSingle
  Private mbValid As Boolean
  Private mbLeaveOut As Boolean
  Private miParentSegmentIndex As Integer
  Private mbExceedsThreshold As Boolean

#End Region
#Region " Constructor "

  Friend Sub New()
    MyBase.New()
    Length = New LORDATIX.Properties.TGSingle(0, String.Empty)
    Value = New LORDATIX.Properties.TGSingle(0, String.Empty)
  End Sub

#End Region
#Region " Properties "

  Friend Property AddedOffset() As Integer
    Get
      Return miAddedOffset
    End Get
    Set(ByVal Value As Integer)
      miAddedOffset = Value
    End Set
  End Property

  Public Property Length() As LORDATIX.Properties.TGSingle
    Get
      Return moLength
    End Get
    Set(ByVal Value As LORDATIX.Properties.TGSingle)
      moLength = Value
    End Set
  End Property
  Public Property Value() As LORDATIX.Properties.TGSingle
    Get
      Return moValue
    End Get
    Set(ByVal Value As LORDATIX.Properties.TGSingle)
      moValue = Value
    End Set
  End Property

  Public Property Valid() As Boolean
    Get
      Return mbValid
    End Get
    Set(ByVal Value As Boolean)
      mbValid = Value
    End Set
  End Property

  Public Property LeaveOut() As Boolean
    Get
      Return mbLeaveOut
    End Get
    Set(ByVal Value As Boolean)
      mbLeaveOut = Value
    End Set
  End Property

  Friend Property ParentSegmentIndex() As Integer
    Get
      Return miParentSegmentIndex
    End Get
    Set(ByVal Value As Integer)
      miParentSegmentIndex = Value
    End Set
  End Property

  Public Property ExceedsThreshold() As Boolean
    Get
      Return mbExceedsThreshold
    End Get
    Set(ByVal Value As Boolean)
      mbExceedsThreshold = Value
    End Set
  End Property

#End Region
#Region " Methods "
  ''' <summary>
  ''' Shifts both ends and adds to the running total, e.g. start 10, stop 20 and offset 5 give 15–25
  ''' with AddedOffset 5. A later offset of −5 restores the indices and brings AddedOffset back to
  ''' 0.
  ''' </summary>
  Public Sub AddLocationOffset(ByVal aiValue As Integer)
    StartIndex.Add(aiValue)
    StopIndex.Add(aiValue)
    AddedOffset += aiValue
  End Sub

  ''' <summary>
  ''' True when the segment shares at least one index with the inclusive range, not only when it
  ''' lies fully inside it. Segment 10–20 against 20–30 gives True; against 21–30 it gives False.
  ''' </summary>
  Friend Function IsContainedIn(ByVal aiStartIndex As Integer, ByVal aiStopIndex As Integer) As Boolean
    Return (StartIndex.GetValue <= aiStopIndex AndAlso StopIndex.GetValue >= aiStartIndex)
  End Function

  ''' <summary>
  ''' Only Length and Value carry units; the indices are sample positions and stay unchanged.
  ''' </summary>
  Friend Sub SetUnitSystem(ByVal abUsingMetric As Boolean)
    DirectCast(Me.Length, LORDATIX.Properties.IPropertyNumeric).SetUnitSystem(abUsingMetric)
    DirectCast(Me.Value, LORDATIX.Properties.IPropertyNumeric).SetUnitSystem(abUsingMetric)
  End Sub


#End Region

End Class
