''' <summary>
''' Lets the user pick a wavelength filter type from a drop-down, edit its short and long cutoff
''' wavelengths, and toggle a "250" filter option. Values go straight into a shared
''' WavelengthFilterInputs object. AvailableFilters fills the drop-down, and FilterInputs then
''' drives UpdateContent, which shows only the controls that the chosen type uses. While
''' UpdateContent runs, a stack-based Ready flag mutes the control handlers. Edits that are stored,
''' type changes, and IsValid transitions all raise Changed.
''' </summary>
Friend NotInheritable Class ucFilter
    Inherits DevExpress.XtraEditors.XtraUserControl

    Friend Event Changed()

#Region "Inputs/outputs"

    ''' <summary>
    ''' A stack rather than a single flag, so nested suspensions work. The constructor pushes the
    ''' bottom True; each Ready = False pushes, and each Ready = True pops, so they must be paired.
    ''' </summary>
    Private ReadOnly moReady As New Stack(Of Boolean)
    ''' <summary>
    ''' Reads the top of the stack: False while any suspension is open, True once each one has been
    ''' popped.
    ''' </summary>
    Private Property Ready As Boolean
        Get
            Return moReady.Peek()
        End Get
        Set(value As Boolean)
            If value Then
                moReady.Pop()
            Else
                moReady.Push(False)
            End If
        End Set
    End Property

    Private moFilterInputs As Common.WavelengthFilterInputs
    ''' <summary>
    ''' Write-only, and setting it immediately rebuilds the display from the new object. Set
    ''' AvailableFilters first so the drop-down already holds items that the stored filter type can
    ''' be matched against.
    ''' </summary>
    Friend WriteOnly Property FilterInputs() As Common.WavelengthFilterInputs
        Set(ByVal Value As Common.WavelengthFilterInputs)

            moFilterInputs = Value

            'set display values
            UpdateContent()
        End Set
    End Property

    ''' <summary>
    ''' Shows or hides the check box at once. UpdateContent reads it again only for the None type.
    ''' </summary>
    Friend Property AllowStandalone250Filter As Boolean
        Get
            Return _AllowStandalone250Filter
        End Get
        Set(ByVal value As Boolean)
            _AllowStandalone250Filter = value

            chkApply250.Visible = value
        End Set
    End Property
    Private _AllowStandalone250Filter As Boolean

    ''' <summary>
    ''' Each assignment appends one drop-down item per listed type to the existing items without
    ''' clearing them. Nothing leaves the items as they were, and UpdateContent then treats the
    ''' filter type as None.
    ''' </summary>
    Friend Property AvailableFilters As Common.eWavelengthFilterType()
        Get
            Return _AvailableFilters
        End Get
        Set(ByVal value As Common.eWavelengthFilterType())
            _AvailableFilters = value

            If value IsNot Nothing Then
                For Each tType As Common.eWavelengthFilterType In value
                    AddFilter(tType)
                Next tType
            End If
        End Set
    End Property
    Private _AvailableFilters As Common.eWavelengthFilterType()

    ''' <summary>
    ''' Changed is raised only when the value actually flips, so repeated validation with the same
    ''' result stays silent.
    ''' </summary>
    Public Property IsValid As Boolean
        Get
            Return _IsValid
        End Get
        Private Set(value As Boolean)
            If _IsValid <> value Then
                _IsValid = value
                RaiseEvent Changed()
            End If
        End Set
    End Property
    Private _IsValid As Boolean

#End Region

#Region "Constructors"

    Public Sub New()

        Me.InitializeComponent()

        ' The text handlers are attached by hand after InitializeComponent, so text set during
        ' designer setup never reaches them.
        AddHandler txtLongCutoff.TextChanged, AddressOf txtLongCutoff_TextChanged
        AddHandler txtShortCutoff.TextChanged, AddressOf txtShortCutoff_TextChanged

        ' This is the bottom entry of the Ready stack, which lets the handlers act until
        ' UpdateContent suspends them.
        moReady.Push(True)
    End Sub

#End Region

    ''' <summary>
    ''' The third ImageComboBoxItem argument is the image index, and -1 shows the item without an
    ''' image. A type not listed in the Select Case is silently skipped.
    ''' </summary>
    Private Sub AddFilter(ByVal aiFilterType As Common.eWavelengthFilterType)

        Select Case aiFilterType
            Case Common.eWavelengthFilterType.Butterworth3Highpass
                Me.ddFilterType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(Common.WavelengthFilterType.ToString(aiFilterType), aiFilterType, 1))
            Case Common.eWavelengthFilterType.Butterworth3Lowpass
                Me.ddFilterType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(Common.WavelengthFilterType.ToString(aiFilterType), aiFilterType, 2))
            Case Common.eWavelengthFilterType.Butterworth4Bandpass
                Me.ddFilterType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(Common.WavelengthFilterType.ToString(aiFilterType), aiFilterType, 0))
            Case Common.eWavelengthFilterType.IRI
                Me.ddFilterType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(Common.WavelengthFilterType.ToString(aiFilterType), aiFilterType, -1))
            Case Common.eWavelengthFilterType.MovingAverageBandpass
                Me.ddFilterType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(Common.WavelengthFilterType.ToString(aiFilterType), aiFilterType, 4))
            Case Common.eWavelengthFilterType.MovingAverageHighpass
                Me.ddFilterType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(Common.WavelengthFilterType.ToString(aiFilterType), aiFilterType, 5))
            Case Common.eWavelengthFilterType.MovingAverageLowpass
                Me.ddFilterType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(Common.WavelengthFilterType.ToString(aiFilterType), aiFilterType, 6))
            Case Common.eWavelengthFilterType.None
                Me.ddFilterType.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(Common.WavelengthFilterType.ToString(aiFilterType), aiFilterType, -1))
        End Select

    End Sub

#Region "User Interface"

    Private Sub UpdateContent()

        ' This suppresses the handlers so that the selection and text set below are not written
        ' back into moFilterInputs as if the user had made them.
        Ready = False

        Me.tblLayout.SuspendLayout()

        'populate the filter list
        Dim BaseFilterType As Common.eWavelengthFilterType
        If Me.AvailableFilters Is Nothing Then
            Me.lblFilterType.Visible = False
            Me.ddFilterType.Visible = False
            BaseFilterType = Common.eWavelengthFilterType.None
        Else
            Me.lblFilterType.Visible = True
            Me.ddFilterType.Visible = True
            'choose from the list and set the content
            ddFilterType.SelectedIndex = -1
            BaseFilterType = moFilterInputs.FilterType.GetValue
            For Each lItem As DevExpress.XtraEditors.Controls.ImageComboBoxItem In Me.ddFilterType.Properties.Items
                ' Item values hold the enum, so converting to Integer lets them be compared with
                ' the stored filter type.
                If CInt(lItem.Value) = BaseFilterType Then
                    ddFilterType.SelectedItem = lItem
                    Exit For
                End If
            Next
        End If

        'set values for filter type specifics
        Select Case BaseFilterType
            Case Common.eWavelengthFilterType.None
                Me.lblShortCutoff.Visible = False
                Me.txtShortCutoff.Visible = False
                Me.lblLongCutoff.Visible = False
                Me.txtLongCutoff.Visible = False
                ' For None the check box follows AllowStandalone250Filter, while every cutoff type
                ' hides it.
                Me.chkApply250.Visible = Me.AllowStandalone250Filter
                Me.chkApply250.Checked = moFilterInputs.Apply250Filter.GetValue

            Case Common.eWavelengthFilterType.Butterworth4Bandpass
                Me.lblShortCutoff.Visible = True
                Me.txtShortCutoff.Visible = True
                Me.lblLongCutoff.Visible = True
                Me.txtLongCutoff.Visible = True
                Me.chkApply250.Visible = False
                Me.txtShortCutoff.Text = moFilterInputs.BPShortCutoff.ToString
                Me.txtLongCutoff.Text = moFilterInputs.BPLongCutoff.ToString

            Case Common.eWavelengthFilterType.Butterworth3Highpass
                Me.lblShortCutoff.Visible = False
                Me.txtShortCutoff.Visible = False
                Me.lblLongCutoff.Visible = True
                Me.txtLongCutoff.Visible = True
                Me.chkApply250.Visible = False
                Me.txtLongCutoff.Text = moFilterInputs.HPLongCutoff.ToString

            Case Common.eWavelengthFilterType.Butterworth3Lowpass
                Me.lblShortCutoff.Visible = True
                Me.txtShortCutoff.Visible = True
                Me.lblLongCutoff.Visible = False
                Me.txtLongCutoff.Visible = False
                Me.chkApply250.Visible = False
                Me.txtShortCutoff.Text = moFilterInputs.LPShortCutoff.ToString

            Case Common.eWavelengthFilterType.IRI
                ' When IRI is the only available item, the user has nothing to choose, so the type
                ' selector is hidden.
                If Me.ddFilterType.Properties.Items.Count = 1 Then
                    'no choices for the user
                    Me.lblFilterType.Visible = False
                    Me.ddFilterType.Visible = False
                End If
                Me.lblShortCutoff.Visible = False
                Me.txtShortCutoff.Visible = False
                Me.lblLongCutoff.Visible = False
                Me.txtLongCutoff.Visible = False
                Me.chkApply250.Visible = True
                Me.chkApply250.Checked = moFilterInputs.Apply250Filter.GetValue

            Case Common.eWavelengthFilterType.MovingAverageBandpass
                Me.lblShortCutoff.Visible = True
                Me.txtShortCutoff.Visible = True
                Me.lblLongCutoff.Visible = True
                Me.txtLongCutoff.Visible = True
                Me.chkApply250.Visible = False
                Me.txtShortCutoff.Text = moFilterInputs.MABPShortCutoff.ToString
                Me.txtLongCutoff.Text = moFilterInputs.MABPLongCutoff.ToString

            Case Common.eWavelengthFilterType.MovingAverageHighpass
                Me.lblShortCutoff.Visible = False
                Me.txtShortCutoff.Visible = False
                Me.lblLongCutoff.Visible = True
                Me.txtLongCutoff.Visible = True
                Me.chkApply250.Visible = False
                Me.txtLongCutoff.Text = moFilterInputs.MALongCutoff.ToString

            Case Common.eWavelengthFilterType.MovingAverageLowpass
                Me.lblShortCutoff.Visible = True
                Me.txtShortCutoff.Visible = True
                Me.lblLongCutoff.Visible = False
                Me.txtLongCutoff.Visible = False
                Me.chkApply250.Visible = False
                Me.txtShortCutoff.Text = moFilterInputs.MAShortCutoff.ToString

        End Select

        ' Labels are refreshed on every rebuild so they carry the current unit suffix.
        UpdateLanguage()

        ' Validation runs after the visibility changes because ValidateInputs checks only the
        ' visible cutoff boxes.
        ValidateInputs()

        Me.tblLayout.ResumeLayout()

        Ready = True
    End Sub

    ''' <summary>
    ''' Friend so owners can call it on a language or unit change. Both cutoff labels get the same
    ''' metres or feet suffix, chosen from the project's metric setting.
    ''' </summary>
    Friend Sub UpdateLanguage()

        'basic text
        Me.lblFilterType.Text = Languages.Strings.FilterType
        ' Accessibility names copy the label text, so screen readers announce the same wording.
        Me.ddFilterType.AccessibilityObject.Name = Me.lblFilterType.Text

        Dim shortCutString As String
        If Common.Workspace.Project.UsingMetric.GetValue Then
            shortCutString = LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.Meters).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        Else
            shortCutString = LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.Feet).ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)
        End If

        Me.lblShortCutoff.Text = Languages.Strings.ShortCutoffWavelength & shortCutString
        Me.txtShortCutoff.AccessibilityObject.Name = Me.lblShortCutoff.Text
        Me.lblLongCutoff.Text = Languages.Strings.LongCutoffWavelength & shortCutString
        Me.txtLongCutoff.AccessibilityObject.Name = Me.lblLongCutoff.Text

        'check box
        Me.chkApply250.Text = Languages.Strings.Apply250Filter

    End Sub

    Private Sub ddFilterType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddFilterType.SelectedIndexChanged
        'check ready flag
        If Ready = False Then Exit Sub

        Dim ddFilter As DevExpress.XtraEditors.ImageComboBoxEdit = DirectCast(sender, DevExpress.XtraEditors.ImageComboBoxEdit)
        ' The chosen type is stored before the rebuild, because UpdateContent reads it back from
        ' moFilterInputs to decide which boxes to show.
        moFilterInputs.FilterType.SetValue(CType(DirectCast(ddFilter.SelectedItem, DevExpress.XtraEditors.Controls.ImageComboBoxItem).Value, Common.eWavelengthFilterType))

        UpdateContent()

        RaiseEvent Changed()
    End Sub

    ''' <summary>
    ''' Parses the text and stores it in whichever short-cutoff field matches the current type. For
    ''' example, "12.5" under Butterworth4Bandpass sets BPShortCutoff to 12.5.
    ''' </summary>
    Private Sub txtShortCutoff_TextChanged(sender As Object, e As EventArgs)

        If Ready = False Then Exit Sub

        Dim lValue As Single

        ' Unparsable text stores nothing and raises no Changed here, but the validation below can
        ' still set IsValid to False.
        If Single.TryParse(Me.txtShortCutoff.Text, lValue) Then

            Select Case moFilterInputs.FilterType.GetValue
                Case Common.eWavelengthFilterType.Butterworth3Lowpass
                    moFilterInputs.LPShortCutoff.SetValue(lValue)

                Case Common.eWavelengthFilterType.Butterworth4Bandpass
                    moFilterInputs.BPShortCutoff.SetValue(lValue)

                Case Common.eWavelengthFilterType.MovingAverageBandpass
                    moFilterInputs.MABPShortCutoff.SetValue(lValue)

                Case Common.eWavelengthFilterType.MovingAverageLowpass
                    moFilterInputs.MAShortCutoff.SetValue(lValue)

            End Select

            ' Raised after any successful parse, even when the current type has no short-cutoff
            ' field to update.
            RaiseEvent Changed()

        End If

        ' Runs whether or not the parse succeeded, so IsValid tracks the text as it is typed.
        ValidateInputs()

    End Sub

    ''' <summary>
    ''' Mirrors the short-cutoff handler for the long-cutoff fields of the high-pass and band-pass
    ''' types.
    ''' </summary>
    Private Sub txtLongCutoff_TextChanged(sender As Object, e As EventArgs)

        If Ready = False Then Exit Sub

        Dim lValue As Single
        ' Single.TryParse uses the current culture, so the decimal separator follows the user's
        ' regional settings.
        If Single.TryParse(Me.txtLongCutoff.Text, lValue) Then

            Select Case moFilterInputs.FilterType.GetValue
                Case Common.eWavelengthFilterType.Butterworth3Highpass
                    moFilterInputs.HPLongCutoff.SetValue(lValue)

                Case Common.eWavelengthFilterType.Butterworth4Bandpass
                    moFilterInputs.BPLongCutoff.SetValue(lValue)

                Case Common.eWavelengthFilterType.MovingAverageBandpass
                    moFilterInputs.MABPLongCutoff.SetValue(lValue)

                Case Common.eWavelengthFilterType.MovingAverageHighpass
                    moFilterInputs.MALongCutoff.SetValue(lValue)

            End Select

            RaiseEvent Changed()

        End If

        ValidateInputs()

    End Sub

    Private Sub chkApply250_CheckedChanged(sender As Object, e As EventArgs) Handles chkApply250.CheckedChanged
        'check ready flag
        If Ready = False Then Exit Sub

        Dim chkApply250Filter As DevExpress.XtraEditors.CheckEdit = DirectCast(sender, DevExpress.XtraEditors.CheckEdit)
        ' Apply250Filter is shared between the None and IRI types, because both read it in
        ' UpdateContent.
        moFilterInputs.Apply250Filter.SetValue(chkApply250Filter.Checked)
        RaiseEvent Changed()

    End Sub

#End Region

    ''' <summary>
    ''' Verifies that cut offs are both valid
    ''' </summary>
    Private Sub ValidateInputs()

        ' Starts as valid, so when both cutoff boxes are hidden (None or IRI) the inputs count as
        ' valid.
        Dim valid = True
        Dim shortValue = Single.NaN
        Dim longValue = Single.NaN

        If txtShortCutoff.Visible Then

            valid = Single.TryParse(Me.txtShortCutoff.Text, shortValue)

        End If

        ' The long box is parsed only if the short one passed. With a visible short box holding
        ' "abc", the result is False whatever the long box holds.
        If valid AndAlso txtLongCutoff.Visible Then

            valid = Single.TryParse(Me.txtLongCutoff.Text, longValue)

        End If

        ' Assigning through the property raises Changed only when validity actually changes.
        IsValid = valid

    End Sub

End Class
