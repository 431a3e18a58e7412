''' <summary>
''' Holds a string
''' </summary>
Public NotInheritable Class TGString
    Inherits IProperty

    ''' <summary>
    ''' Starts as an empty string; Length still guards for Nothing because SetValue accepts
    ''' Nothing.
    ''' </summary>
    Private msValue As String = ""

    ''' <summary>
    ''' Creates a new instance of this class.
    ''' </summary>
    Sub New(ByVal aiID As Integer, ByVal asName As String)
        Me.ID = aiID
        Me.Name = asName
        Me.DataType = eDataType.DTString
        Me.HasUnits = False
        moReady.Push(True)
    End Sub

    ''' <summary>
    ''' Returns the length of the string.
    ''' </summary>
    Public ReadOnly Property Length() As Integer
        Get
            If msValue Is Nothing Then Return 0
            Return msValue.Length
        End Get
    End Property

    ''' <summary>
    ''' Returns the string property value.
    ''' </summary>
    Public Overloads Function GetValue() As String
        Return msValue
    End Function

    ''' <summary>
    ''' Sets the value of the property.
    ''' </summary>
    ''' <param name="Value">The string to set the property to.</param>
    Public Overloads Sub SetValue(ByVal Value As String)
        ' The comparison is ordinal and case-sensitive; setting an identical string raises no
        ' change.
        If String.Equals(msValue, Value, StringComparison.Ordinal) = False Then
            msValue = Value
            OnValueChanged()
        End If
    End Sub

    ''' <summary>
    ''' Returns this value in string form.
    ''' </summary>
    Public Overloads Function ToString() As String
        If msValue Is Nothing Then Return ""
        Return msValue.ToString
    End Function

End Class
