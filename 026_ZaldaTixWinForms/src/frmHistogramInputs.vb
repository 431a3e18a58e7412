' A modal dialog that edits the lower bound, upper bound and class interval of a histogram
' settings object handed in by the caller. The constructor localizes the labels, adds unit names
' when the interval has units, builds a regex edit mask for each box, and fills the boxes from the
' current values with OK disabled. Any edit enables OK, and OK parses all three boxes and writes
' them back into that same object. ShowDialog(owner) dims the owner and centers the dialog over
' it; HideDialog disposes that dimmer, so it needs ShowDialog to have run first.
Imports ZaldaTix.Common

Namespace ZaldaTix.WinForms
    Friend NotInheritable Class frmHistogramInputs
        ''' <summary>
        ''' This is the caller's own object, not a copy, so OK's writes are seen through the
        ''' caller's reference once the dialog returns.
        ''' </summary>
        Private m_HistogramData As HistogramInputs    ' holds Histogram Settings object

        ''' <summary>
        ''' Created only in ShowDialog and disposed only in HideDialog.
        ''' </summary>
        Private m_DimmerWindow As LORDATIX.UI.Win.DimmerWindow

        Public Sub New(ByVal p_Inputs As HistogramInputs)
            InitializeComponent()

            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog

            ' set the title for the form
            Me.Text = Languages.My.Resources.Strings.Histogram

            lblLower.Text = Languages.My.Resources.Strings.LowerBound
            txtLower.AccessibilityObject.Name = lblLower.Text
            lblUpper.Text = Languages.My.Resources.Strings.UpperBound
            txtUpper.AccessibilityObject.Name = lblUpper.Text
            lblInterval.Text = Languages.My.Resources.Strings.ClassInterval
            txtInterval.AccessibilityObject.Name = lblInterval.Text

            btnOK.Text = Languages.My.Resources.Strings.OK
            btnCancel.Text = Languages.My.Resources.Strings.Cancel

            Dim lowerEditMaskUnit, upperEditMaskUnit As String
            ' Only the interval decides whether units are shown, but each label gets its own
            ' value's unit name.
            If p_Inputs.Interval.HasUnits Then
                lblLower.Text += p_Inputs.LowerBound.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
                lblUpper.Text += p_Inputs.UpperBound.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
                lblInterval.Text += p_Inputs.Interval.Unit.ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
                ' Metric units pick one prefix token and other units pick another; with no units a
                ' dash is used. The token becomes an optional prefix in the masks below.
                If p_Inputs.Interval.Unit.Metric Then
                    lowerEditMaskUnit = "{distance}"
                    upperEditMaskUnit = "{distance}"
                Else
                    lowerEditMaskUnit = "{length}"
                    upperEditMaskUnit = "{length}"
                End If
            Else
                lowerEditMaskUnit = LORDATIX.Constants.DashCharacter
                upperEditMaskUnit = LORDATIX.Constants.DashCharacter
            End If

            ' The mask allows an optional sign, the optional prefix, spaces, then a number whose
            ' fraction is capped by the value's display digits. For example, with "." as the
            ' decimal symbol and 2 digits, "12.34", "12.", "12" and ".5" match, but "12.345" does
            ' not. The symbol is escaped so that "." means a literal dot.
            txtLower.Properties.Mask.EditMask = "^[+-]?" & lowerEditMaskUnit & "?[ ]*((\d+\" & LORDATIX.Core.Formatting.DecimalSymbol & "\d{0," & _
                                                  p_Inputs.LowerBound.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                                                  "})|((\d+\" & LORDATIX.Core.Formatting.DecimalSymbol & "?)|(\" & LORDATIX.Core.Formatting.DecimalSymbol & "\d+)))$"
            ' Both prefix variables always hold the same token, so reusing the lower one for the
            ' interval gives the same prefix.
            txtInterval.Properties.Mask.EditMask = "^[+-]?" & lowerEditMaskUnit & "?[ ]*((\d+\" & LORDATIX.Core.Formatting.DecimalSymbol & "\d{0," & _
                                                  p_Inputs.Interval.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                                                  "})|((\d+\" & LORDATIX.Core.Formatting.DecimalSymbol & "?)|(\" & LORDATIX.Core.Formatting.DecimalSymbol & "\d+)))$"
            txtUpper.Properties.Mask.EditMask = "^[+-]?" & upperEditMaskUnit & "?[ ]*((\d+\" & LORDATIX.Core.Formatting.DecimalSymbol & "\d{0," & _
                                                  p_Inputs.UpperBound.DisplayFormat.NumberDecimalDigits.ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                                                  "})|((\d+\" & LORDATIX.Core.Formatting.DecimalSymbol & "?)|(\" & LORDATIX.Core.Formatting.DecimalSymbol & "\d+)))$"

            txtLower.Text = p_Inputs.LowerBound.ToString()
            txtInterval.Text = p_Inputs.Interval.ToString()
            txtUpper.Text = p_Inputs.UpperBound.ToString()
            ' OK is disabled after the boxes are filled, so change events raised by filling them
            ' cannot leave it enabled.
            btnOK.Enabled = False

            m_HistogramData = p_Inputs
        End Sub

        ''' <summary>
        ''' Any edit enables OK, even one that restores the original text. Format checking is left
        ''' to the mask.
        ''' </summary>
        Private Sub txtLower_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLower.EditValueChanged
            Utils.AddTrace("frmStatChartWizardDataHistogramInputs", "txtLower_EditValueChanged", txtLower.Text)
            btnOK.Enabled = True
        End Sub

        Private Sub txtUpper_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUpper.EditValueChanged
            Utils.AddTrace("frmStatChartWizardDataHistogramInputs", "txtUpper_EditValueChanged", txtUpper.Text)
            btnOK.Enabled = True
        End Sub

        Private Sub txtInterval_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInterval.EditValueChanged
            Utils.AddTrace("frmStatChartWizardDataHistogramInputs", "txtInterval_EditValueChanged", txtInterval.Text)
            btnOK.Enabled = True
        End Sub

        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
            Utils.AddTrace("frmStatChartWizardDataHistogramInputs", "btnCancel_Click")
            ' Closes without touching m_HistogramData, so the caller's values stay as they were.
            Me.Close()
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
            Utils.AddTrace("frmStatChartWizardDataHistogramInputs", "btnOK_Click")

            ' CSng converts with the current culture. All values are converted before any bound
            ' is set; if one conversion fails, nothing changes and the dialog stays open.
            Dim lowerValue, upperValue, intervalValue As Single
            Try
                lowerValue = CSng(txtLower.Text)
                upperValue = CSng(txtUpper.Text)
                intervalValue = CSng(txtInterval.Text)
            Catch ex As InvalidCastException
                DialogResult = System.Windows.Forms.DialogResult.None
                Return
            End Try

            ' All three parses have already succeeded before the first write, so the object is
            ' never left half updated.
            m_HistogramData.LowerBound.SetValue(lowerValue)

            m_HistogramData.UpperBound.SetValue(upperValue)

            m_HistogramData.Interval.SetValue(intervalValue)

            ' The values are written before closing, so they are current when ShowDialog returns.
            Me.Close()
        End Sub

        ''' <summary>
        ''' Hide the dialog and dispose of the dimmer window
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub HideDialog()
            ' m_DimmerWindow is only assigned in ShowDialog, so calling this earlier finds it
            ' empty.
            m_DimmerWindow.Dispose()
            Me.Close()
        End Sub

        ''' <summary>
        ''' Overloads the Form's ShowDialog.  Pops up the Inputs dialog over a dimmed owner
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function ShowDialog(owner As Form) As System.Windows.Forms.DialogResult
            ' The dimmer covers the owner's desktop bounds at 20% opacity. It is shown as owned by
            ' the owner, so it stays above it.
            m_DimmerWindow = New LORDATIX.UI.Win.DimmerWindow()
            m_DimmerWindow.DesktopBounds = owner.DesktopBounds
            m_DimmerWindow.Enabled = True
            m_DimmerWindow.Opacity = 0.2
            m_DimmerWindow.Show(owner)
            m_DimmerWindow.Visible = True

            'Handle multiple Monitor Screen defect
            Me.Owner = owner
            Try
                ' This uses integer division. For example, if the owner has Left 100 and Width 800
                ' and the dialog has Width 400, Left = 100 + (800 - 400) \ 2 = 300.
                Me.Left = owner.Left + (owner.Width - Me.Width) \ 2
                Me.Top = owner.Top + (owner.Height - Me.Height) \ 2
                ' Manual makes WinForms keep the Left and Top just computed instead of placing the
                ' form itself.
                Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Catch ex As Exception
                ' If positioning throws, the dialog is centered on the screen instead.
                Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            End Try

            ' This blocks until the dialog closes and returns the base form's result.
            Return MyBase.ShowDialog(owner)
        End Function

    End Class
End Namespace
