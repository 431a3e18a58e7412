' Makes a right-aligned, regex-masked text editor that never holds empty text. The whole text is
' selected when the control is entered, clearing the text leaves "0", and typing only the decimal
' separator becomes "0" plus the separator. The Get functions read the text as numbers, giving 0
' when it does not parse.
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports System.Globalization
Public Class DxNumericTextBox
    Inherits DevExpress.XtraEditors.TextEdit

    Public Sub New()
        MyBase.New()
        Properties.AllowNullInput = DefaultBoolean.False
        Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Properties.Mask.AutoComplete = AutoCompleteType.None
        Properties.Mask.MaskType = MaskType.RegEx
        Properties.Mask.ShowPlaceHolders = False
        Properties.Mask.UseMaskAsDisplayFormat = True
        CausesValidation = False
    End Sub

    Private Sub DxNumericTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        SelectAll()
    End Sub

    Protected Overrides Sub OnMaskBox_ValueChanging(ByVal sender As Object, ByVal e As ChangingEventArgs)
        If String.IsNullOrEmpty(CStr(e.NewValue)) Then
            e.Cancel = True
            Text = "0"
            SelectAll()
        ElseIf CStr(e.NewValue) = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator Then
            e.Cancel = True
            Text = "0" & CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            SelectionStart = 2
        Else
            MyBase.OnMaskBox_ValueChanging(sender, e)
        End If

    End Sub

    Public Function GetInt32() As Int32
        Dim liValue As Int32

        ' Returns the value that Math.IsNumeric leaves in the variable when it reports success,
        ' and 0 otherwise; the other getters work the same way.
        If Math.IsNumeric(MyBase.Text, liValue) Then
            Return liValue
        Else
            Return 0
        End If
    End Function

    Public Function GetSingle() As Single
        Dim lsValue As Single
        If Math.IsNumeric(MyBase.Text, lsValue) Then
            Return lsValue
        Else
            Return 0
        End If
    End Function

    Public Function GetDouble() As Double
        Dim lsValue As Double
        If Math.IsNumeric(MyBase.Text, lsValue) Then
            Return lsValue
        Else
            Return 0
        End If
    End Function

End Class
