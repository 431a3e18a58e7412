' Dialog that edits the wheel offsets of an analysis. Load fills the wheel-count dropdown with
' even counts from 2 to 12, selects twice the current offset count, builds a table with one row
' per offset, and binds it to the grid. Changing the count adds or removes rows, and editing a
' value marks the form changed, which enables OK. OK writes the table back into the analysis's
' WheelOffsets and WheelCount. Cancel writes nothing, since edits live only in the table.
Imports ZaldaTix.Common.Analyses.PG
Imports My.Resources

Namespace ZaldaTix.WinForms
Friend NotInheritable Class frmWheelOffsets

    ''' <summary>
    ''' Becomes True only at the end of Load, so the handlers ignore events raised while the form is
    ''' being set up, before dsOffsets exists.
    ''' </summary>
    Private Shadows blnGotFocus As Boolean = False
    Private blnIsChanged As Boolean = False
    Private dsOffsets As System.Data.DataTable
    Private rProfileProceed As Common.Analyses.PG.Analysis

    Public Sub New(ByVal r As Common.Analyses.PG.Analysis)

        InitializeComponent()
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        rProfileProceed = r

    End Sub

#Region "Events"
#Region " Button Click"

    ' CANCEL PRESSED
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Utils.AddTrace(Me.Name, "CancelPressed", ddWheelCount.Text)
        Me.Close()
    End Sub

    ' OK PRESSED
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        Utils.AddTrace(Me.Name, "OKPressed", ddWheelCount.Text)  ' log the data

        ' The offset array is sized to half the wheel count, e.g. 8 wheels give 4 offsets. Column
        ' 1 of each row is then copied as a Single, in row order.
        rProfileProceed.WheelOffsets.Resize(CInt(0.5 * ddWheelCount.SelectedInt32Item().Value), False)
        For ii As Integer = 0 To dsOffsets.Rows.Count - 1
            rProfileProceed.WheelOffsets.SetValue(CSng(dsOffsets.Rows(ii)(1)), ii)
        Next ii
        ' WheelCount is derived back from the array length, so 4 offsets store 8.
        rProfileProceed.WheelCount.SetValue(rProfileProceed.WheelOffsets.Length * 2)

        Me.Close()
    End Sub
#End Region

    ' Wheel count changed
    Private Sub ddWheelCount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddWheelCount.SelectedIndexChanged

        If blnGotFocus Then

            Utils.AddTrace(Me.Name, "Changed to", ddWheelCount.Text)  ' log the data

            ' add more rows
            If ddWheelCount.SelectedInt32Item().Value * 0.5 > dsOffsets.Rows.Count Then

                ' Appends rows up to half the count, e.g. 2 rows and 8 wheels add rows 3 and 4.
                ' Each name uses the row count after the add, so the numbering continues, and each
                ' value starts at "0.0".
                For ii As Integer = dsOffsets.Rows.Count + 1 To ddWheelCount.SelectedInt32Item().Value \ 2
                    Dim row As DataRow = dsOffsets.Rows.Add()
                    row(0) = Strings.Offset & " " & dsOffsets.Rows.Count.ToString(System.Globalization.CultureInfo.CurrentCulture)
                    row(1) = "0.0"
                Next ii

                ' reduce number of rows
            Else
                ' Removes rows from the last index down to half the count, so earlier indices stay
                ' valid. E.g. 6 rows and 4 wheels remove indices 5 to 2 and leave 2 rows. An equal
                ' count removes nothing.
                For ii As Integer = dsOffsets.Rows.Count - 1 To ddWheelCount.SelectedInt32Item().Value \ 2 Step -1
                    dsOffsets.Rows.RemoveAt(ii)
                Next
            End If

            ' mark as changed
            blnIsChanged = True

            SetControlStates()
        End If

        ' set the diagram
        Select Case ddWheelCount.SelectedInt32Item().Value

            ' Runs whether or not blnGotFocus is set, so the selection made in Load also picks the
            ' picture. Only 2, 6 and 12 have a diagram, and other counts clear it.
            Case 2 : picDiagram.Image = My.Resources.qr
            Case 6 : picDiagram.Image = My.Resources.qs
            Case 12 : picDiagram.Image = My.Resources.qq
            Case Else : picDiagram.Image = Nothing
        End Select
    End Sub

    ' Offset changed
    Private Sub grdOffsetsView_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles grdOffsetsView.CellValueChanged

        If blnGotFocus Then
            ' The row handle is used directly as the index into dsOffsets to log the offset's name
            ' and new value.
            Utils.AddTrace(Me.Name, CStr(dsOffsets.Rows(e.RowHandle)(0)), CStr(dsOffsets.Rows(e.RowHandle)(1)))  ' log the data
            blnIsChanged = True
            SetControlStates()
        End If
    End Sub
#End Region


    Private Sub frmWheelOffsets_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Strings.WheelOffsets

        'set controls
        btnOK.Text = Strings.OK
        btnCancel.Text = Strings.Cancel
        lblWheelCount.Text = Strings.WheelCount
        ddWheelCount.AccessibilityObject.Name = lblWheelCount.Text
        'fill combo and set selected item
        ddWheelCount.AddItem("2", 2)
        ddWheelCount.AddItem("4", 4)
        ddWheelCount.AddItem("6", 6)
        ddWheelCount.AddItem("8", 8)
        ddWheelCount.AddItem("10", 10)
        ddWheelCount.AddItem("12", 12)

        ' Selects the item whose value is twice the stored offset count, e.g. 3 offsets select 6.
        ddWheelCount.SetCurrentItem(rProfileProceed.WheelOffsets.Length * 2)

        ' Create a table
        dsOffsets = Tables.CreateWheelOffsetsTable(rProfileProceed)

        ' Bind datasource of the data entry grid
        grdOffsets.DataSource = dsOffsets

        ' Make the offset name cell read-only
        grdOffsetsView.Columns(0).OptionsColumn.AllowEdit = False
        grdOffsetsView.Columns(0).OptionsColumn.ReadOnly = True

        ' Assign the numeric mask to the offset value column
        grdOffsetsView.Columns(1).ColumnEdit = txtOffset

        ' Update the column formats of the grid
        grdOffsets.UpdateColumnFormats()

        blnGotFocus = True

    End Sub
#Region "functions"

    ' set the controls according to blnIsChanged
    Private Sub SetControlStates()

        'enable/disable OK
        btnOK.Enabled = blnIsChanged
    End Sub

#End Region


End Class
End Namespace
