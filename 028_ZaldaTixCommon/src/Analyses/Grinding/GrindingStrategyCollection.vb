Imports LORDATIX
Imports LORDATIX.UI
Imports LORDATIX.UI.Properties
Imports LORDATIX.Profiles

Namespace Analyses.Grinding
''' <summary>
''' A collection of both preset and custom strategies used for grinding. 
''' </summary>
''' <remarks>
''' The intention for this collection is that it is populated with a single preset strategy used for profiles 
''' that are not continuous or do not have any selections for after-grinding analysis. If the analysis has more
''' than one selection, then the preset strategies that are automatically applied depend on the profile and selection(s).
''' </remarks>
Public NotInheritable Class GrindingStrategyCollection
    Inherits ObservableKeyedCollection(Of String, GrindingStrategy)

#Region "Private Members"
    ''' <summary>
    ''' Keys of the two preset strategies. OneGrindStrategy and DefaultStrategy look them up by key,
    ''' so both rely on the presets having been added under exactly these keys.
    ''' </summary>
    Private dsOneGrindKey As String
    Private dsDefaultKey As String
    Private dbUseMetric As Boolean
#End Region 'Private Members

#Region "Constructor"
    ''' <summary>
    ''' Only the keys are stored here. The preset strategies themselves must be added to the
    ''' collection separately.
    ''' </summary>
    Friend Sub New(ByVal asOneGrindStrategyKey As String, ByVal asDefaultStrategyKey As String, ByVal abUseMetric As Boolean)
        MyBase.new()
        dsOneGrindKey = asOneGrindStrategyKey
        dsDefaultKey = asDefaultStrategyKey
        Me.UsingMetric = abUseMetric
    End Sub
#End Region 'Constructor

#Region "Properties"
    Private Property UsingMetric() As Boolean
        Get
            Return dbUseMetric
        End Get
        Set(ByVal value As Boolean)
            dbUseMetric = value
        End Set
    End Property

    Public ReadOnly Property OneGrindStrategy() As GrindingStrategy
        Get
            Return Me.Item(dsOneGrindKey)
        End Get
    End Property

    Public ReadOnly Property DefaultStrategy() As GrindingStrategy
        Get
            Return Me.Item(dsDefaultKey)
        End Get
    End Property
#End Region 'Properties

