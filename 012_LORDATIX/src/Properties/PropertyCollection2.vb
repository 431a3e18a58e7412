' Holds properties keyed by ID and builds concrete property objects from an eDataType. It also
' relays value-change and load notifications to listeners. OnValueChanged raises PropertyChanged
' only while AllowChangeNotifications is True. Clear disposes memory-mapped array properties
' before emptying the collection. SetUnitSystem moves every unit-bearing property to its metric or
' USCS default.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

Namespace Properties
    Friend NotInheritable Class PropertyCollection2
        Inherits KeyedCollection(Of Integer, IProperty)
        Implements INotifyCollectionChanged

        Public Event PropertyChanged(ByVal aiID As Integer)
        Public Event Loaded()
        Public Event CollectionChanged As System.Collections.Specialized.NotifyCollectionChangedEventHandler _
            Implements System.Collections.Specialized.INotifyCollectionChanged.CollectionChanged

        Private _AllowChangeNotifications As Boolean

        Public Sub New()
            Me.AllowChangeNotifications = True
        End Sub

        Public Property AllowChangeNotifications As Boolean
            Get
                Return Me._AllowChangeNotifications
            End Get
            Set(value As Boolean)
                Me._AllowChangeNotifications = value
            End Set
        End Property

        ''' <summary>
        ''' Keys come from GetKeyForItem, so adding a second property with an existing ID makes
        ''' KeyedCollection throw ArgumentException.
        ''' </summary>
        Public Overloads Sub Add(ByVal aoProperty As IProperty)
            MyBase.Add(aoProperty)
        End Sub

        Public Overloads Sub Add(ByVal aiID As Integer, ByVal aiDataType As eDataType)
            Me.Add(aiID, "", aiDataType)
        End Sub

        Public Overloads Sub Add(ByVal aiID As Integer, ByVal aiDataType As eDataType, ByVal asDiskMapPath As String)
            Me.Add(aiID, "", aiDataType, asDiskMapPath)
        End Sub

        ''' <summary>
        ''' Missing names and paths default to empty strings. For TGByteArray2, an empty path means
        ''' an unmapped in-memory array.
        ''' </summary>
        Public Overloads Sub Add(ByVal aiID As Integer, ByVal asName As String, ByVal aiDataType As eDataType)
            Me.Add(aiID, asName, aiDataType, "")
        End Sub

        ''' <summary>
        ''' Only the byte, Double, DateTime, Single and Int32 array types receive the disk map path.
        ''' The inherited types take only an ID, so their name is set afterwards. A data type with
        ''' no Case leaves loNewProperty as Nothing, and adding it fails when GetKeyForItem reads
        ''' its ID.
        ''' </summary>
        Public Overloads Sub Add(ByVal aiID As Integer, ByVal asName As String, ByVal aiDataType As eDataType, ByVal asDiskMapPath As String)
            Dim loNewProperty As IProperty = Nothing

            Select Case aiDataType
                Case eDataType.DTBoolean
                    loNewProperty = New TGBoolean(aiID, asName)
                Case eDataType.DTByte
                    loNewProperty = New TGByte(aiID, asName)
                Case eDataType.DTByteArray
                    loNewProperty = New TGByteArray2(aiID, asName, asDiskMapPath)
                Case eDataType.DTColor
                    loNewProperty = New TGColor(aiID, asName)
                Case eDataType.DTDateTime
                    loNewProperty = New TGDateTime(aiID, asName)
                Case eDataType.DTDouble
                    loNewProperty = New TGDouble(aiID, asName)
                Case eDataType.DTDoubleArray
                    loNewProperty = New TGDoubleArray(aiID, asName, asDiskMapPath)
                Case eDataType.DTInt32
                    loNewProperty = New TGInt32(aiID, asName)
                Case eDataType.DTSingle
                    loNewProperty = New TGSingle(aiID, asName)
                Case eDataType.DTString
                    loNewProperty = New TGString(aiID, asName)
                Case eDataType.DTStringArray
                    loNewProperty = New TGStringArray(aiID, asName)
                Case eDataType.DTDateTimeArray
                    loNewProperty = New TGDateTimeArray(aiID, asName, asDiskMapPath)
                Case eDataType.DTSingleArray
                    loNewProperty = New TGSingleArray(aiID, asName, asDiskMapPath)
                Case eDataType.DTInt32Array
                    loNewProperty = New TGInt32Array(aiID, asName, asDiskMapPath)
                Case eDataType.DTInheritedInt32
                    loNewProperty = New TGInheritedInt32(aiID)
                    loNewProperty.Name = asName
                Case eDataType.DTInheritedByte
                    loNewProperty = New TGInheritedByte(aiID)
                    loNewProperty.Name = asName
            End Select

            Me.Add(loNewProperty)
        End Sub

        ''' <summary>
        ''' Reverse walks a reversed copy, so the most recently added properties are disposed first.
        ''' This hides the base Clear rather than overriding it, so disposal runs only when Clear is
        ''' called through a PropertyCollection2 reference.
        ''' </summary>
        Public Overloads Sub Clear()
            For Each loProp As IProperty In Me.Reverse
                ' Do in this order to clean up from the inside out
                If TypeOf loProp Is IPropertyArray Then
                    DirectCast(loProp, IPropertyArray).Dispose()
                ElseIf TypeOf loProp Is IPropertyNumericArray Then
                    DirectCast(loProp, IPropertyNumericArray).Dispose()
                End If
            Next
            MyBase.Clear()
        End Sub

        ''' <summary>
        ''' Any property with HasUnits must be an IPropertyNumeric, or the DirectCast throws. A unit
        ''' changes only when the chosen default exists and its ID differs from the current unit's.
        ''' </summary>
        Public Sub SetUnitSystem(ByVal abMetric As Boolean)
            Dim loProp As IPropertyNumeric

            For Each loPropGen As IProperty In Me
                If loPropGen.HasUnits Then
                    loProp = DirectCast(loPropGen, IPropertyNumeric)
                    If abMetric Then
                        If loProp.DefaultMetricUnit IsNot Nothing AndAlso loProp.Unit.ID <> loProp.DefaultMetricUnit.ID Then loProp.SetUnit(loProp.DefaultMetricUnit, True)
                    ElseIf loProp.DefaultUSCSUnit IsNot Nothing AndAlso loProp.Unit.ID <> loProp.DefaultUSCSUnit.ID Then
                        loProp.SetUnit(loProp.DefaultUSCSUnit, True)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Notifications are dropped, not queued, while AllowChangeNotifications is False.
        ''' </summary>
        Friend Sub OnValueChanged(ByVal aiID As Integer)
            If (Me.AllowChangeNotifications) Then
                RaiseEvent PropertyChanged(aiID)
            End If
        End Sub

        ''' <summary>
        ''' Raised regardless of AllowChangeNotifications.
        ''' </summary>
        Public Sub OnLoaded()
            RaiseEvent Loaded()
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As IProperty) As Integer
            Return item.ID
        End Function

    End Class
End Namespace
