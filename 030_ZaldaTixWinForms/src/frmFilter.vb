''' <summary>
''' The wavelength filter dialog: a ucFilter between OK and Cancel. The filter control writes its
''' edits straight into the inputs it is given, so Cancel copies the values held on opening back.
''' </summary>
Public Class frmFilter
    Inherits DialogWindow

    Private WithEvents ucFilter As New ucFilter

    Public Sub New()
        Text = Languages.Strings.Filter
        btnOK.Text = Languages.Strings.OK
        btnCancel.Text = Languages.Strings.Cancel
        ClientSize = New Size(ucFilter.Width + 24, ucFilter.Height + btnOK.Height + 36)
        ucFilter.Location = New Point(12, 12)
        Controls.Add(ucFilter)
        btnOK.Location = New Point(ClientSize.Width - btnOK.Width * 2 - 18, ClientSize.Height - btnOK.Height - 12)
        btnCancel.Location = New Point(ClientSize.Width - btnCancel.Width - 12, btnOK.Top)
    End Sub

    Public Overloads Function ShowDialog(aoOwner As Form, aoInputs As Common.WavelengthFilterInputs, aoAvailable As Common.eWavelengthFilterType()) As DialogResult
        Dim loOriginal As New Common.WavelengthFilterInputs
        loOriginal.CopyFrom(aoInputs)
        ucFilter.AvailableFilters = aoAvailable
        ucFilter.FilterInputs = aoInputs
        Dim leResult As DialogResult = ShowDialog(aoOwner)
        If leResult <> DialogResult.OK Then aoInputs.CopyFrom(loOriginal)
        Return leResult
    End Function

    Private Sub ucFilter_Changed() Handles ucFilter.Changed
        btnOK.Enabled = ucFilter.IsValid
    End Sub
End Class
