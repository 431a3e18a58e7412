Imports System.Runtime.InteropServices
Imports System.Xml

''' <summary>
''' This Class implements a unit
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class Unit

#Region "Members..."

  ''' <summary>
  ''' The ID number of this Unit
  ''' </summary>
  ''' <remarks></remarks>
  Private miID As eUnit
  ''' <summary>
  ''' The identfier of the unit category
  ''' </summary>
  ''' <remarks></remarks>
  Private miCategory As eUnitCategory
  ''' <summary>
  ''' The number of decimal digits for floating point
  ''' numbers if the unit will be converted to an adequate
  ''' string
  ''' </summary>
  ''' <remarks></remarks>
  Private miDecimalDigits As Int32 = 2
  ''' <summary>
  ''' Does this unit belong to the USCS system?
  ''' </summary>
  ''' <remarks></remarks>
  Private mbUSCS As Boolean
  ''' <summary>
  ''' Does this unit belongs to the metric system
  ''' </summary>
  ''' <remarks></remarks>
  Private mbMetric As Boolean
  ''' <summary>
  ''' The long name of the unit as string
  ''' </summary>
  ''' <remarks></remarks>
  Private msLongName As String
  ''' <summary>
  ''' The short name of the unit (usally for the
  ''' layout of grids which uses columns which
  ''' got a fixed width)
  ''' </summary>
  ''' <remarks></remarks>
  Private msShortName As String
#End Region 'Members ...

#Region "Properties..."

    ''' <summary>
    ''' Gets the unique id of this units
    ''' </summary>
    Public ReadOnly Property ID() As eUnit
        Get
            Return miID
        End Get
    End Property
    ''' <summary>
    ''' Gets the unique identifier of the unit category
    ''' </summary>
    Public ReadOnly Property Category() As eUnitCategory
        Get
            Return miCategory
        End Get
    End Property
    ''' <summary>
    ''' Gets the is unit belongs to the US customary unit system
    ''' </summary>
    Public ReadOnly Property USCS() As Boolean
        Get
            Return mbUSCS
        End Get
    End Property
    ''' <summary>
    ''' Gets the is unit belongs to the metric system
    ''' </summary>
    Public ReadOnly Property Metric() As Boolean
        Get
            Return mbMetric
        End Get
    End Property
    ''' <summary>
    ''' Gets the long name
    ''' </summary>
    Public ReadOnly Property LongName() As String
        Get
            Return msLongName
        End Get
    End Property
    ''' <summary>
    ''' Gets the short name
    ''' </summary>
    Public ReadOnly Property ShortName() As String
        Get
            Return msShortName
        End Get
    End Property
    ''' <summary>
    ''' Gets or partially sets the number of decimal
    ''' digits for a better string representation
    ''' </summary>
    Public Property DecimalDigits() As Int32
        Get
            Return miDecimalDigits
        End Get
        Set(ByVal aiValue As Int32)
            ' No range check is made here; the value is stored as given.
            miDecimalDigits = aiValue
        End Set
    End Property

#End Region 'Properties ...

#Region "Constructors..."

    ''' <summary>
    ''' Every attribute except DecimalDigits must be present. If one is missing, SelectSingleNode
    ''' returns Nothing and the constructor throws. Values are converted from their text, so iID and
    ''' iCategory must hold the numeric enum value, and bUSCS and bMetric must hold text that
    ''' converts to Boolean, such as "True".
    ''' </summary>
    Friend Sub New(aoNode As System.Xml.XmlNode)

        Me.miID = CType(aoNode.SelectSingleNode("@iID").Value, eUnit)
        Me.miCategory = CType(aoNode.SelectSingleNode("@iCategory").Value, eUnitCategory)
        Me.mbUSCS = aoNode.SelectSingleNode("@bUSCS").Value
        Me.mbMetric = aoNode.SelectSingleNode("@bMetric").Value
        Me.msLongName = aoNode.SelectSingleNode("@sLongName").Value
        Me.msShortName = aoNode.SelectSingleNode("@sShortName").Value
        ' DecimalDigits is optional. When it is missing or empty, the default of 2 is kept.
        If aoNode.SelectSingleNode("@DecimalDigits") IsNot Nothing AndAlso _
           aoNode.SelectSingleNode("@DecimalDigits").InnerText.Length > 0 Then
            Me.miDecimalDigits = aoNode.SelectSingleNode("@DecimalDigits").Value
        End If

    End Sub

#End Region 'Constructors...

#Region "Methods..."

  ''' <summary>
  ''' Matching ignores case, so "km/h", "KM/H" and "Km/H" all give KPH. Any text not listed gives
  ''' eUnit.None rather than an error. asText must not be Nothing.
  ''' </summary>
  Public Shared Function FromString(ByVal asText As String) As eUnit
    Dim sText As String = asText.ToUpperInvariant
    Select Case sText
      Case "M", "METERS", "METER"
        Return eUnit.Meters
      Case "KM/H", "KPH"
        Return eUnit.KPH
      Case "HZ"
        Return eUnit.FreqHertz
      Case "MM"
        Return eUnit.Millimeters
      Case "FT", "FEET", "FOOT"
        Return eUnit.Feet
      Case "MPH", "MI/H"
        Return eUnit.MPH
      Case "IN", "INCH", "INCHES"
        Return eUnit.Inches
      Case "VPM"
        Return eUnit.FreqVPM
    End Select
    Return eUnit.None
  End Function
  ''' <summary>
  ''' Gets the string representation of the unit by
  ''' a given kind of formatting
  ''' </summary>
  Public Overloads Function ToString(ByVal aiFormatting As eUnitFormat) As String

        ' An unknown format falls back to the short name, the same text that ToString() returns.
        Select Case aiFormatting
            Case eUnitFormat.LongNameNone
                Return Me.msLongName
            Case eUnitFormat.LongNameParantheses
                Return "(" & Me.msLongName & ")"
            Case eUnitFormat.LongNameSpaceAndParantheses
                Return " (" & Me.msLongName & ")"
            Case eUnitFormat.ShortNameNone
                Return Me.msShortName
            Case eUnitFormat.ShortNameParantheses
                Return "(" & Me.msShortName & ")"
            Case eUnitFormat.ShortNameSpaceAndParantheses
                Return " (" & Me.msShortName & ")"
            Case Else
                Return Me.msShortName
        End Select

    End Function

    Public Overrides Function ToString() As String

        Return Me.msShortName

    End Function


#End Region 'Methods...

End Class 'Unit
