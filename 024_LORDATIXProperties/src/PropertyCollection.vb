Imports System.Collections.ObjectModel

''' <summary>
''' Properties keyed by their ID. Adding a second item with the same ID makes the base Add throw
''' ArgumentException.
''' </summary>
Public NotInheritable Class PropertyCollection
  Inherits KeyedCollection(Of Integer, IProperty)

#Region "Events"

  Public Event ValueChanged(ByVal aiID As Integer)
  Public Event ArrayValueChanged(ByVal aiID As Integer, ByVal aiIndex As Integer)
  ''' <summary>
  ''' ByRef so a handler can hand back its own instance for an inherited type.
  ''' </summary>
  Public Event UnknownProperty(ByRef aoProperty As IProperty, ByVal aiID As Integer)

  ''' <summary>
  ''' Allows the loading of asynconous properties to alert the parent UI to when all values have been updated.
  ''' </summary>
  ''' <remarks>This event is only needed when values will be loaded in the background of the UI thread.</remarks>
  Public Event Loaded()

#End Region

#Region " Fields "

  Private _mbAllowEvents As Boolean

#End Region

#Region " Properties "

  Private Property mbAllowEvents() As Boolean
    Get
      Return _mbAllowEvents
    End Get
    Set(ByVal aValue As Boolean)
      _mbAllowEvents = aValue
    End Set
  End Property

#End Region

#Region "Constructors"

  Public Sub New()
    mbAllowEvents = True
  End Sub

#End Region

#Region "Drawbridge Protocol"

  ''' <summary>
  ''' Gets/Sets a flag to turn on/off the firing of events by the collection and its contained members.
  ''' </summary>
  ''' <value><b>Default : </b>True</value>
  Public Property AllowEvents() As Boolean
    Get
      Return mbAllowEvents
    End Get
    Set(ByVal aValue As Boolean)
      mbAllowEvents = aValue
    End Set
  End Property

#End Region

#Region "Methods"

#Region "Add overload generator"

  Public Overloads Sub Add(ByVal aoProperty As IProperty)
    ' Parent links the item back to this collection and is set before insertion.
    aoProperty.Parent = Me
    MyBase.Add(aoProperty)
  End Sub

  Public Overloads Sub Add(ByVal aiID As Integer, ByVal aiDataType As Properties.eDataType)
    Me.Add(aiID, "", aiDataType)
  End Sub

  Public Overloads Sub Add(ByVal aiID As Integer, ByVal aiDataType As Properties.eDataType, ByVal asDiskMapPath As String)
    Me.Add(aiID, "", aiDataType, asDiskMapPath)
  End Sub

  Public Overloads Sub Add(ByVal aiID As Integer, ByVal asName As String, ByVal aiDataType As Properties.eDataType)
    Me.Add(aiID, asName, aiDataType, "")
  End Sub

  ''' <summary>
  ''' The disk map path is passed only to the byte, numeric and date array types. Other types
  ''' ignore it.
  ''' </summary>
  Public Overloads Sub Add(ByVal aiID As Integer, ByVal asName As String, ByVal aiDataType As Properties.eDataType, ByVal asDiskMapPath As String)
    Dim loNewProp As IProperty = Nothing

    Select Case aiDataType
      Case eDataType.DTBoolean
        loNewProp = New TGBoolean(aiID, asName)
      Case eDataType.DTByte
        loNewProp = New TGByte(aiID, asName)
      Case eDataType.DTByteArray
        loNewProp = New TGByteArray(aiID, asName, asDiskMapPath)
      Case eDataType.DTColor
        loNewProp = New TGColor(aiID, asName)
      Case eDataType.DTDateTime
        loNewProp = New TGDateTime(aiID, asName)
      Case eDataType.DTDouble
        loNewProp = New TGDouble(aiID, asName)
      Case eDataType.DTDoubleArray
        loNewProp = New TGDoubleArray(aiID, asName, asDiskMapPath)
      Case eDataType.DTInt32
        loNewProp = New TGInt32(aiID, asName)
      Case eDataType.DTSingle
        loNewProp = New TGSingle(aiID, asName)
      Case eDataType.DTString
        loNewProp = New TGString(aiID, asName)
      Case eDataType.DTStringArray
        loNewProp = New TGStringArray(aiID, asName)
      Case eDataType.DTDateTimeArray
        loNewProp = New TGDateTimeArray(aiID, asName, asDiskMapPath)
      Case eDataType.DTSingleArray
        loNewProp = New TGSingleArray(aiID, asName, asDiskMapPath)
      Case eDataType.DTInt32Array
        loNewProp = New TGInt32Array(aiID, asName, asDiskMapPath)
      Case eDataType.DTInheritedInt32
        ' A handler may supply the instance; otherwise a plain TGInheritedInt32 is used. asName
        ' only fills a name the handler left empty.
        RaiseEvent UnknownProperty(loNewProp, aiID)
        If loNewProp Is Nothing Then loNewProp = New TGInheritedInt32(aiID)
        If String.IsNullOrEmpty(loNewProp.Name) AndAlso Not String.IsNullOrEmpty(asName) Then
          loNewProp.Name = asName
        End If
      Case eDataType.DTInheritedByte
        ' Same pattern as the Int32 case, falling back to TGInheritedByte.
        RaiseEvent UnknownProperty(loNewProp, aiID)
        If loNewProp Is Nothing Then loNewProp = New TGInheritedByte(aiID)
        If String.IsNullOrEmpty(loNewProp.Name) AndAlso Not String.IsNullOrEmpty(asName) Then
          loNewProp.Name = asName
        End If
    End Select

    loNewProp.Parent = Me
    Me.Add(loNewProp)

  End Sub

#End Region

  ''' <summary>
  ''' Array members are disposed before the base Clear drops them. IPropertyArray is tried first,
  ''' and IPropertyNumericArray only when that cast fails. Other members are just removed.
  ''' </summary>
  Public Overloads Sub Clear()
    For Each prop In Me
      Dim arrayProp As IPropertyArray
      Dim numericArrayProp As IPropertyNumericArray

      arrayProp = TryCast(prop, IPropertyArray)

      If arrayProp Is Nothing Then
        numericArrayProp = TryCast(prop, IPropertyNumericArray)
        numericArrayProp?.Dispose()
      Else
        arrayProp.Dispose()
      End If
    Next

    MyBase.Clear()
  End Sub


  ''' <summary>
  ''' Toggles the collection members to Metric or USCS (English) units.
  ''' </summary>
  ''' <param name="abMetric">True for Metric and False for USCS (English) units.</param>
  ''' <remarks>Will only change members that are IPropertyNumeric and that have a Default unit of the specified measurment system.</remarks>
  Public Sub SetUnitSystem(abMetric As Boolean)
    Dim loProperty As IPropertyNumeric

    For Each loItem In Me
      If loItem.HasUnits Then
        ' HasUnits is taken to mean the item is an IPropertyNumeric; DirectCast throws
        ' otherwise.
        loProperty = DirectCast(loItem, IPropertyNumeric)
        If abMetric Then
          ' Items with no default for the requested system keep their current unit. SetUnit runs
          ' only when the unit ID actually differs.
          If loProperty.DefaultMetricUnit IsNot Nothing Then
            If loProperty.Unit.ID <> loProperty.DefaultMetricUnit.ID Then
              loProperty.SetUnit(loProperty.DefaultMetricUnit, True)
            End If
          End If
        Else 'USCS
          If loProperty.DefaultUSCSUnit IsNot Nothing Then
            If loProperty.Unit.ID <> loProperty.DefaultUSCSUnit.ID Then
              loProperty.SetUnit(loProperty.DefaultUSCSUnit, True)
            End If
          End If
        End If
      End If
    Next
  End Sub

  Friend Sub OnArrayValueChanged(ByVal aiID As Integer, ByVal aiIndex As Integer)
    ' While AllowEvents is False, changes are dropped, not queued, so listeners never see them.
    If mbAllowEvents Then
      RaiseEvent ArrayValueChanged(aiID, aiIndex)
    End If
  End Sub

  Friend Sub OnValueChanged(ByVal aiID As Integer)
    If mbAllowEvents Then
      RaiseEvent ValueChanged(aiID)
    End If
  End Sub

  ''' <summary>
  ''' Alerts parent UI to when all asynconous properties have been loaded.
  ''' </summary>
  ''' <remarks>Only call from Streamer classes when all values are done loading in the background of the UI thread.</remarks>
  Public Sub OnLoaded()
    ' Not gated by AllowEvents, so Loaded fires even while other events are off.
    RaiseEvent Loaded()
  End Sub

#End Region

#Region "Functions"

  Protected Overrides Function GetKeyForItem(item As IProperty) As Integer
    Return item.ID
  End Function

  Public Function TryGetValue(ByVal aKey As Integer, ByRef aItem As IProperty) As Boolean
    ' The base class builds its lookup dictionary lazily, so Dictionary can be Nothing, for
    ' example while the collection is empty. In that case, scan Items with the same comparer.
    If Me.Dictionary Is Nothing Then
      For Each lItem In Me.Items
        Dim lKey As Integer = Me.GetKeyForItem(lItem)
        If Me.Comparer.Equals(aKey, lKey) Then
          aItem = lItem
          Return True
        End If
      Next
    Else
      Return Me.Dictionary.TryGetValue(aKey, aItem)
    End If

    aItem = Nothing
    Return False
  End Function

#End Region

End Class
