' Base classes for named, ID-tagged property values. IProperty holds identity, type flags and
' change notification. IPropertyNumeric adds unit handling and a per-instance number format.
' Subclasses call OnValueChanged or OnArrayValueChanged after a write; the notice goes to the
' owning PropertyCollection, or out through the property's own events if there is none. A stack of
' Boolean flags lets callers suspend notifications in nested fashion. Numeric properties need
' units from InitializeUnits or SetUnit before unit-dependent members such as SetUnitSystem read
' Unit.
Imports System.Globalization

Namespace Properties

    Public MustInherit Class IProperty

#Region "Attributes"

        Private miID As Integer
        Private miDataType As eDataType
        Private msName As String
        Private mbIsArray As Boolean
        Private mbHasUnits As Boolean
        Private mbHasRange As Boolean
        ''' <summary>
        ''' When set, change notifications are routed to this collection instead of being raised on
        ''' this property.
        ''' </summary>
        Private moParent As PropertyCollection

        ''' <summary>
        ''' Notification gate: subclass constructors push True as the base level, and Ready reads
        ''' the top entry. Setting Ready to False pushes and setting it to True pops, so suspensions
        ''' nest; for example, two False sets followed by one True still leaves False on top.
        ''' </summary>
        Protected moReady As New Stack(Of Boolean)

#End Region 'Attributes

#Region "Events"

        Public Event ArrayValueChanged(ByVal aiID As Integer, ByVal aiIndex As Integer)
        Public Event ValueChanged(ByVal aiID As Integer)

#End Region 'Events

#Region "Properties"

        Public Property DataType() As eDataType
            Get
                Return miDataType
            End Get
            Protected Set(ByVal Value As eDataType)
                miDataType = Value
            End Set
        End Property

        Protected Property HasRange() As Boolean
            Get
                Return mbHasRange
            End Get
            Set(ByVal Value As Boolean)
                mbHasRange = Value
            End Set
        End Property

        Public Property HasUnits() As Boolean
            Get
                Return mbHasUnits
            End Get
            Protected Set(ByVal Value As Boolean)
                mbHasUnits = Value
            End Set
        End Property

        Public Property IsArray() As Boolean
            Get
                Return mbIsArray
            End Get
            Protected Set(ByVal Value As Boolean)
                mbIsArray = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return msName
            End Get
            Set(ByVal Value As String)
                msName = Value
            End Set
        End Property

        Public Property ID() As Integer
            Get
                Return miID
            End Get
            Set(ByVal Value As Integer)
                miID = Value
            End Set
        End Property

        Friend Property Parent() As PropertyCollection
            Get
                Return moParent
            End Get
            Set(ByVal Value As PropertyCollection)
                moParent = Value
            End Set
        End Property

        Public Property Ready() As Boolean
            Get
                ' Peek needs at least one entry, which the subclass constructors supply by pushing
                ' True.
                Return moReady.Peek
            End Get
            Set(ByVal Value As Boolean)
                ' The assigned value is not stored; True only removes the most recent suspension,
                ' so each False must be paired with exactly one True.
                If Value Then
                    moReady.Pop()
                Else
                    moReady.Push(False)
                End If
            End Set
        End Property

#End Region 'Properties

#Region "Methods"

        Protected Sub OnArrayValueChanged(ByVal aiIndex As Integer)
            ' While suspended, changes are dropped rather than queued, and nothing is replayed
            ' when Ready becomes True again.
            If Ready Then
                ' Only parentless properties raise their own ArrayValueChanged; owned ones report
                ' through the collection, so handlers attached to the property itself do not fire.
                If moParent Is Nothing Then
                    RaiseEvent ArrayValueChanged(miID, aiIndex)
                Else
                    moParent.OnArrayValueChanged(miID, aiIndex)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same routing as OnArrayValueChanged, for scalar changes; the ID lets the receiver tell
        ''' which property changed.
        ''' </summary>
        Protected Sub OnValueChanged()
            If Ready Then
                If Parent Is Nothing Then
                    RaiseEvent ValueChanged(miID)
                Else
                    Parent.OnValueChanged(miID)
                End If
            End If
        End Sub

#End Region 'Methods

    End Class 'IProperty

    Public MustInherit Class IPropertyNumeric
        Inherits IProperty

#Region "Attributes"

        ''' <summary>
        ''' -1 means no explicit digit count, so UpdateDisplayFormat falls back to the current
        ''' unit's DecimalDigits.
        ''' </summary>
        Private miNumberDecimalDigits As Integer = -1
        Private moDefaultUSCSUnit As Unit
        Private moDefaultMetricUnit As Unit
        Private moUnit As Unit
        ''' <summary>
        ''' A CultureInfo built from the culture name yields a writable NumberFormatInfo, unlike the
        ''' possibly read-only current culture's, so the digit count can be changed here and by
        ''' callers; every user of this property's DisplayFormat shares this one object.
        ''' </summary>
        Private moDisplayFormat As NumberFormatInfo = New CultureInfo(CultureInfo.CurrentCulture.Name).NumberFormat

#End Region 'Attributes

