Namespace Global.LORDATIX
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
End Namespace