#Region "Public Methods"
    ''' <summary>
    ''' Clones one of the preset strategies, and adds the clone to this collection
    ''' </summary>
    ''' <param name="asStrategyKey">Key of the strategy to clone. If this key is not found, this method will throw an exception.</param>
    ''' <returns>The Key of the new GrindingStrategy</returns>
    ''' <remarks>This method should never need to be called for a strategy that is already within this collection.
    ''' The primary purpose of this collection is so that a GrindingStrategy which is not called upon by an analysis
    ''' (e.g. it is an abstract strategy not directed at a specific profile) needs to be stored somewhere so that
    ''' it is persisted when the project is written.
    ''' <para>The Name property is updated to include a copy prefix along with the current Name of the strategy that is being cloned.</para></remarks>
    Public Overloads Function Clone(ByVal asStrategyKey As String) As String
        ' The clone is built in the collection's current unit system, which SetUnits keeps up to
        ' date.
        Dim oNewStrategy As New GrindingStrategy(Me.UsingMetric)
        Dim oStrategy As GrindingStrategy = Me(asStrategyKey)
        Dim oLocation As GrindingLocation

        ' Presets get a fixed resource name rather than a copy of their Name, because Read shows a
        ' preset may be saved with an empty name.
        If asStrategyKey = dsOneGrindKey Then
            oNewStrategy.Name.SetValue(My.Resources.Strings.CopyPrefix & KeySeparator & My.Resources.Strings.OneGrind)
        ElseIf asStrategyKey = dsDefaultKey Then
            oNewStrategy.Name.SetValue(My.Resources.Strings.CopyPrefix & KeySeparator & My.Resources.Strings.AutoGrind)
        Else
            oNewStrategy.Name.SetValue(My.Resources.Strings.CopyPrefix & KeySeparator & oStrategy.Name.GetValue)
        End If
        ' A clone is always editable, even when the source is a locked preset.
        oNewStrategy.AllowEdit.SetValue(True)

        oNewStrategy.FileKey.SetValue(oStrategy.FileKey.GetValue)
        oNewStrategy.TotalGrindingLength.SetValue(oStrategy.TotalGrindingLength.GetValue)
        ' Each location is copied field by field into a new location from Add, so editing the
        ' clone never changes the source strategy.
        For Each oOldLocation As GrindingLocation In oStrategy.GrindingLocations
            oLocation = oNewStrategy.GrindingLocations.Add
            oLocation.Direction.SetValue(oOldLocation.Direction.GetValue)
            oLocation.Enabled.SetValue(oOldLocation.Enabled.GetValue)
            ' This must come before the SetValue below, so the copied number is taken in the unit
            ' of the source location.
            DirectCast(oLocation.HeadHeight, LORDATIX.Properties.IPropertyNumeric).InitializeUnits(DirectCast(oOldLocation.HeadHeight, LORDATIX.Properties.IPropertyNumeric))
            oLocation.HeadHeight.SetValue(oOldLocation.HeadHeight.GetValue)
            oLocation.Passes.SetValue(oOldLocation.Passes.GetValue)
            oLocation.StartIndex.SetValue(oOldLocation.StartIndex.GetValue)
            oLocation.StopIndex.SetValue(oOldLocation.StopIndex.GetValue)
        Next
        MyBase.Add(oNewStrategy)

        Return oNewStrategy.Key
    End Function

    ''' <summary>
    ''' Clones one of the preset strategies, and adds the clone to this collection
    ''' </summary>
    ''' <param name="asStrategyKey">Key of the strategy to clone. If this key is not found, this method will throw an exception.</param>
    ''' <param name="asOldLocationKey">Key of a location contained in the clone of the strategy being cloned.
    ''' If that location is found in the strategy being cloned, then the Key for the new location
    ''' will be assigned to the asNewLocationKey parameter, so that this locaiton can be matched
    ''' across an AnalysisSelection.</param>
    ''' <param name="asNewLocationKey">String which will contain the Key of the new location, if the asOldLocationKey is
    ''' found within the strategy which was cloned.</param>
    ''' <returns>The Key of the new GrindingStrategy</returns>
    ''' <remarks>This method should never need to be called for a strategy that is already within this collection.
    ''' The primary purpose of this collection is so that a GrindingStrategy which is not called upon by an analysis
    ''' (e.g. it is an abstract strategy not directed at a specific profile) needs to be stored somewhere so that
    ''' it is persisted when the project is written.
    ''' <para>The Name property is updated to include a copy prefix along with the current Name of the strategy that is being cloned.</para></remarks>
    Public Overloads Function Clone(ByVal asStrategyKey As String, ByVal asOldLocationKey As String, ByRef asNewLocationKey As String) As String
        ' This overload copies each location with Read instead of field by field, and also reports
        ' which new location corresponds to asOldLocationKey.
        Dim oNewStrategy As New GrindingStrategy(Me.UsingMetric)
        Dim oNewLocation As GrindingLocation

        If asStrategyKey = dsOneGrindKey Then
            oNewStrategy.Name.SetValue(My.Resources.Strings.CopyPrefix & KeySeparator & My.Resources.Strings.OneGrind)
        ElseIf asStrategyKey = dsDefaultKey Then
            oNewStrategy.Name.SetValue(My.Resources.Strings.CopyPrefix & KeySeparator & My.Resources.Strings.AutoGrind)
        Else
            oNewStrategy.Name.SetValue(My.Resources.Strings.CopyPrefix & KeySeparator & Me.Item(asStrategyKey).Name.GetValue)
        End If
        oNewStrategy.AllowEdit.SetValue(True)

        oNewStrategy.FileKey.SetValue(Me.Item(asStrategyKey).FileKey.GetValue)
        oNewStrategy.TotalGrindingLength.SetValue(Me.Item(asStrategyKey).TotalGrindingLength.GetValue)
        For Each oOldLocation As GrindingLocation In Me.Item(asStrategyKey).GrindingLocations
            oNewLocation = oNewStrategy.GrindingLocations.Add
            oNewLocation.Read(oOldLocation, False)

            'check if this location is a match
            If oOldLocation.Key = asOldLocationKey Then asNewLocationKey = oNewLocation.Key
        Next
        MyBase.Add(oNewStrategy)

        Return oNewStrategy.Key
    End Function

    Friend Overloads Sub Read(ByVal aoStrategyCollectionXML As Xml.XmlNode)
        Dim oNewStrategy As GrindingStrategy
        Dim oXmlNode As Xml.XmlNode
        Dim iNewStrategyCount As Integer = 1

        ' Notifications stay off for the whole bulk load and are turned back on only after the
        ' last strategy is added.
        MyBase.AllowNotifications = False
        ' Existing items are cleared only when the count is exactly 2. With any other count, the
        ' strategies read here are added to what is already there.
        If MyBase.Count = 2 Then MyBase.Clear()

        For Each oXmlNode In aoStrategyCollectionXML.SelectNodes(GrindingStrategy.XMLName)
            oNewStrategy = New GrindingStrategy(Me.UsingMetric)
            oNewStrategy.Read(oXmlNode)
            ' Locked strategies with no name get numbered names in document order, starting at 1.
            ' For example, the second such strategy gets the suffix 2.
            If Not oNewStrategy.AllowEdit.GetValue AndAlso oNewStrategy.Name.Length = 0 Then
                'This is an previously saved strategy and would only be missing a name if it was the OneGrind or AutoGrind strategy
                oNewStrategy.Name.SetValue(My.Resources.Strings.NewStrategy & KeySeparator & iNewStrategyCount.ToString(Globalization.CultureInfo.CurrentCulture))
                iNewStrategyCount += 1
            End If
            MyBase.Add(oNewStrategy)
        Next
        MyBase.AllowNotifications = True
    End Sub

    Friend Overloads Function Write(ByVal aoStrategyCollectionXML As Xml.XmlNode) As Boolean
        Dim oStrategyXML As Xml.XmlNode
        ' The first strategy node acts as a template, which is deep-cloned for strategies not yet
        ' in the XML. At least one such node must already exist.
        Dim oGoalPostXML As Xml.XmlNode = aoStrategyCollectionXML.SelectSingleNode(GrindingStrategy.XMLName)

        ' Nodes of strategies no longer in the collection are removed, so a deleted strategy does
        ' not come back on the next Read. A removed goal post can still be cloned.
        For Each oStrategyXML In aoStrategyCollectionXML.SelectNodes(GrindingStrategy.XMLName).Cast(Of Xml.XmlNode).ToList()
            If Not Me.Contains(oStrategyXML.SelectSingleNode("@Key").InnerText) Then aoStrategyCollectionXML.RemoveChild(oStrategyXML)
        Next

        For Each oStrategy As GrindingStrategy In Me
            ' Matching on the Key attribute updates saved strategies in place instead of appending
            ' duplicates.
            oStrategyXML = aoStrategyCollectionXML.SelectSingleNode(GrindingStrategy.XMLName & "[@Key=""" & oStrategy.Key & """]")
            If oStrategyXML Is Nothing Then
                oStrategyXML = oGoalPostXML.CloneNode(True)
                aoStrategyCollectionXML.AppendChild(oStrategyXML)
            End If
            oStrategy.Write(oStrategyXML)
        Next
        Return True
    End Function
#End Region 'Public Methods

#Region "Overrides"
    Protected Overrides Function GetKeyForItem(item As GrindingStrategy) As String
        Return item.Key
    End Function

    Protected Overrides Sub RemoveItem(index As Integer)
        ' The key is read before removal, because the item can no longer be reached by index
        ' afterwards. The Remove event carries only the key.
        Dim oKey As String = Me.GetKeyForItem(Me.Item(index))
        MyBase.RemoveItem(index)
        MyBase.OnCollectionChanged(Me, New Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Remove, oKey))
    End Sub
#End Region 'Overrides

#Region "ZaldaTix Internal"
    Friend Sub SetUnits(ByVal aoUnitInformation As UnitInformation)
        For Each oStrategy As GrindingStrategy In Me
            oStrategy.SetUnits(aoUnitInformation)
        Next
        ' The flag changes only after the existing strategies are converted. Later clones and
        ' reads use the new system.
        Me.UsingMetric = aoUnitInformation.UsingMetric
    End Sub
#End Region 'ZaldaTix Internal
End Class
End Namespace
