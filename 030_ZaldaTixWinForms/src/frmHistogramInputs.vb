' Lets the user edit the lower bound, upper bound and class interval of a histogram held in a
' HistogramInputs object. The constructor localises the captions and appends unit names. It then
' builds an input mask for each box from the unit system and each value's display decimals, and
' fills the boxes with the current values. Any edit enables OK, and OK writes the parsed numbers
' back through the HistogramInputs given to the constructor. ShowDialog centres the form over its
' parent.
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports LORDATIX.Units

Friend NotInheritable Class frmHistogramInputs

#Region " Fields "

    ''' <summary>
    ''' Kept so btnOK_Click can write the edited values back through its three members.
    ''' </summary>
    Private ReadOnly moInputs As HistogramInputs

#End Region

#Region " Constructor "

    Public Sub New(aoInputs As HistogramInputs)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.Text = Strings.Histogram

        Me.lblLower.Text = Strings.LowerBound
        ' Accessible names are copied before the unit suffix is appended below, so they hold only
        ' the localised caption.
        Me.txtLower.AccessibilityObject.Name = Me.lblLower.Text
        Me.lblUpper.Text = Strings.UpperBound
        Me.txtUpper.AccessibilityObject.Name = Me.lblUpper.Text
        Me.lblInterval.Text = Strings.ClassInterval
        Me.txtInterval.AccessibilityObject.Name = Me.lblInterval.Text

        Me.btnOK.Text = Strings.OK
        Me.btnCancel.Text = Strings.Cancel

        'Get EdtiMask Format
        Dim lsInteger As String
        Dim lsDecimal As String
        ' The interval's units decide the masks for all three boxes. lsInteger feeds the
        ' lower-bound and interval masks and lsDecimal the upper-bound mask; each fills the
        ' quantifier for digits before the separator.
        If aoInputs.Interval.HasUnits Then
            Me.lblLower.Text += aoInputs.LowerBound.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
            Me.lblUpper.Text += aoInputs.UpperBound.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)
            Me.lblInterval.Text += aoInputs.Interval.Unit.ToString(UnitFormat.ShortNameSpaceAndParantheses)

            If aoInputs.Interval.Unit.Metric Then
                lsInteger = "0,2"
                lsDecimal = "0,2"
            Else
                lsInteger = "0,3"
                lsDecimal = "1,3"
            End If
        Else
            lsInteger = "0,1"
            lsDecimal = "1"
        End If

        ' Need to use this syntax so it covers translations (not a .net number)
        Me.txtLower.Properties.Mask.EditMask = "\d{" & lsInteger & "}(\R.\d{1," & aoInputs.LowerBound.DisplayFormat.NumberDecimalDigits.ToString(Globalization.CultureInfo.InvariantCulture) & "})?"
        Me.txtInterval.Properties.Mask.EditMask = "\d{" & lsInteger & "}(\R.\d{1," & aoInputs.Interval.DisplayFormat.NumberDecimalDigits.ToString(Globalization.CultureInfo.InvariantCulture) & "})?"
        Me.txtUpper.Properties.Mask.EditMask = "\d{" & lsDecimal & "}(\R.\d{1," & aoInputs.UpperBound.DisplayFormat.NumberDecimalDigits.ToString(Globalization.CultureInfo.InvariantCulture) & "})?"

        Me.txtLower.Text = aoInputs.LowerBound.ToString()
        Me.txtInterval.Text = aoInputs.Interval.ToString()
        Me.txtUpper.Text = aoInputs.UpperBound.ToString()
        ' This comes after the text assignments, which can raise EditValueChanged and enable OK,
        ' so the dialog still opens with OK disabled until the user edits.
        Me.btnOK.Enabled = False

        Me.moInputs = aoInputs

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub txtLower_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLower.EditValueChanged

        Me.btnOK.Enabled = True

    End Sub

    Private Sub txtUpper_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUpper.EditValueChanged

        Me.btnOK.Enabled = True

    End Sub

    Private Sub txtInterval_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInterval.EditValueChanged

        Me.btnOK.Enabled = True

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.Close()

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' When any box is empty, nothing is written and resetting DialogResult to None keeps the
        ' form open.
        If String.IsNullOrEmpty(Me.txtLower.Text) OrElse String.IsNullOrEmpty(Me.txtUpper.Text) OrElse String.IsNullOrEmpty(Me.txtInterval.Text) Then
            Me.DialogResult = DialogResult.None
            Return
        End If
        ' CSng parses with the current culture.
        Me.moInputs.LowerBound.SetValue(CSng(Me.txtLower.Text))
        Me.moInputs.UpperBound.SetValue(CSng(Me.txtUpper.Text))
        Me.moInputs.Interval.SetValue(CSng(Me.txtInterval.Text))

        Me.Close()

    End Sub

#End Region

#Region " Public Methods "

    Public Sub HideDialog()

        Me.Close()

    End Sub

    Public Overloads Function ShowDialog(aoParent As Form) As DialogResult

        Me.Owner = aoParent
        Try
            ' Integer division centres the form over the parent. If aoParent is Nothing this
            ' throws, and the fallback centres the form on screen instead.
            Me.Left = aoParent.Left + (aoParent.Width - Me.Width) \ 2
            Me.Top = aoParent.Top + (aoParent.Height - Me.Height) \ 2
            Me.StartPosition = FormStartPosition.Manual
        Catch ex As Exception
            Me.StartPosition = FormStartPosition.CenterScreen
        End Try

        Return MyBase.ShowDialog(aoParent)

    End Function

#End Region

End Class
