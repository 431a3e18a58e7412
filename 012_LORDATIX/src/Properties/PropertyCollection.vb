' Keeps properties keyed by their integer ID and builds the concrete property object for a
' requested eDataType, making itself the Parent of every property it adds. Properties report edits
' back through the Friend OnValueChanged and OnArrayValueChanged methods, which re-raise them as
' events only while AllowEvents is True. The two inherited data types first raise UnknownProperty
' so a handler can supply the object before a default is built. Clear disposes array properties
' before emptying the collection, and SetUnitSystem moves unit-bearing properties to their default
' metric or USCS unit.
Namespace Properties

    Public NotInheritable Class PropertyCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of Integer, IProperty)

#Region "Constructors"
#End Region

#Region "Variables"
        ''' <summary>
        ''' Starts True so change events flow from the first edit; setting it False mutes
        ''' ValueChanged and ArrayValueChanged but not Loaded.
        ''' </summary>
        Private mbAllowEvents As Boolean = True
#End Region

#Region "Properties"


        Public Property AllowEvents() As Boolean
            Get
                AllowEvents = mbAllowEvents
            End Get
            Set(ByVal Value As Boolean)
                mbAllowEvents = Value
            End Set
        End Property

#End Region

#Region "My Methods"

        ''' <summary>
        ''' Parent is assigned before storing so the property can route its change notifications
        ''' here; a second property with an ID already present is rejected by the keyed base
        ''' collection with an ArgumentException.
        ''' </summary>
        Public Overloads Sub Add(ByVal aoProperty As IProperty)
            aoProperty.Parent = Me
            MyBase.Add(aoProperty)
        End Sub

        ''' <summary>
        ''' The shorthand overloads fill a missing name or disk map path with an empty string and
        ''' all end in the four-argument overload.
        ''' </summary>
        Public Overloads Sub Add(ByVal aiID As Integer, ByVal aiDataType As eDataType)
            Add(aiID, "", aiDataType)
        End Sub

        Public Overloads Sub Add(ByVal aiID As Integer, ByVal aiDataType As eDataType, ByVal asDiskMapPath As String)
            Add(aiID, "", aiDataType, asDiskMapPath)
        End Sub

        Public Overloads Sub Add(ByVal aiID As Integer, ByVal asName As String, ByVal aiDataType As eDataType)
            Add(aiID, asName, aiDataType, "")
        End Sub

        ''' <summary>
        ''' Only the byte, double, DateTime, single and Int32 array types receive asDiskMapPath, so
        ''' a path given for a scalar or a string array is ignored.
        ''' </summary>
        Public Overloads Sub Add(ByVal aiID As Integer, ByVal asName As String, ByVal aiDataType As eDataType, ByVal asDiskMapPath As String)

            Dim loProp As IProperty


            Select Case aiDataType

                Case eDataType.DTBoolean
                    loProp = New TGBoolean(aiID, asName)

                Case eDataType.DTByte
                    loProp = New TGByte(aiID, asName)

                Case eDataType.DTByteArray
                    loProp = New TGByteArray(aiID, asName, asDiskMapPath)

                Case eDataType.DTColor
                    loProp = New TGColor(aiID, asName)

                Case eDataType.DTDateTime
                    loProp = New TGDateTime(aiID, asName)

                Case eDataType.DTDouble
                    loProp = New TGDouble(aiID, asName)

                Case eDataType.DTDoubleArray
                    loProp = New TGDoubleArray(aiID, asName, asDiskMapPath)

                Case eDataType.DTInt32
                    loProp = New TGInt32(aiID, asName)

                Case eDataType.DTSingle
                    loProp = New TGSingle(aiID, asName)

                Case eDataType.DTString
                    loProp = New TGString(aiID, asName)

                Case eDataType.DTStringArray
                    loProp = New TGStringArray(aiID, asName)

                Case eDataType.DTDateTimeArray
                    loProp = New TGDateTimeArray(aiID, asName, asDiskMapPath)

                Case eDataType.DTSingleArray
                    loProp = New TGSingleArray(aiID, asName, asDiskMapPath)

                Case eDataType.DTInt32Array
                    loProp = New TGInt32Array(aiID, asName, asDiskMapPath)

                Case eDataType.DTInheritedInt32
                    ' loProp is still Nothing here and goes ByRef, so a handler may assign a ready
                    ' property; without one, a default is built from the ID alone, and asName
                    ' fills the name only when the property has none of its own.
                    RaiseEvent UnknownProperty(loProp, aiID)
                    If loProp Is Nothing Then loProp = New TGInheritedInt32(aiID)
                    If String.IsNullOrEmpty(loProp.Name) AndAlso Not String.IsNullOrEmpty(asName) Then
                        loProp.Name = asName
                    End If

                Case eDataType.DTInheritedByte
                    RaiseEvent UnknownProperty(loProp, aiID)
                    If loProp Is Nothing Then loProp = New TGInheritedByte(aiID)
                    If String.IsNullOrEmpty(loProp.Name) AndAlso Not String.IsNullOrEmpty(asName) Then
                        loProp.Name = asName
                    End If

            End Select

            loProp.Parent = Me
            ' Resolves to the IProperty overload, which stores the property under its ID.
            Add(loProp)

        End Sub

        ''' <summary>
        ''' Walks a reversed copy of the items, disposing each array property once because Select
        ''' Case True stops at the first matching branch; scalar properties are removed without
        ''' disposal.
        ''' </summary>
        Public Overloads Sub Clear()
            For Each loProp As IProperty In Me.Reverse
                Select Case True
                    Case TypeOf loProp Is IPropertyArray
                        DirectCast(loProp, IPropertyArray).Dispose()
                    Case TypeOf loProp Is IPropertyNumericArray
                        DirectCast(loProp, IPropertyNumericArray).Dispose()
                End Select
            Next
            MyBase.Clear()
        End Sub

        ''' <summary>
        ''' For each property with units, converts its values (the True argument) to the default
        ''' unit of the chosen system, skipping properties with no default and those already in that
        ''' unit so values are not converted twice.
        ''' </summary>
        Public Sub SetUnitSystem(abMetric As Boolean)
            For Each loProp As IProperty In Me
                If loProp.HasUnits Then
                    With CType(loProp, IPropertyNumeric)
                        If abMetric Then
                            If .DefaultMetricUnit IsNot Nothing AndAlso .Unit.ID <> .DefaultMetricUnit.ID Then
                                .SetUnit(.DefaultMetricUnit, True)
                            End If
                        Else
                            If .DefaultUSCSUnit IsNot Nothing AndAlso .Unit.ID <> .DefaultUSCSUnit.ID Then
                                .SetUnit(.DefaultUSCSUnit, True)
                            End If
                        End If
                    End With
                End If
            Next
        End Sub

#End Region

#Region "Events"

        Public Event ArrayValueChanged(ByVal aiID As Integer, ByVal aiIndex As Integer)

        Public Event ValueChanged(ByVal aiID As Integer)
        ''' <summary>
        ''' ByRef lets a handler replace the property that the Add overload will store.
        ''' </summary>
        Public Event UnknownProperty(ByRef aoProperty As IProperty, ByVal aiID As Integer)
        Public Event Loaded()

        ''' <summary>
        ''' Called by properties of this collection; the index is -1 when the whole array changed.
        ''' </summary>
        Friend Sub OnArrayValueChanged(ByVal aiID As Integer, ByVal aiIndex As Integer)
            If mbAllowEvents Then RaiseEvent ArrayValueChanged(aiID, aiIndex)
        End Sub

        Friend Sub OnValueChanged(ByVal aiID As Integer)
            If mbAllowEvents Then RaiseEvent ValueChanged(aiID)
        End Sub

        ''' <summary>
        ''' Raised regardless of AllowEvents, whenever the caller decides loading has finished.
        ''' </summary>
        Public Sub OnLoaded()
            RaiseEvent Loaded()
        End Sub

#End Region

        ''' <summary>
        ''' Items are looked up by the ID seen when they were added, so an ID should stay fixed
        ''' while its property is held here.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal item As IProperty) As Integer
            Return item.ID
        End Function
    End Class

End Namespace