#Region "Events"

        ''' <summary>
        ''' Raised by the protected SetUnit on every unit change, regardless of Ready.
        ''' </summary>
        Public Event UnitChanged()

#End Region 'Events

#Region "Properties"

        Public ReadOnly Property DisplayFormat() As NumberFormatInfo
            Get
                Return moDisplayFormat
            End Get
        End Property

        Public Property NumberDecimalDigits() As Integer
            Get
                Return miNumberDecimalDigits
            End Get
            Set(ByVal Value As Integer)
                ' The format is refreshed at once; assigning -1 reverts to the unit's digits only
                ' when units exist.
                miNumberDecimalDigits = Value
                UpdateDisplayFormat()
            End Set
        End Property

        Public Property DefaultMetricUnit() As Unit
            Get
                Return moDefaultMetricUnit
            End Get
            Set(ByVal Value As Unit)
                moDefaultMetricUnit = Value
            End Set
        End Property

        Public Property DefaultUSCSUnit() As Unit
            Get
                Return moDefaultUSCSUnit
            End Get
            Set(ByVal Value As Unit)
                moDefaultUSCSUnit = Value
            End Set
        End Property

        Public ReadOnly Property Unit() As Unit
            Get
                Return moUnit
            End Get
        End Property

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Resolves both defaults, then picks the current unit from the flag; this has to run
        ''' before SetUnitSystem, which reads all three units.
        ''' </summary>
        Public Sub InitializeUnits(ByVal abCurrentIsMetric As Boolean, ByVal aiDefaultUSCS As eUnit, ByVal aiDefaultMetric As eUnit)
            moDefaultUSCSUnit = UnitConversion.Unit(aiDefaultUSCS)
            moDefaultMetricUnit = UnitConversion.Unit(aiDefaultMetric)
            If abCurrentIsMetric Then
                moUnit = moDefaultMetricUnit
            Else
                moUnit = moDefaultUSCSUnit
            End If
            HasUnits = True
            UpdateDisplayFormat()
        End Sub

        Public Sub InitializeUnits(ByVal aiCurrent As eUnit, ByVal aiDefaultUSCS As eUnit, ByVal aiDefaultMetric As eUnit)
            moUnit = UnitConversion.Unit(aiCurrent)
            moDefaultUSCSUnit = UnitConversion.Unit(aiDefaultUSCS)
            moDefaultMetricUnit = UnitConversion.Unit(aiDefaultMetric)
            HasUnits = True
            UpdateDisplayFormat()
        End Sub

        ''' <summary>
        ''' One unit serves as current and both defaults, so SetUnitSystem never finds a difference
        ''' and never converts.
        ''' </summary>
        Public Sub InitializeUnits(ByVal aiCurrent As eUnit)
            moUnit = UnitConversion.Unit(aiCurrent)
            moDefaultUSCSUnit = moUnit
            moDefaultMetricUnit = moUnit
            HasUnits = True
            UpdateDisplayFormat()
        End Sub

        ''' <summary>
        ''' Copies unit setup and an explicit digit count from another numeric property; if the
        ''' source has no units, this property's units stay as they were, and a source digit count
        ''' of -1 leaves this one's count alone.
        ''' </summary>
        Public Sub InitializeUnits(ByVal aoProperty As IPropertyNumeric)

            If aoProperty.HasUnits Then
                moUnit = aoProperty.Unit
                moDefaultUSCSUnit = aoProperty.DefaultUSCSUnit
                moDefaultMetricUnit = aoProperty.DefaultMetricUnit
                HasUnits = True
            End If

            If aoProperty.NumberDecimalDigits <> -1 Then
                NumberDecimalDigits = aoProperty.NumberDecimalDigits
            End If

            UpdateDisplayFormat()

        End Sub

        ''' <summary>
        ''' Does nothing here; value conversion belongs to overrides such as the one in TGDouble,
        ''' which end by calling the protected SetUnit.
        ''' </summary>
        Public Overridable Sub SetUnit(ByVal aiNewUnit As eUnit, ByVal abConvert As Boolean)
        End Sub

        Public Sub SetUnit(ByVal Value As Unit, ByVal abConvert As Boolean)
            SetUnit(Value.ID, abConvert)
        End Sub

        ''' <summary>
        ''' Replaces the current unit without converting any value; eUnit.None clears units, so
        ''' UpdateDisplayFormat then leaves the format alone unless digits were set explicitly.
        ''' </summary>
        Protected Sub SetUnit(ByVal aiUnit As eUnit)

            If aiUnit = eUnit.None Then
                HasUnits = False
                moUnit = Nothing
            Else
                HasUnits = True
                moUnit = UnitConversion.Units(aiUnit)
            End If

            UpdateDisplayFormat()

            RaiseEvent UnitChanged()

        End Sub

        ''' <summary>
        ''' Moves to the requested system's default unit, passing True so overrides convert stored
        ''' values; does nothing when units are absent or already on that default.
        ''' </summary>
        Public Sub SetUnitSystem(ByVal abMetric As Boolean)

            If HasUnits Then

                If abMetric Then
                    If Unit.ID <> DefaultMetricUnit.ID Then
                        SetUnit(DefaultMetricUnit, True)
                    End If
                Else
                    If Unit.ID <> DefaultUSCSUnit.ID Then
                        SetUnit(DefaultUSCSUnit, True)
                    End If
                End If

            End If

        End Sub

        Private Sub UpdateDisplayFormat()

            ' An explicit NumberDecimalDigits wins over the unit's digits; for example, 3 explicit
            ' digits with a unit of 1 decimal formats with 3.
            If HasUnits Then
                If NumberDecimalDigits = -1 Then
                    moDisplayFormat.NumberDecimalDigits = Unit.DecimalDigits
                Else
                    moDisplayFormat.NumberDecimalDigits = NumberDecimalDigits
                End If
            Else
                ' With no units and no explicit count, the format keeps whatever digit count it
                ' already had.
                If NumberDecimalDigits <> -1 Then
                    moDisplayFormat.NumberDecimalDigits = NumberDecimalDigits
                End If
            End If

        End Sub

#End Region 'Methods

    End Class 'IPropertyNumeric

End Namespace
