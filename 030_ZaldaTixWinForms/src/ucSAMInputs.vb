' Edits the inputs of the project's smoothness assurance analysis: three ride-quality input sets,
' the selected profiles, and the comparison settings (type, straightedge length, wavelength
' filter). UpdateData fetches the analysis into Model, fills the view models, profile selector and
' comparison controls, and then applies the language strings. Each user edit writes into Model and
' then calls ClearBGAnalysis and ClearAGAnalysis, so stored results are dropped whenever an input
' changes. The inherited Ready flag is held False while controls are filled in code, so their
' change events neither write back nor clear results.
Imports CommunityToolkit.Mvvm.ComponentModel
Imports ZaldaTix.Common
Imports ZaldaTix.Common.Analyses.SAM
Imports LORDATIX.UI.Win
Imports Strings = ZaldaTix.Languages.Strings

Friend NotInheritable Class ucSAMInputs
  Inherits IContentControl

  ''' <summary>
  ''' Set by UpdateData and reset to Nothing by ClearData; UpdateLanguage checks for Nothing before
  ''' reading it.
  ''' </summary>
  Private Property Model As ZaldaTix.Common.Analyses.SAM.Analysis

  ''' <summary>
  ''' One view model per ride-quality analysis type. Each is created once, so the PropertyChanged
  ''' handlers attached in New stay attached across UpdateData calls.
  ''' </summary>
  Private ReadOnly Property ShortContinuousVM As New SamRideQualityInputsVM
  Private ReadOnly Property LongContinuousVM As New SamRideQualityInputsVM
  Private ReadOnly Property FixedIntervalVM As New SamRideQualityInputsVM

  ''' <summary>
  ''' Holds the dropdown items in the order they are added in New; UpdateData looks up the item to
  ''' select by its enum value.
  ''' </summary>
  Private ReadOnly Property ComparisonTypes As New List(Of ListItem(Of ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType))

  ''' <summary>
  ''' Unlike the other handlers, this one has no Ready guard, so any PropertyChanged from the three
  ''' view models clears both results.
  ''' </summary>
  Private Sub RideQualityInputs_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
    Model.ClearBGAnalysis()
    Model.ClearAGAnalysis()
  End Sub

  Private Sub ddComparisonType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddComparisonType.SelectedIndexChanged
    If Ready = False Then Return

    ' TryCast yields Nothing when the selection is cleared or is not a ListItem, and the handler
    ' then returns without changing Model.
    Dim Item As ListItem(Of ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType) = TryCast(ddComparisonType.SelectedItem, ListItem(Of ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType))
    If Item Is Nothing Then Return

    Model.ComparisonInputs.ComparisonType.SetValue(Item.Value)
    ' Refreshes which comparison controls are enabled for the new type. For example, picking
    ' RollingStraightedge enables the length box, and picking None disables the filter link.
    LoadComparison()
    Model.ClearBGAnalysis()
    Model.ClearAGAnalysis()
  End Sub

  Private Sub txtStraightedgeLength_TextChanged(sender As Object, e As EventArgs)
    If Ready = False Then Return

    Dim NewValue As Single
    ' Text that does not parse, such as an empty box, is stored as NaN rather than keeping the
    ' previous length.
    If Single.TryParse(txtStraightedgeLength.Text, NewValue) = False Then NewValue = Single.NaN

    Model.ComparisonInputs.StraightedgeWheelbase.SetValue(NewValue)
    Model.ClearBGAnalysis()
    Model.ClearAGAnalysis()
  End Sub

  Private Sub lnkComparisonFilter_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkComparisonFilter.LinkClicked
    If Ready = False Then Return

    ' The filter's text is saved before the dialog opens. After the dialog closes, the text is
    ' compared again, and results are cleared only if it differs.
    Dim FilterText As String = Model.ComparisonInputs.WavelengthFilter.ToString
    ' The filter types offered to the dialog, in the order it will show them.
    Dim SortedOrder As eWavelengthFilterType() = {eWavelengthFilterType.None,
                                                       eWavelengthFilterType.Butterworth3Lowpass,
                                                       eWavelengthFilterType.Butterworth3Highpass,
                                                       eWavelengthFilterType.Butterworth4Bandpass,
                                                       eWavelengthFilterType.MovingAverageLowpass,
                                                       eWavelengthFilterType.MovingAverageHighpass,
                                                       eWavelengthFilterType.MovingAverageBandpass}

    Using frm As New frmFilter
      frm.ShowDialog(ParentForm, Model.ComparisonInputs.WavelengthFilter, SortedOrder)
    End Using
    If Not FilterText = Model.ComparisonInputs.WavelengthFilter.ToString Then
      Me.lnkComparisonFilter.Text = Model.ComparisonInputs.WavelengthFilter.ToString
      Model.ClearBGAnalysis()
      Model.ClearAGAnalysis()
    End If
  End Sub

  Private Sub ucProfiles_SelectionAdded(aoRecord As ProfileSelectorRecord) Handles ucProfiles.SelectionAdded
    If Ready = False Then Return
    ' A selected record adds its file key through AddSelection. A deselected record removes that
    ' key directly from SelectedProfiles.
    If aoRecord.ProfileSelected Then
      Model.AddSelection(aoRecord.FileKey)
    Else
      Model.SelectedProfiles.Remove(aoRecord.FileKey)
    End If

    Model.ClearBGAnalysis()
    Model.ClearAGAnalysis()
  End Sub

  Private Sub ucProfiles_SelectionChanged() Handles ucProfiles.SelectionChanged
    If Ready = False Then Return
    Model.ClearBGAnalysis()
    Model.ClearAGAnalysis()
  End Sub

  Private Sub ucProfiles_SelectionFilterChanged() Handles ucProfiles.SelectionFilterChanged
    If Ready = False Then Return
    Model.ClearBGAnalysis()
    Model.ClearAGAnalysis()
  End Sub

  Public Sub New()
    ' This call is required by the designer.
    InitializeComponent()

    ' Each item shows the text from ComparisonType.ToString and carries the matching enum value.
    ComparisonTypes.Add(New ListItem(Of ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType)(ZaldaTix.Common.Analyses.SAM.ComparisonType.ToString(ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.None), ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.None))
    ComparisonTypes.Add(New ListItem(Of ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType)(ZaldaTix.Common.Analyses.SAM.ComparisonType.ToString(ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.Profilograph), ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.Profilograph))
    ComparisonTypes.Add(New ListItem(Of ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType)(ZaldaTix.Common.Analyses.SAM.ComparisonType.ToString(ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.RawProfile), ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.RawProfile))
    ComparisonTypes.Add(New ListItem(Of ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType)(ZaldaTix.Common.Analyses.SAM.ComparisonType.ToString(ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.RollingStraightedge), ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.RollingStraightedge))

    For Each Item As ListItem(Of ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType) In ComparisonTypes
      ddComparisonType.Items.Add(Item)
    Next

    AddHandler ShortContinuousVM.PropertyChanged, AddressOf RideQualityInputs_PropertyChanged
    AddHandler LongContinuousVM.PropertyChanged, AddressOf RideQualityInputs_PropertyChanged
    AddHandler FixedIntervalVM.PropertyChanged, AddressOf RideQualityInputs_PropertyChanged

    ' Attached here rather than through Handles; the Ready guard still blocks it while UpdateData
    ' sets the text.
    AddHandler txtStraightedgeLength.TextChanged, AddressOf txtStraightedgeLength_TextChanged

  End Sub

  Private Sub LoadComparison()
    ' LoadComparison sets Ready back to True on exit, including when UpdateData calls it while
    ' Ready is already False.
    Ready = False
    txtStraightedgeLength.Enabled = Model.ComparisonInputs.ComparisonType.GetValue = ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.RollingStraightedge
    lnkComparisonFilter.Text = Model.ComparisonInputs.WavelengthFilter.ToString
    lnkComparisonFilter.Enabled = (Model.ComparisonInputs.ComparisonType.GetValue <> ZaldaTix.Common.Analyses.SAM.ComparisonType.eComparisonType.None)
    Ready = True
  End Sub

  Private Sub LoadProfiles()
    Ready = False
    ' The Boolean arguments to LoadProfiles are passed through unchanged.
    ucProfiles.AllowStandalone250Filter = True
    ucProfiles.Selections = Model.SelectedProfiles
    ucProfiles.ShowAvailable = True
    ucProfiles.LoadProfiles(False, False, True, False, True)
    Ready = True
  End Sub

  Private Sub LoadRideQuality()
    ' Each view model receives only the inputs of its own analysis type, along with the key that
    ' Model records as selected for that type.
    Dim FilteredValues = From item In Model.RideQualityInputs.Values
                         Where item.AnalysisType = ZaldaTix.Common.Analyses.SAM.RideQualityAnalysisType.ShortContinuous
    ShortContinuousVM.UpdateData(FilteredValues, Model.SelectedShortContinuousKey)
    ShortContinuousVM.Title = Strings.ShortContinuous

    FilteredValues = From item In Model.RideQualityInputs.Values
                     Where item.AnalysisType = ZaldaTix.Common.Analyses.SAM.RideQualityAnalysisType.LongContinuous
    LongContinuousVM.UpdateData(FilteredValues, Model.SelectedLongContinuousKey)
    LongContinuousVM.Title = Strings.LongContinuous

    FilteredValues = From item In Model.RideQualityInputs.Values
                       Where item.AnalysisType = ZaldaTix.Common.Analyses.SAM.RideQualityAnalysisType.FixedInterval
    FixedIntervalVM.UpdateData(FilteredValues, Model.SelectedFixedIntervalKey)
    FixedIntervalVM.Title = Strings.FixedInterval

    ' The child input controls are bound to the view models only after the models have been
    ' filled.
    ucShortContinuousInputs.ViewModel = ShortContinuousVM
    ucLongContinuous.ViewModel = LongContinuousVM
    ucFixedIntervalInputs.ViewModel = FixedIntervalVM
  End Sub

  Public Overrides Sub ClearData()
    ' After this call Model is Nothing, so UpdateLanguage skips the labels that depend on it.
    ucProfiles.ClearData()
    Model = Nothing
  End Sub

  Public Overrides Sub UpdateData()
    Ready = False

    ' Model must be set before the Load methods run, because each of them reads from it.
    Model = Workspace.Project.Analyses(Common.eAnalysisType.SmoothnessAssurance)

    LoadRideQuality()

    ucProfiles.CurrentProject = Workspace.Project
    LoadProfiles()

    ' SingleOrDefault returns Nothing when no item matches, which leaves the dropdown without a
    ' selection. The SelectedIndexChanged event raised here is ignored because Ready is False.
    ddComparisonType.SelectedItem = ComparisonTypes.SingleOrDefault(Function(item) item.Value = Model.ComparisonInputs.ComparisonType.GetValue)
    ' The TextChanged event raised here is likewise ignored, so the stored wheelbase is not parsed
    ' back into Model.
    txtStraightedgeLength.Text = Model.ComparisonInputs.StraightedgeWheelbase.ToString
    LoadComparison()

    Ready = True

    ' Called last because it reloads the ride-quality view models and builds the unit label from
    ' the Model that was just loaded.
    UpdateLanguage()
  End Sub

  Public Overrides Sub UpdateLanguage()
    ucProfiles.UpdateLanguage()

    grpComparison.Text = Strings.Comparison
    lblComparisonType.Text = Strings.ComparisonType
    If Model IsNot Nothing Then
      lblComparisonFilter.Text = Strings.Filter
      ' The label text carries the wheelbase unit in short form, spaced and in parentheses.
      lblStraightedgeLength.Text = Strings.StraightEdgeLength & Model.ComparisonInputs.StraightedgeWheelbase.Unit.ToString(LORDATIX.Units.UnitFormat.ShortNameSpaceAndParantheses)

      LoadRideQuality()
    End If

    ' Accessibility names copy the label texts. When Model is Nothing, the straightedge label
    ' keeps its previous text.
    ddComparisonType.AccessibilityObject.Name = lblComparisonType.Text
    txtStraightedgeLength.AccessibilityObject.Name = lblStraightedgeLength.Text
  End Sub

  Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
    MyBase.OnPaint(e)
    ' Inflating the bounds by one pixel draws the border just outside pnlInputs, on this control's
    ' own surface.
    Dim R As Rectangle = pnlInputs.Bounds
    R.Inflate(1, 1)
    ControlPaint.DrawBorder(e.Graphics, R, SystemColors.ControlDark, ButtonBorderStyle.Solid)
  End Sub
End Class
