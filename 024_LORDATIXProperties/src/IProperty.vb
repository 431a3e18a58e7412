''' -----------------------------------------------------------------------------
''' <summary>
    ''' Base class for all property classes.
''' </summary>
''' -----------------------------------------------------------------------------
Public MustInherit Class IProperty
    Private miID As Integer
    Private miDataType As eDataType
    Private msName As String
    Private mbIsArray As Boolean
    Private mbHasUnits As Boolean
    Private mbHasRange As Boolean
    Private moParent As PropertyCollection
    ''' <summary>
    ''' Stack read by Ready. This class only ever pushes False, so any True level has to be pushed
    ''' by a derived class through moReady.
    ''' </summary>
    Protected moReady As New Stack(Of Boolean)

#Region "  New"
    Protected Sub New()

    End Sub
#End Region

#Region "  Events"
    ''' <summary>
    ''' This decorates subs in a collection when they respond to the ArrayValueChanged event.
    ''' </summary>
    ''' <param name="aiID">The ID of the property that changed.</param>
    ''' <param name="aiIndex">The array index of the element that changed, if -1 then the array was likely resized.</param>
    Public Event ArrayValueChanged(ByVal aiID As Integer, ByVal aiIndex As Integer)

    ''' <summary>
    ''' This decorates subs in a collection when they respond to the ValueChanged event.
    ''' </summary>
    ''' <param name="aiID">The ID of the property that changed.</param>
    Public Event ValueChanged(ByVal aiID As Integer)

#End Region

#Region "  Properties"

    Public Property DataType() As eDataType
        Get
            Return miDataType
        End Get
        Protected Set(Value As eDataType)
            miDataType = Value
        End Set
    End Property

    Protected Property HasRange() As Boolean
        Get
            Return mbHasRange
        End Get
        Set(Value As Boolean)
            mbHasRange = Value
        End Set
    End Property

    Public Property HasUnits() As Boolean
        Get
            Return mbHasUnits
        End Get
        Protected Set(Value As Boolean)
            mbHasUnits = Value
        End Set
    End Property

    Public Property IsArray() As Boolean
        Get
            Return mbIsArray
        End Get
        Protected Set(Value As Boolean)
            mbIsArray = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(Value As String)
            msName = Value
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return Me.miID
        End Get
        Set(Value As Integer)
            Me.miID = Value
        End Set
    End Property

    ''' <summary>
    ''' The PropertyCollection that contains this object.
    ''' </summary>
    ''' <remarks>Initialized by the parent property collection and typically not for outside use.</remarks>
    Friend Property Parent As PropertyCollection
        Get
            Return Me.moParent
        End Get
        Set(Value As PropertyCollection)
            Me.moParent = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting False pushes a level and setting True pops one, so each suspend must be paired with
    ''' exactly one resume. Peek and Pop throw on an empty stack.
    ''' </summary>
    Public Property Ready As Boolean
        Get
            Return moReady.Peek()
        End Get
        Set(Value As Boolean)
            If Value = True Then
                moReady.Pop()
            Else
                moReady.Push(False)
            End If
        End Set
    End Property
#End Region

#Region "  Methods"

    ''' <summary>
    ''' Nothing is sent while Ready is False. Inside a collection the parent is told instead, so
    ''' this object's own event is raised only when it has no parent. An index of -1 means the whole
    ''' array may have changed.
    ''' </summary>
    Protected Sub OnArrayValueChanged(ByVal aiIndex As Integer)
        If Me.Ready Then
            If moParent Is Nothing Then
                RaiseEvent ArrayValueChanged(Me.miID, aiIndex)
            Else
                moParent.OnArrayValueChanged(Me.miID, aiIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same routing as OnArrayValueChanged: the parent gets the change when there is one,
    ''' otherwise ValueChanged is raised here.
    ''' </summary>
    Protected Sub OnValueChanged()
        If Me.Ready Then
            If Parent Is Nothing Then
                RaiseEvent ValueChanged(miID)
            Else
                Parent.OnValueChanged(miID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Read may return fewer bytes than asked, so it is called until aiByteLength bytes are in the
    ''' buffer or the stream ends. Returns the count read; less than aiByteLength means a short stream.
    ''' </summary>
    Protected Shared Function ReadBytes(ByVal aoStream As IO.Stream, ByVal abyBuffer() As Byte, ByVal aiByteLength As Integer) As Integer
        Dim liRead As Integer = 0
        Dim liCount As Integer
        Do While liRead < aiByteLength
            liCount = aoStream.Read(abyBuffer, liRead, aiByteLength - liRead)
            If liCount = 0 Then Exit Do
            liRead += liCount
        Loop
        Return liRead
    End Function

#End Region

End Class
