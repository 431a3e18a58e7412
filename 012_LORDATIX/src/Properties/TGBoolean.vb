' Boolean property holding one value, notifying its parent only on a real change and showing
' itself as "Yes" or "No".
Namespace Properties

    Public NotInheritable Class TGBoolean
        Inherits IProperty

#Region "Constructors"

        Private Sub New()
        End Sub

        Public Sub New(ByVal aiID As Integer, ByVal asName As String)
            ID = aiID
            Name = asName
            DataType = eDataType.DTBoolean

            moReady.Push(True)
        End Sub

#End Region

#Region "Methods"

        Public Function GetValue() As Boolean
            Return mbValue
        End Function

        Public Sub SetValue(ByVal Value As Boolean)
            ' Assigning the same value returns without a notification.
            If mbValue <> Value Then
                mbValue = Value
                OnValueChanged()
            End If
        End Sub

        Public Overloads Function ToString() As String
            If mbValue Then Return "Yes" Else Return "No"
        End Function

#End Region

#Region "Variables"

        Private mbValue As Boolean
#End Region
    End Class

End Namespace
