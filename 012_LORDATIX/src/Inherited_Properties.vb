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
