' Integer property holding one value and reporting edits through the inherited OnValueChanged; the
' protected constructor and field let subclasses build on it.
Namespace Properties

    Public Class TGInt32
        Inherits IPropertyNumeric

#Region "Constructors"

        Protected Sub New()
        End Sub

        Public Sub New(ByVal aiID As Integer, ByVal asName As String)
            ID = aiID
            Name = asName
            DataType = eDataType.DTInt32
            moReady.Push(True)
        End Sub

        ''' <summary>
        ''' Sets the starting value without a name and without a change notification.
        ''' </summary>
        Public Sub New(ByVal aiID As Integer, ByVal aiValue As Integer)
            DataType = eDataType.DTInt32
            ID = aiID
            miValue = aiValue
            moReady.Push(True)
        End Sub

#End Region

#Region "Variables"
        Protected miValue As Integer
#End Region

#Region "Methods"

        ''' <summary>
        ''' Notifies on every call, even when Value is 0, unlike SetValue, which skips unchanged
        ''' values.
        ''' </summary>
        Public Sub Add(ByVal Value As Integer)
            miValue += Value
            OnValueChanged()
        End Sub

        Public Function GetValue() As Integer
            Return miValue
        End Function

        Public Sub SetValue(ByVal Value As Integer)
            If miValue <> Value Then
                miValue = Value
                OnValueChanged()
            End If
        End Sub

        Public Overrides Function ToString() As String
            ' Zero decimals with the "n" format show the integer with DisplayFormat's group
            ' separators.
            DisplayFormat.NumberDecimalDigits = 0
            Return miValue.ToString("n", DisplayFormat)
        End Function

#End Region

    End Class

End Namespace
