' Lets the user edit an analysis's wheel offsets, where each offset covers a pair of wheels. Load
' fills the wheel-count dropdown, selects twice the current offset count, and binds a table with
' one row per offset to the grid. Changing the count adds or removes rows so the row count stays
' at half the wheel count. OK copies the table back into the analysis's offsets and wheel count,
' and Cancel closes without writing anything.
Imports System.Globalization
Imports ZaldaTix.Common.Analyses.PG
Imports ZaldaTix.Languages
Imports ZaldaTix.Reports.Analyses.PG.Tables
Imports LORDATIX.Properties
Imports ZaldaTix.Reports.Analyses.PG
Imports ZaldaTix.Common.Colors
Imports ZaldaTix.Common

Friend NotInheritable Class frmWheelOffsets

#Region "Declarations"
    ''' <summary>
    ''' Set by any row-count change or cell edit made after Load; it is the only thing that enables
    ''' OK.
    ''' </summary>
    Private mbChanged As Boolean
    ''' <summary>
    ''' Stays False until Load finishes, so events raised while the controls are being filled do not
    ''' count as user changes.
    ''' </summary>
    Private mbReady As Boolean

    Private moOffsetsTable As DataTable
    Private ReadOnly moAnalysis As ZaldaTix.Common.Analyses.PG.Analysis
#End Region

#Region "Form events"
    Private Sub frmWheelOffsets_Load(ByVal sender As Object, 
                                     ByVal e As EventArgs) Handles MyBase.Load
        Text = Strings.WheelOffsets
        btnOK.Text = Strings.OK
        btnCancel.Text = Strings.Cancel
        lblWheelCount.Text = Strings.WheelCount

        ddWheelCount.AccessibilityObject.Name = lblWheelCount.Text

        ddWheelCount.AddItem("2", 2)
        ddWheelCount.AddItem("4", 4)
        ddWheelCount.AddItem("6", 6)
        ddWheelCount.AddItem("8", 8)
        ddWheelCount.AddItem("10", 10)
        ddWheelCount.AddItem("12", 12)

        ' Each offset covers two wheels, so three stored offsets select the "6" item.
        ddWheelCount.SetCurrentItem(moAnalysis.WheelOffsets.Length * 2)

        moOffsetsTable = CreateWheelOffsetsTable(moAnalysis)
        grdOffsets.DataSource = moOffsetsTable

        grdOffsetsView.Columns(0).OptionsColumn.AllowEdit = False
        grdOffsetsView.Columns(0).OptionsColumn.ReadOnly = True
        grdOffsetsView.Columns(1).ColumnEdit = txtOffset

        grdOffsets.UpdateColumnFormats()

        mbReady = True
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object,
                                ByVal e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object,
                            ByVal e As EventArgs) Handles btnOK.Click

        ' The dropdown holds only even values, so halving is exact: 8 wheels resize the offsets to
        ' 4.
        moAnalysis.WheelOffsets.Resize(CInt(0.5*ddWheelCount.SelectedInt32Item.Value),
                                       False)

        ' Row index is used as the offset index, which relies on the dropdown handler keeping one
        ' row per wheel pair.
        For liIdx As Integer = 0 To moOffsetsTable.Rows.Count - 1
            moAnalysis.WheelOffsets.SetValue(CSng(moOffsetsTable.Rows(liIdx).Item(1)),
                                             liIdx)
        Next

        moAnalysis.WheelCount.SetValue(moAnalysis.WheelOffsets.Length * 2)

        Close()
    End Sub

    Private Sub ddWheelCount_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddWheelCount.SelectedIndexChanged
        If mbReady Then
            If ddWheelCount.SelectedInt32Item.Value*0.5 > moOffsetsTable.Rows.Count Then
                ' Going from 2 rows to 6 wheels adds one row; its label uses the count after the
                ' add, so it reads "Offset 3".
                For liIdx As Integer = moOffsetsTable.Rows.Count + 1 To ddWheelCount.SelectedInt32Item.Value\2
                    Dim loRow As DataRow = moOffsetsTable.Rows.Add()
                    loRow(0) = Strings.Offset & " " &
                               moOffsetsTable.Rows.Count.ToString(CultureInfo.CurrentCulture)
                    loRow(1) = "0"
                Next
            Else
                ' Going from 4 rows to 4 wheels removes indexes 3 and 2, leaving 2 rows.
                For liIdx As Integer = moOffsetsTable.Rows.Count - 1 To ddWheelCount.SelectedInt32Item.Value\2 Step -1
                    moOffsetsTable.Rows.RemoveAt(liIdx)
                Next
            End If
            mbChanged = True

            SetControlStates()
        End If

        ' This sits outside the mbReady check, so the diagram follows every selection change. Only
        ' 2, 6 and 12 wheels have a picture.
        Select Case ddWheelCount.SelectedInt32Item.Value
            Case 2
                picDiagram.Image = My.Resources.CPG2Wheel
            Case 6
                picDiagram.Image = My.Resources.CPG6Wheel
            Case 12
                picDiagram.Image = My.Resources.CPG12Wheel
            Case Else
                picDiagram.Image = Nothing
        End Select
    End Sub

    Private Sub grdOffsetsView_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles grdOffsetsView.CellValueChanged
        If mbReady Then
            mbChanged = True
            SetControlStates()
        End If
    End Sub
#End Region

#Region "Constructor"
    Public Sub New(aoAnalysis As ZaldaTix.Common.Analyses.PG.Analysis)
        InitializeComponent()

        FormBorderStyle = FormBorderStyle.FixedDialog

        moAnalysis = aoAnalysis
    End Sub
#End Region

#Region "Helper methods"
    Private Sub SetControlStates()
        btnOK.Enabled = mbChanged
    End Sub

#End Region

End Class
