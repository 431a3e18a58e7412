' Holds the editable settings for a wavelength filter: the filter type, the 250 mm flag and eight
' cutoff lengths, each stored as a typed property in a PropertyCollection keyed by eProperty. The
' public accessors cast collection entries to their concrete property classes, and the
' WavelengthFilter constructor reads its settings through them. The default constructor builds the
' collection, sets cutoff units and applies defaults with events switched off. The XML and copy
' constructors run it first, so the defaults are in place before source values are applied.
' Changes inside the collection are forwarded through this object's ValueChanged event.
Option Strict On
Public NotInheritable Class WavelengthFilterInputs
    ''' <summary>
    ''' IDs start at 1, and each name string comes from the member's ToString, so renumbering or
    ''' renaming a member changes what the collection is given. Several accessors differ from their
    ''' members' names: LPShortCutoff reads BWLPShortCutoff, HPLongCutoff reads BWHPLongCutoff,
    ''' MAShortCutoff reads MALPShortCutoff and MALongCutoff reads MAHPLongCutoff.
    ''' </summary>
    Private Enum eProperty As Integer
        FilterType = 1
        Apply250Filter
        BWLPShortCutoff
        BWHPLongCutoff
        BWBPShortCutoff
        BWBPLongCutoff
        MALPShortCutoff
        MAHPLongCutoff
        MABPShortCutoff
        MABPLongCutoff
    End Enum
    ''' <summary>
    ''' Carries the collection's integer property ID, which equals the matching eProperty value.
    ''' </summary>
    Public Event ValueChanged(ByVal aiID As Integer)

    ''' <summary>
    ''' Declared WithEvents so that the UnknownProperty and ValueChanged handlers below attach to
    ''' it.
    ''' </summary>
    Private WithEvents moProperties As Properties.PropertyCollection

#Region "Properties"
    ''' <summary>
    ''' Private default indexer, reached as this(id) or Me(id). The accessors cast what it returns
    ''' with CType, so an entry of another class throws InvalidCastException.
    ''' </summary>
    Private Default ReadOnly Property this(aiID As eProperty) As Properties.IProperty
        Get
            Return moProperties(aiID)
        End Get
    End Property
    Public ReadOnly Property FilterType() As WavelengthFilterType
        Get
            Return CType(this(eProperty.FilterType), WavelengthFilterType)
        End Get
    End Property
    Public ReadOnly Property Apply250Filter() As Properties.TGBoolean
        Get
            Return CType(this(eProperty.Apply250Filter), Properties.TGBoolean)
        End Get
    End Property
    'Bandpass, Lowpass, and Highpass
    Public ReadOnly Property LPShortCutoff() As Properties.TGSingle
        Get
            Return CType(this(eProperty.BWLPShortCutoff), Properties.TGSingle)
        End Get
    End Property
    Public ReadOnly Property HPLongCutoff() As Properties.TGSingle
        Get
            Return CType(this(eProperty.BWHPLongCutoff), Properties.TGSingle)
        End Get
    End Property
    Public ReadOnly Property BPShortCutoff() As Properties.TGSingle
        Get
            Return CType(This(eProperty.BWBPShortCutoff), Properties.TGSingle)
        End Get
    End Property
    Public ReadOnly Property BPLongCutoff() As Properties.TGSingle
        Get
            Return CType(This(eProperty.BWBPLongCutoff), Properties.TGSingle)
        End Get
    End Property
    'Moving Average
    Public ReadOnly Property MAShortCutoff() As Properties.TGSingle
        Get
            Return CType(This(eProperty.MALPShortCutoff), Properties.TGSingle)
        End Get
    End Property
    Public ReadOnly Property MALongCutoff() As Properties.TGSingle
        Get
            Return CType(This(eProperty.MAHPLongCutoff), Properties.TGSingle)
        End Get
    End Property
    Public ReadOnly Property MABPShortCutoff() As Properties.TGSingle
        Get
            Return CType(This(eProperty.MABPShortCutoff), Properties.TGSingle)
        End Get
    End Property
    Public ReadOnly Property MABPLongCutoff() As Properties.TGSingle
        Get
            Return CType(This(eProperty.MABPLongCutoff), Properties.TGSingle)
        End Get
    End Property
#End Region

    Public Sub New()
        MyBase.New()

        'Create moProperties collection
        moProperties = New Properties.PropertyCollection
        ' FilterType is added as a ready-made WavelengthFilterType object, while the other nine
        ' entries are created by the collection from a data type code.
        moProperties.Add(New WavelengthFilterType(CInt(eProperty.FilterType), eProperty.FilterType.ToString))
        moProperties.Add(CInt(eProperty.Apply250Filter), eProperty.Apply250Filter.ToString, Properties.eDataType.DTBoolean)
        moProperties.Add(CInt(eProperty.BWLPShortCutoff), eProperty.BWLPShortCutoff.ToString, Properties.eDataType.DTSingle)
        moProperties.Add(CInt(eProperty.BWHPLongCutoff), eProperty.BWHPLongCutoff.ToString, Properties.eDataType.DTSingle)
        moProperties.Add(CInt(eProperty.BWBPShortCutoff), eProperty.BWBPShortCutoff.ToString, Properties.eDataType.DTSingle)
        moProperties.Add(CInt(eProperty.BWBPLongCutoff), eProperty.BWBPLongCutoff.ToString, Properties.eDataType.DTSingle)
        moProperties.Add(CInt(eProperty.MALPShortCutoff), eProperty.MALPShortCutoff.ToString, Properties.eDataType.DTSingle)
        moProperties.Add(CInt(eProperty.MAHPLongCutoff), eProperty.MAHPLongCutoff.ToString, Properties.eDataType.DTSingle)
        moProperties.Add(CInt(eProperty.MABPShortCutoff), eProperty.MABPShortCutoff.ToString, Properties.eDataType.DTSingle)
        moProperties.Add(CInt(eProperty.MABPLongCutoff), eProperty.MABPLongCutoff.ToString, Properties.eDataType.DTSingle)

        'Initialize units
        LPShortCutoff.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
        HPLongCutoff.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
        BPShortCutoff.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
        BPLongCutoff.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
        MAShortCutoff.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
        MALongCutoff.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
        MABPShortCutoff.InitializeUnits(False, eUnit.Feet, eUnit.Meters)
        MABPLongCutoff.InitializeUnits(False, eUnit.Feet, eUnit.Meters)

        'Set Defaults
        moProperties.AllowEvents = False
        ' Defaults to IRI with the 250 mm filter on. Events are off around these assignments, so
        ' building the object raises no ValueChanged.
        Me.FilterType.SetValue(WavelengthFilterType.eWavelengthFilterType.IRI)
        Me.Apply250Filter.SetValue(True)

        Me.LPShortCutoff.SetValue(1.97)
        Me.HPLongCutoff.SetValue(100)
        Me.BPShortCutoff.SetValue(5)
        Me.BPLongCutoff.SetValue(100)

        ' Both moving-average short cutoffs default to 0.82 and both long ones to 150, so the
        ' lowpass, highpass and bandpass variants start from the same limits.
        Me.MAShortCutoff.SetValue(0.82)
        Me.MALongCutoff.SetValue(150)
        Me.MABPShortCutoff.SetValue(0.82)
        Me.MABPLongCutoff.SetValue(150)
        moProperties.AllowEvents = True
    End Sub
    ''' <summary>
    ''' Defaults are applied first, then LoadData fills the collection from the node.
    ''' </summary>
    Public Sub New(ByVal aoNode As Xml.XmlNode)
        Me.New()
        Properties.XMLReader.LoadData(moProperties, aoNode)
    End Sub
    ''' <summary>
    ''' Starts from defaults, then takes every value from the source through CopyValues.
    ''' </summary>
    Public Sub New(ByVal aoSource As WavelengthFilterInputs)
        Me.New()
        CopyValues(aoSource)
    End Sub

#Region "Property"
    ''' <summary>
    ''' When the collection raises UnknownProperty for the FilterType ID, this supplies a
    ''' WavelengthFilterType object; it leaves any other ID untouched.
    ''' </summary>
    Private Sub moProperties_UnknownProperty(ByRef aoProperty As Properties.IProperty _
                                             , ByVal aiID As Integer _
                                             ) Handles moProperties.UnknownProperty
        Select Case CType(aiID, eProperty)
            Case eProperty.FilterType : aoProperty = New WavelengthFilterType(aiID, eProperty.FilterType.ToString)
        End Select
    End Sub
    ''' <summary>
    ''' Re-raises the collection's change with the same ID for outside listeners.
    ''' </summary>
    Private Sub moProperties_ValueChanged(ByVal aiID As Integer) Handles moProperties.ValueChanged
        RaiseEvent ValueChanged(aiID)
    End Sub
