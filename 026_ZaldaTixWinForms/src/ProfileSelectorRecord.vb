' Holds one selectable entry, a whole file or one profile in it, together with its settings, and
' defines how entries sort. Key joins FileKey and ProfileKey into one identifier. CompareTo orders
' entries by FileName first. It then orders them by the channel type that the application's
' current project records for each entry's profile.
Option Strict On

Namespace ZaldaTix.WinForms
Friend NotInheritable Class ProfileSelectorRecord
  Implements IComparable(Of ProfileSelectorRecord)

#Region "Private Fields"

  ''' <summary>
  ''' String fields start as String.Empty rather than Nothing, so Key and CompareTo can read Length
  ''' on a record whose keys were never set.
  ''' </summary>
  Private _fileName As String = String.Empty
  Private _availableLocations As String = String.Empty
  Private _apply250Filter As Boolean
  Private _basis As Boolean
  Private _profileSelected As Boolean
  Private _Interval As Single
  Private _Filter As String = String.Empty
  Private _ProfileKey As String = String.Empty
  Private _FileKey As String = String.Empty
  Private _ProfileName As String = String.Empty
  Private _run As String = String.Empty
  Private _section As LORDATIX.Profiles.Section

#End Region ' Private Fields

#Region " Public Properties "

  Public Property Apply250Filter() As Boolean
    Get
      Return Me._apply250Filter
    End Get
    Set(ByVal value As Boolean)
      Me._apply250Filter = value
    End Set
  End Property

  Public Property AvailableLocations() As String
    Get
      Return Me._availableLocations
    End Get
    Set(ByVal value As String)
      Me._availableLocations = value
    End Set
  End Property

  Public Property Run() As String
    Get
      Return Me._run
    End Get
    Set(ByVal value As String)
      Me._run = value
    End Set
  End Property

  Public Property Basis() As Boolean
    Get
      Return Me._basis
    End Get
    Set(ByVal value As Boolean)
      Me._basis = value
    End Set
  End Property

  Public Property ProfileSelected() As Boolean
    Get
      Return Me._profileSelected
    End Get
    Set(ByVal value As Boolean)
      Me._profileSelected = value
    End Set
  End Property

  Public Property FileName() As String
    Get
      Return Me._fileName
    End Get
    Set(ByVal value As String)
      Me._fileName = value
    End Set
  End Property

  Public Property Filter() As String
    Get
      Return Me._Filter
    End Get
    Set(ByVal value As String)
      Me._Filter = value
    End Set
  End Property

  Public Property Interval() As Single
    Get
      Return Me._Interval
    End Get
    Set(ByVal value As Single)
      Me._Interval = value
    End Set
  End Property

  Public Property ProfileKey() As String
    Get
      Return Me._ProfileKey
    End Get
    Set(ByVal value As String)
      Me._ProfileKey = value
    End Set
  End Property

  Public Property FileKey() As String
    Get
      Return Me._FileKey
    End Get
    Set(ByVal value As String)
      Me._FileKey = value
    End Set
  End Property

  Public Property ProfileName() As String
    Get
      Return Me._ProfileName
    End Get
    Set(ByVal value As String)
      Me._ProfileName = value
    End Set
  End Property

  ''' <summary>
  ''' Returns FileKey alone when ProfileKey is empty, otherwise both joined by a colon: FileKey "F1"
  ''' with ProfileKey "P2" gives "F1:P2", while FileKey "F1" with no profile gives "F1".
  ''' </summary>
  Public ReadOnly Property Key() As String
    Get
      If Me._ProfileKey.Length = 0 Then
        Return Me._FileKey
      Else
        Return Me._FileKey & ":" & Me._ProfileKey
      End If
    End Get
  End Property

  Public Property Section() As LORDATIX.Profiles.Section
    Get
      Return Me._section
    End Get
    Set(ByVal value As LORDATIX.Profiles.Section)
      Me._section = value
    End Set
  End Property

#End Region ' Public Properties

#Region " Public Methods "

  ''' <summary>
  ''' Orders first by FileName under current-culture rules; FileKey plays no part in this step, only
  ''' in the channel-type lookup further down.
  ''' </summary>
  Public Function CompareTo(ByVal other As ProfileSelectorRecord) As Integer Implements IComparable(Of ProfileSelectorRecord).CompareTo
    Dim compareResult As Integer = String.Compare(Me.FileName, other.FileName, StringComparison.CurrentCulture)
    ' Within one FileName, records whose ProfileKeys match, including both being empty, compare
    ' equal before any project lookup happens.
    If compareResult = 0 Then
      If Me.ProfileKey.Length = 0 AndAlso other.ProfileKey.Length = 0 Then
        Return 0
      ElseIf Me.ProfileKey = other.ProfileKey Then
        Return 0
      Else
        ' Channel types are read from the application's current project by each record's FileKey
        ' and ProfileKey, so the sort result depends on that project's contents at the time of
        ' sorting.
        Dim myType As LORDATIX.Profiles.eChannelType = CType(Common.Application.Project.Files(Me.FileKey).Profiles(Me.ProfileKey).Type.GetValue, LORDATIX.Profiles.eChannelType)
        Dim theirType As LORDATIX.Profiles.eChannelType = CType(Common.Application.Project.Files(other.FileKey).Profiles(other.ProfileKey).Type.GetValue, LORDATIX.Profiles.eChannelType)
        If myType = theirType Then
          Return 0
        End If
        ' Ranks Left, then Center, then Right, then Undefined: for example myType Center against
        ' theirType Left gives 1, placing the Left record first, and Right against Undefined gives
        ' -1.
        Select Case myType
          Case LORDATIX.Profiles.eChannelType.Left
            Return -1
          Case LORDATIX.Profiles.eChannelType.Center
            If theirType = LORDATIX.Profiles.eChannelType.Left Then
              Return 1
            Else
              Return -1
            End If
          Case LORDATIX.Profiles.eChannelType.Right
            If theirType = LORDATIX.Profiles.eChannelType.Left OrElse theirType = LORDATIX.Profiles.eChannelType.Center Then
              Return 1
            Else
              Return -1
            End If
          Case LORDATIX.Profiles.eChannelType.Undefined
            If theirType <> LORDATIX.Profiles.eChannelType.Undefined Then
              Return 1
            Else
              Return -1
            End If
        End Select
        ' Channel type values not named in the Select Case compare equal to every other type.
        Return 0
      End If

    Else
      Return compareResult
    End If
  End Function

#End Region ' Public Methods

End Class
End Namespace
