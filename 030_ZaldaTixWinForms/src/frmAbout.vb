Imports ZaldaTix.Reports
Imports ZaldaTix.Languages

Friend NotInheritable Class frmAbout
#Region "Methods"
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub AboutBox1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        btnClose.Text = Strings.Close
        Me.Text = Strings.About
        lblProduct.Text = Strings.ZaldaTix & " " & ReportUtils.VersionText
        lblLegal.Text = Strings.Legal
        lblCopyright.Text = Strings.Copyright
        lblPhone.Text = "+1 555-555-0100"
    End Sub


    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub lnkRoadProfile_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkRoadProfile.LinkClicked
        Try
            Process.Start("https://www.product.example/")
        Catch
            ' A common error is for the suggested process to be unavailable.  When
            ' this happens, we can assume that the suggested browser is not installed
            ' and we will just ignore the error.
        End Try
    End Sub

    Private Sub lnkPrisavia_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkPrisavia.LinkClicked
        Try
            Process.Start("https://www.company.example/")
        Catch
            ' A common error is for the suggested process to be unavailable.  When
            ' this happens, we can assume that the suggested browser is not installed
            ' and we will just ignore the error.
        End Try
    End Sub

    Public Sub HideDialog()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Centres the dialog over aoParent, then shows it modally. If aoParent is Nothing, reading its
    ''' position throws and the dialog is centred on screen instead.
    ''' </summary>
    Public Overloads Sub ShowDialog(ByVal aoParent As Form)
        Me.Owner = aoParent
        Try
            ' Integer division keeps the position whole. A parent at Left 100 and Width 800 with a
            ' 600-wide dialog gives Left 200.
            Me.Left = aoParent.Left + (aoParent.Width - Me.Width) \ 2
            Me.Top = aoParent.Top + (aoParent.Height - Me.Height) \ 2
            ' Without Manual, the designer's CenterScreen would override these coordinates.
            Me.StartPosition = FormStartPosition.Manual
        Catch
            ' In case the dialog is too wide or something, fall back to centering
            ' using Windows.
            Me.StartPosition = FormStartPosition.CenterScreen
        End Try
        ' The cast binds to the base Form overload. An unqualified ShowDialog(aoParent) would call
        ' this method again.
        DirectCast(Me, Form).ShowDialog(aoParent)
    End Sub

#End Region
End Class