#End Region
    ''' <summary>
    ''' Each cutoff is copied with the source's unit ID, so a value the source holds in feet stays
    ''' in feet here. Events are off during the copy, so the copied fields raise no ValueChanged,
    ''' and AllowEvents is left True afterwards even if it was False before.
    ''' </summary>
    Public Sub CopyValues(ByVal aoSource As WavelengthFilterInputs)
        moProperties.AllowEvents = False
        Me.Apply250Filter.SetValue(aoSource.Apply250Filter.GetValue)
        Me.BPLongCutoff.SetValue(aoSource.BPLongCutoff.GetValue, aoSource.BPLongCutoff.Unit.ID)
        Me.BPShortCutoff.SetValue(aoSource.BPShortCutoff.GetValue, aoSource.BPShortCutoff.Unit.ID)
        Me.FilterType.SetValue(aoSource.FilterType.GetValue)
        Me.HPLongCutoff.SetValue(aoSource.HPLongCutoff.GetValue, aoSource.HPLongCutoff.Unit.ID)
        Me.LPShortCutoff.SetValue(aoSource.LPShortCutoff.GetValue, aoSource.LPShortCutoff.Unit.ID)
        Me.MABPLongCutoff.SetValue(aoSource.MABPLongCutoff.GetValue, aoSource.MABPLongCutoff.Unit.ID)
        Me.MABPShortCutoff.SetValue(aoSource.MABPShortCutoff.GetValue, aoSource.MABPShortCutoff.Unit.ID)
        Me.MALongCutoff.SetValue(aoSource.MALongCutoff.GetValue, aoSource.MALongCutoff.Unit.ID)
        Me.MAShortCutoff.SetValue(aoSource.MAShortCutoff.GetValue, aoSource.MAShortCutoff.Unit.ID)
        moProperties.AllowEvents = True
    End Sub
    ''' <summary>
    ''' Both Save overloads write the whole collection, either into an existing node or to a writer.
    ''' </summary>
    Public Sub Save(ByVal aoNode As Xml.XmlNode)
        Properties.XMLWriter.Write(moProperties, aoNode)
    End Sub
    Public Sub Save(ByVal aoWriter As Xml.XmlWriter)
        Properties.XMLWriter.Write(moProperties, aoWriter)
    End Sub
    ''' <summary>
    ''' Passes the metric or imperial choice to every property through the collection.
    ''' </summary>
    Public Sub SetUnits(ByVal abMetric As Boolean)
        moProperties.SetUnitSystem(abMetric)
    End Sub
    ''' <summary>
    ''' Declared Overloads, not Overrides, so this text is used only when the call goes through a
    ''' WavelengthFilterInputs reference. It starts from the filter type's text and adds the cutoffs
    ''' in use. Example: Butterworth4Bandpass with cutoffs 5 and 100 appends " (5 to 100 " followed
    ''' by the short cutoff's unit and ")". IRI adds whether the 250 mm filter is on, and types
    ''' without a case, such as PTRN, get the type text alone.
    ''' </summary>
    Public Overloads Function ToString() As String

        ToString = FilterType.ToString
        Select Case FilterType.GetValue
            Case WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass
                ToString &= " (" & HPLongCutoff.ToString & " " & HPLongCutoff.Unit.ToString & ")"
            Case WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass
                ToString &= " (" & LPShortCutoff.ToString & " " & LPShortCutoff.Unit.ToString & ")"
            Case WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
                ToString &= " (" & BPShortCutoff.ToString & " to " & BPLongCutoff.ToString & " " & BPShortCutoff.Unit.ToString & ")"
            Case WavelengthFilterType.eWavelengthFilterType.IRI
                If Apply250Filter.GetValue = True Then
                    ToString &= " (with 250mm Filter)"
                Else
                    ToString &= " (without 250mm Filter)"
                End If
            Case WavelengthFilterType.eWavelengthFilterType.MovingAverageBandpass
                ToString &= " (" & MABPShortCutoff.ToString & " to " & MABPLongCutoff.ToString & " " & MABPShortCutoff.Unit.ToString & ")"
            Case WavelengthFilterType.eWavelengthFilterType.MovingAverageHighpass
                ToString &= " (" & MALongCutoff.ToString & " " & MALongCutoff.Unit.ToString & ")"
            Case WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass
                ToString &= " (" & MAShortCutoff.ToString & " " & MAShortCutoff.Unit.ToString & ")"
        End Select

    End Function
End Class
