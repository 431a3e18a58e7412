' A modal dialog for editing an analysis template's name, default flag and, optionally, its
' wavelength filter inputs. Callers build it from an existing template, which prefills the name
' and flag, or from bare filter inputs. They then call ShowDialog with a parent form and, after
' OK, read TemplateName, TemplateIsDefault and FilterInputs. Every edit to the name, checkbox or
' filter re-runs EnableControls, which keeps OK enabled only while a name is present.
Imports ZaldaTix.Common
Imports ZaldaTix.Languages

Public NotInheritable Class frmTemplate

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' On a modal form, assigning DialogResult closes the form and becomes ShowDialog's return
        ' value.
        DialogResult = DialogResult.OK
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub
    Private Sub chkMakeDefault_CheckedChanged(sender As Object, e As EventArgs) Handles chkMakeDefault.CheckedChanged
        EnableControls()
    End Sub
    Private Sub txtName_EditValueChanged(sender As Object, e As EventArgs) Handles txtName.EditValueChanged
        EnableControls()
    End Sub
    Private Sub ucFilter_Changed() Handles ucFilter.Changed
        EnableControls()
    End Sub

    Friend ReadOnly Property TemplateName() As String
        Get
            Return txtName.Text
        End Get
    End Property

    Friend ReadOnly Property TemplateIsDefault() As Boolean
        Get
            Return chkMakeDefault.Checked
        End Get
    End Property

    Friend Property AllowStandalone250Filter() As Boolean
        Get
            Return ucFilter.AllowStandalone250Filter
        End Get
        Set(value As Boolean)
            ucFilter.AllowStandalone250Filter = value
        End Set
    End Property

    ''' <summary>
    ''' This is the same object passed to the constructor and handed to ucFilter, or Nothing when
    ''' none was given.
    ''' </summary>
    Friend ReadOnly Property FilterInputs() As WavelengthFilterInputs
        Get
            Return _FilterInputs
        End Get
    End Property
    Private _FilterInputs As WavelengthFilterInputs

    Sub New(aiAvailableFilters() As eWavelengthFilterType, aoTemplate As AnalysisTemplate)
        ' aoTemplate must not be Nothing, because its FilterInputs is read before anything else.
        Me.New(aiAvailableFilters, aoTemplate.FilterInputs)
        txtName.Text = aoTemplate.Name.GetValue()
        chkMakeDefault.Checked = aoTemplate.IsDefault.GetValue()
    End Sub

    Sub New(aiAvailableFilters() As eWavelengthFilterType, aoFilterInputs As WavelengthFilterInputs)
        ' This call is required by the designer.
        InitializeComponent()
        ucFilter.AvailableFilters = aiAvailableFilters
        ' Without filter inputs the filter control is hidden and FilterInputs stays Nothing.
        If aoFilterInputs Is Nothing Then
            ucFilter.Hide()
        Else
            _FilterInputs = aoFilterInputs
            ucFilter.FilterInputs = FilterInputs
        End If
        Text = Strings.Template
        chkMakeDefault.Text = Strings.TemplateMakeDefault
        lblName.Text = Strings.Name
        txtName.AccessibilityObject.Name = lblName.Text
        btnOK.Text = Strings.OK
        btnCancel.Text = Strings.Cancel
        EnableControls()
    End Sub
    Private Sub EnableControls()
        ' Only the length is checked, so a name of spaces still enables OK.
        btnOK.Enabled = (txtName.Text.Length > 0)
    End Sub

    Public Sub HideDialog()
        Close()
    End Sub

    Overloads Function ShowDialog(aoParent As Form) As DialogResult
        Owner = aoParent
        Try
            ' Example: a parent at Left 100 and 800 wide with a 400-wide dialog gives 100 + (400 \
            ' 2) = 300.
            Left = aoParent.Left + ((aoParent.Width - Width) \ 2)
            Top = aoParent.Top + ((aoParent.Height - Height) \ 2)
            ' Manual is needed so the computed Left and Top are used instead of a default
            ' placement.
            StartPosition = FormStartPosition.Manual
        Catch
            StartPosition = FormStartPosition.CenterScreen
        End Try
        Return MyBase.ShowDialog(aoParent)
    End Function

End Class
