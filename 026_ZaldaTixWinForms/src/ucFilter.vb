Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Namespace ZaldaTix.WinForms
''' <summary>
''' Displays information for a filter
''' </summary>
Friend NotInheritable Class ucFilter
#Region "Variables"

    '** Modes when the control is in start
    Private _inaStartMode As New Stack(Of Boolean)

    '** The filter inputs being configured by this control
    Private _FilterInputs As LORDATIX.WavelengthFilterInputs

    '** Raised when a filter setting changes
    Friend Event Changed()

    '** The filter types available in this control
    Private _Available As LORDATIX.WavelengthFilterType.eWavelengthFilterType()

    '** Determines the visibility of a check box for applying the filter
    Private _ApplyVisible As Boolean

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        txtShortCutoff.Properties.Mask.EditMask = My.Resources.Strings.CommonDecimalMask4Digits
        txtLongCutoff.Properties.Mask.EditMask = My.Resources.Strings.CommonDecimalMask4Digits

        '** In Start
        _inaStartMode.Push(True)

    End Sub

#End Region

#Region "Events"
    ''' <summary>
    ''' Handles the changing of the filter type via the dropdown
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ddFilterType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddFilterType.SelectedIndexChanged
        ' Setting SelectedIndex or SelectedItem inside UpdateContent also raises this event. This
        ' check skips those, so only a user pick writes back, and the -1 index set there never
        ' reaches the cast below.
        If InStartMode() Then
            Dim xddFilterType As ImageComboBoxEdit = CType(sender, ImageComboBoxEdit)
            Utils.AddTrace(Me.Name, xddFilterType.Name, xddFilterType.Text)

            _FilterInputs.FilterType.SetValue(CType(CType(xddFilterType.SelectedItem, ImageComboBoxItem).Value, LORDATIX.WavelengthFilterType.eWavelengthFilterType))

            '** Update the screen
            UpdateContent()

            '** Raise our Changed Event so the parent can update if needed
            RaiseEvent Changed()

        End If
    End Sub

    ''' <summary>
    ''' Handles updating the short cutoff value
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub txtShortCutoff_EditValueChanged(sender As Object, e As EventArgs) Handles txtShortCutoff.EditValueChanged
        If InStartMode() Then
            Utils.AddTrace(Me.Name, "txtShortCutoff", Me.txtShortCutoff.Text)

            '(Small – or lower, short, high frequency-cutoff) 
            '(Large – outer or upper, long, low frequency-cutoff) 
            Select Case _FilterInputs.FilterType.GetValue
                ' Each filter type keeps its own short cutoff, so switching types brings back that
                ' type's last value. Highpass types have no short cutoff and their box is hidden,
                ' so they are not handled.
                Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass
                    ' CType from String to Single follows the VB conversion rules, which parse
                    ' with the current culture.
                    _FilterInputs.LPShortCutoff.SetValue(CType(Me.txtShortCutoff.Text, Single))
                Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
                    _FilterInputs.BPShortCutoff.SetValue(CType(Me.txtShortCutoff.Text, Single))
                Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageBandpass
                    _FilterInputs.MABPShortCutoff.SetValue(CType(Me.txtShortCutoff.Text, Single))
                Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass
                    _FilterInputs.MAShortCutoff.SetValue(CType(Me.txtShortCutoff.Text, Single))
            End Select

            '** Raise our Changed Event so the parent can update if needed
            RaiseEvent Changed()
        End If
    End Sub

    ''' <summary>
    ''' Handles updating the long cutoff value
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub txtLongCutoff_EditValueChanged(sender As Object, e As EventArgs) Handles txtLongCutoff.EditValueChanged
        If InStartMode() Then
            Utils.AddTrace(Me.Name, "txtLongCutoff", Me.txtLongCutoff.Text)

            '(Small – or lower, short, high frequency-cutoff) 
            '(Large – outer or upper, long, low frequency-cutoff) 
            Select Case _FilterInputs.FilterType.GetValue
                ' Same pattern as the short cutoff. Lowpass types have no long cutoff and their
                ' box is hidden, so they are not handled.
                Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass
                    _FilterInputs.HPLongCutoff.SetValue(CType(Me.txtLongCutoff.Text, Single))
                Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
                    _FilterInputs.BPLongCutoff.SetValue(CType(Me.txtLongCutoff.Text, Single))
                Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageBandpass
                    _FilterInputs.MABPLongCutoff.SetValue(CType(Me.txtLongCutoff.Text, Single))
                Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageHighpass
                    _FilterInputs.MALongCutoff.SetValue(CType(Me.txtLongCutoff.Text, Single))
            End Select

            '** Raise our Changed Event so the parent can update if needed
            RaiseEvent Changed()
        End If
    End Sub

    ''' <summary>
    ''' Handles updating the apply 250 filter setting
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub chkApply250_CheckedChanged(sender As Object, e As EventArgs) Handles chkApply250.CheckedChanged
        If InStartMode() Then
            Dim xCheckEdit As CheckEdit = CType(sender, CheckEdit)
            Utils.AddTrace(Me.Name, xCheckEdit.Name, xCheckEdit.Checked.ToString)

            ' Stored whatever the current type is, although the box is shown only for None, when
            ' allowed, and for IRI.
            _FilterInputs.Apply250Filter.SetValue(xCheckEdit.Checked)

            '** Raise our Changed Event so the parent can update if needed
            RaiseEvent Changed()
        End If
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Informs if in start mode.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function InStartMode() As Boolean
        ' The stack always holds the True that the constructor pushed at its bottom. Peek never
        ' meets an empty stack as long as every push here is matched by one pop. True on top means
        ' the change came from the user. False on top means UpdateContent is writing to the
        ' controls.
        Return _inaStartMode.Peek
    End Function

    ''' <summary>
    ''' Changes the start mode.
    ''' </summary>
    ''' <param name="ainState">State of the control.</param>
    ''' <remarks></remarks>
    Private Sub ChangeStartMode(ByVal ainState As Boolean)
        ' True pops and False pushes False, so calls must come in pairs with False first. A lone
        ' True would remove the constructor's entry, and the next Peek would throw
        ' InvalidOperationException.
        If ainState Then
            _inaStartMode.Pop()
        Else
            _inaStartMode.Push(False)
        End If
    End Sub

    ''' <summary>
    ''' Sets the Filterinput
    ''' </summary>
    ''' <param name="FilterInputs"></param>
    ''' <remarks></remarks>
    Friend Sub SetFilterInputs(ByVal FilterInputs As LORDATIX.WavelengthFilterInputs)
        '** Store the filter inputs
        _FilterInputs = FilterInputs

        '** Initialize the control
        UpdateContent()
    End Sub

    ''' <summary>
    ''' Gets which filter types are available
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function GetAvailableFilters() As LORDATIX.WavelengthFilterType.eWavelengthFilterType()
        Return _Available
    End Function

    ''' <summary>
    ''' Sets which filter types are available.
    ''' </summary>
    ''' <param name="availableFilters">filter types to expose.</param>
    ''' <remarks></remarks>
    Friend Sub SetAvailableFilters(ByVal availableFilters As LORDATIX.WavelengthFilterType.eWavelengthFilterType())
        ' Items are appended to the dropdown and never cleared here, so each call adds to what
        ' earlier calls added. Nothing is stored as is and hides the type dropdown in
        ' UpdateContent. Call this before SetFilterInputs, because the selection is only matched
        ' against the items when UpdateContent runs.
        _Available = availableFilters

        If (Not availableFilters Is Nothing) Then
            For Each xFilter As LORDATIX.WavelengthFilterType.eWavelengthFilterType In availableFilters
                AddFilter(xFilter)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Gets whether the apply 250 m filter check box should be displayed.
    ''' </summary>
    Friend Function GetApplyVisibility() As Boolean
        Return _ApplyVisible
    End Function

    ''' <summary>
    ''' Sets whether the apply 250 m filter check box should be displayed.
    ''' </summary>
    ''' <param name="visible"></param>
    Friend Sub SetApplyVisibility(ByVal visible As Boolean)
        _ApplyVisible = visible
        ' This applies at once, but UpdateContent only honours it for the None type. IRI always
        ' shows the box and every other type hides it.
        chkApply250.Visible = visible
    End Sub

    ''' <summary>
    ''' Adds a filter to this control.
    ''' </summary>
    ''' <param name="filter">Filter type to add</param>
    ''' <remarks></remarks>
    Private Sub AddFilter(ByVal filter As LORDATIX.WavelengthFilterType.eWavelengthFilterType)
        ' The last argument is the index into imlSmall: 0 bandpass, 1 highpass, 2 lowpass, and 4
        ' to 6 the moving-average icons. -1 shows no image, and index 3 is not used here. Types
        ' not listed are not added.
        Select Case filter
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass
                Me.ddFilterType.Properties.Items.Add(New ImageComboBoxItem(LORDATIX.WavelengthFilterType.ToString(filter), filter, 1))
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass
                Me.ddFilterType.Properties.Items.Add(New ImageComboBoxItem(LORDATIX.WavelengthFilterType.ToString(filter), filter, 2))
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
                Me.ddFilterType.Properties.Items.Add(New ImageComboBoxItem(LORDATIX.WavelengthFilterType.ToString(filter), filter, 0))
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.IRI
                Me.ddFilterType.Properties.Items.Add(New ImageComboBoxItem(LORDATIX.WavelengthFilterType.ToString(filter), filter, -1))
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageBandpass
                Me.ddFilterType.Properties.Items.Add(New ImageComboBoxItem(LORDATIX.WavelengthFilterType.ToString(filter), filter, 4))
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageHighpass
                Me.ddFilterType.Properties.Items.Add(New ImageComboBoxItem(LORDATIX.WavelengthFilterType.ToString(filter), filter, 5))
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass
                Me.ddFilterType.Properties.Items.Add(New ImageComboBoxItem(LORDATIX.WavelengthFilterType.ToString(filter), filter, 6))
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.None
                Me.ddFilterType.Properties.Items.Add(New ImageComboBoxItem(LORDATIX.WavelengthFilterType.ToString(filter), filter, -1))
        End Select
    End Sub

    ''' <summary>
    ''' Populates the controls on the screen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateContent()
        '** Change start mode
        ChangeStartMode(False)

        '** Draw Form
        Me.tblLayout.SuspendLayout()

        Dim xFilterClass As LORDATIX.WavelengthFilterType.eWavelengthFilterType
        ' With no list of available filters, the control shows the None layout whatever type the
        ' inputs hold. It still reads Apply250Filter, so SetFilterInputs needs non-Nothing inputs
        ' either way.
        If GetAvailableFilters() Is Nothing Then
            lblFilterType.Visible = False
            ddFilterType.Visible = False
            xFilterClass = LORDATIX.WavelengthFilterType.eWavelengthFilterType.None
        Else
            lblFilterType.Visible = True
            ddFilterType.Visible = True
            ' Clear the selection first, so a filter type missing from the list leaves the
            ' dropdown empty instead of showing the previous type.
            ddFilterType.SelectedIndex = -1

            xFilterClass = _FilterInputs.FilterType.GetValue
            For Each xFilter As ImageComboBoxItem In ddFilterType.Properties.Items
                If CInt(xFilter.Value) = xFilterClass Then
                    ddFilterType.SelectedItem = xFilter
                    Exit For
                End If
            Next
        End If

        Select Case xFilterClass
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.None
                lblShortCutoff.Visible = False
                txtShortCutoff.Visible = False
                lblLongCutoff.Visible = False
                txtLongCutoff.Visible = False
                chkApply250.Visible = GetApplyVisibility
                '** These values are not used for this filter type
                chkApply250.Checked = _FilterInputs.Apply250Filter.GetValue
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth4Bandpass
                lblShortCutoff.Visible = True
                txtShortCutoff.Visible = True
                lblLongCutoff.Visible = True
                txtLongCutoff.Visible = True
                chkApply250.Visible = False
                ' Setting Text raises EditValueChanged. The start-mode check keeps that from
                ' writing the same value back.
                txtShortCutoff.Text = _FilterInputs.BPShortCutoff.ToString
                txtLongCutoff.Text = _FilterInputs.BPLongCutoff.ToString
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Highpass
                lblShortCutoff.Visible = False
                txtShortCutoff.Visible = False
                lblLongCutoff.Visible = True
                txtLongCutoff.Visible = True
                chkApply250.Visible = False
                txtLongCutoff.Text = _FilterInputs.HPLongCutoff.ToString
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.Butterworth3Lowpass
                lblShortCutoff.Visible = True
                txtShortCutoff.Visible = True
                lblLongCutoff.Visible = False
                txtLongCutoff.Visible = False
                chkApply250.Visible = False
                txtShortCutoff.Text = _FilterInputs.LPShortCutoff.ToString
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.IRI
                ' When IRI is the only choice there is nothing to pick, so the type row is hidden
                ' as well.
                If ddFilterType.Properties.Items.Count = 1 Then
                    lblFilterType.Visible = False
                    ddFilterType.Visible = False
                End If
                lblShortCutoff.Visible = False
                txtShortCutoff.Visible = False
                lblLongCutoff.Visible = False
                txtLongCutoff.Visible = False
                chkApply250.Visible = True
                chkApply250.Checked = _FilterInputs.Apply250Filter.GetValue
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageBandpass
                lblShortCutoff.Visible = True
                txtShortCutoff.Visible = True
                lblLongCutoff.Visible = True
                txtLongCutoff.Visible = True
                chkApply250.Visible = False
                txtShortCutoff.Text = _FilterInputs.MABPShortCutoff.ToString
                txtLongCutoff.Text = _FilterInputs.MABPLongCutoff.ToString
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageHighpass
                lblShortCutoff.Visible = False
                txtShortCutoff.Visible = False
                lblLongCutoff.Visible = True
                txtLongCutoff.Visible = True
                chkApply250.Visible = False
                txtLongCutoff.Text = _FilterInputs.MALongCutoff.ToString
            Case LORDATIX.WavelengthFilterType.eWavelengthFilterType.MovingAverageLowpass
                lblShortCutoff.Visible = True
                txtShortCutoff.Visible = True
                lblLongCutoff.Visible = False
                txtLongCutoff.Visible = False
                chkApply250.Visible = False
                txtShortCutoff.Text = _FilterInputs.MAShortCutoff.ToString
        End Select
        ' Pairs with the SuspendLayout above, so all the visibility changes are laid out once.
        Me.tblLayout.ResumeLayout()

        '** Update language
        UpdateLanguage()

        '** Set that some control is in start mode
        ChangeStartMode(True)
    End Sub

    ''' <summary>
    ''' Updates the language of the control
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub UpdateLanguage()
        Me.lblFilterType.Text = My.Resources.Strings.FilterType
        ' Screen readers announce the editor by this name, so it is kept equal to the label text
        ' after each language change.
        Me.ddFilterType.AccessibilityObject.Name = lblFilterType.Text

        Dim xUnitText As String
        ' Only the label unit follows the project setting. The cutoff values are shown as stored,
        ' with no conversion in this control.
        If ZaldaTix.Common.Application.Project.UsingMetric.GetValue Then
            xUnitText = LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.Meters).ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
        Else
            xUnitText = LORDATIX.UnitConversion.Unit(LORDATIX.eUnit.Feet).ToString(LORDATIX.eUnitFormat.ShortNameSpaceAndParantheses)
        End If

        lblShortCutoff.Text = My.Resources.Strings.ShortCutoffWavelength + xUnitText
        Me.txtShortCutoff.AccessibilityObject.Name = lblShortCutoff.Text

        lblLongCutoff.Text = My.Resources.Strings.LongCutoffWavelength + xUnitText
        Me.txtLongCutoff.AccessibilityObject.Name = lblLongCutoff.Text

        Me.chkApply250.Text = My.Resources.Strings.Apply250Filter
    End Sub

#End Region

End Class
End Namespace
