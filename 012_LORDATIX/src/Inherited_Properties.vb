Option Explicit On
Option Strict On

''' <summary>
''' A <see cref="Properties.TGByte">TGByte</see> is a property type which
''' has a one-byte value.  This class provides access to the value of 
''' an inherited TGByte property.
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class TGInheritedByte
    Inherits Properties.TGByte
    '*** Properties

    Public Sub New(ByVal aiID As Int32)

        ' Set property identifier.
        ID = aiID

        ' This is an inherited property, so mark its data type as inherited.
        DataType = Properties.eDataType.DTInheritedByte

        ' Inherited properties are already loaded and ready.
        moReady.Push(True)

    End Sub
    '*** New

End Class
'*** TGInheritedByte
''' <summary>
''' This class provides a type safe way to add an identifier
''' to a string in a combobox.
''' </summary>
''' <typeparam name="T">The type of object you are storing as the value
''' of the listitem.</typeparam>
''' <remarks></remarks>
Public NotInheritable Class ListItem(Of T)

    Implements IComparable

    Private moValue As T

    Private msText As String


    ''' <summary>
    ''' Value is fixed at construction. Text can be changed later, which also changes where the item
    ''' sorts.
    ''' </summary>
    Public Sub New(ByVal asText As String, _
                   ByVal aoValue As T)
        msText = asText
        moValue = aoValue
    End Sub


    Public ReadOnly Property Value() As T
        Get
            Return moValue
        End Get
    End Property
    '*** Value


    Public Property Text() As String
        Get
            Return msText
        End Get
        Set(ByVal value As String)
            msText = value
        End Set
    End Property
    '*** Text

    Public Overrides Function ToString() As String
        Return msText
    End Function
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        ' Items are ordered by Text under the current culture, so the order can differ between
        ' locales. obj must be a ListItem of the same T: any other type throws
        ' InvalidCastException, and Nothing throws NullReferenceException on .Text.
        Return String.Compare(msText, CType(obj, ListItem(Of T)).Text, StringComparison.CurrentCulture)
    End Function
End Class
''' <summary>
''' A <see cref="Properties.TGInt32">TGInt32</see> is a property type which
''' has a four-byte integer value.  This class provides access 
''' to the value of a TGInt32 property.
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class TGInheritedInt32
    Inherits Properties.TGInt32
    '*** Properties

    Public Sub New(ByVal aiID As Int32)

        ' Set property identifier.
        ID = aiID

        ' This is an inherited property, so mark its data type as inherited.
        DataType = Properties.eDataType.DTInheritedInt32

        ' Inherited properties are already loaded and ready.
        moReady.Push(True)
    End Sub
    '*** New

End Class
'*** TGInheritedInt32
''' <summary>
''' Provides access to a Yes | No Property.
''' </summary>
''' <remarks>
''' Inherits from 
''' <see cref="Properties.TGByte">TGByte Class</see> -
''' Stored as TGByte data type but has special meaning.
''' </remarks>
Public NotInheritable Class YesNo
    Inherits Properties.TGByte
    '*** Properties

#Region " Constructors "

    Public Sub New(ByVal aiID As Integer, _
                   ByVal asName As String)
        MyBase.New(aiID, asName)

        ' This is set after the base constructor so it replaces the data type assigned there.
        ' XMLWriter then saves the flag through the byte case as the numeric eYesNo value.
        DataType = Properties.eDataType.DTInheritedByte

    End Sub
    '*** New

    Public Sub New(ByVal aiID As Integer, _
                   ByVal aiValue As eYesNo)
        MyBase.New(aiID, "")

        DataType = Properties.eDataType.DTInheritedByte
        ' CByte throws OverflowException for an eYesNo value outside 0 to 255.
        miValue = CByte(aiValue)

    End Sub
    '*** New

    Public Shared Function FromString(ByVal Value As String) As eYesNo
        ' Matching is exact and case-sensitive, so "yes", " Yes" and Nothing all return Unknown.
        Select Case Value
            Case "Yes"
                Return eYesNo.Yes
            Case "No"
                Return eYesNo.No
            Case Else
                Return eYesNo.Unknown
        End Select
    End Function

#End Region
    '*** Constructors

#Region " Public "

    Public Function GetValue() As eYesNo
        Return CType(miValue, eYesNo)
    End Function
    '*** GetValue

    Public Sub SetValue(ByVal Value As eYesNo)
        miValue = CByte(Value)
    End Sub
    '*** SetValue

    Public Overrides Function ToString() As String
        Return YesNo.ToString(GetValue)
    End Function
    '*** ToString

    Public Overloads Shared Function ToString(ByVal Value As eYesNo) As String
        Select Case Value
            Case eYesNo.Yes
                Return "Yes"
            Case eYesNo.No
                Return "No"
            ' Any value other than Yes or No, including undefined ones, prints as "Unknown", and
            ' FromString reads that text back as Unknown.
            Case Else
                Return "Unknown"
        End Select
    End Function

#End Region
    '*** Public

End Class
'*** YesNo
''' <summary>
''' Provides access to a Yes | No Property.
''' </summary>
''' <remarks>
''' Inherits from 
''' <see cref="Properties.TGByte">TGByte Class</see> -
''' Stored as TGByte data type but has special meaning.
''' </remarks>
Public NotInheritable Class YesNoArray
    Inherits Properties.TGByteArray
    '*** Properties

    Public Sub New(ByVal aiID As Integer, _
                   ByVal asName As String)
        MyBase.New(aiID, asName)

        DataType = Properties.eDataType.DTInheritedByteArray

    End Sub
    '*** New

    Public Sub New(ByVal aiID As Integer)
        MyBase.New(aiID, "")

        DataType = Properties.eDataType.DTInheritedByteArray

    End Sub
    '*** New

    Public Function GetValue(ByVal Index As Integer) As eYesNo
        ' The stored byte is cast to eYesNo with no range check.
        Return CType(MyBase.GetValue(Index), eYesNo)
    End Function
    '*** GetValue

    Public Function GetValues() As eYesNo()
        Return CType(MyBase.GetValues(), eYesNo())
    End Function
    '*** GetValues

    Public Sub SetValue(ByVal Value As eYesNo, ByVal Index As Integer)
        MyBase.SetValue(CByte(Value), Index)
    End Sub
    '*** SetValue

    Public Function ToString(ByVal Index As Integer) As String
        Return YesNo.ToString(GetValue(Index))
    End Function
    '*** ToString
End Class
'*** YesNoArray
