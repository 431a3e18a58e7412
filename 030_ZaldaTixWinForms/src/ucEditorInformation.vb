' Editor panel that shows and edits the descriptive data of the file chosen in the project editor:
' which profile feeds the left, right and center channels, the speed and temperature display
' units, the climate, profiler and surface types, free-text comments, the history text, and a grid
' of tagged properties. UpdateData looks the file up in the workspace, fills the combos and
' rebuilds the moProperties table behind the grid. It clears Ready while it works, and every
' change handler returns early unless Ready is set. Each accepted edit is written straight to the
' file and then logged with AddHistoryItem, and the history box is refreshed from the file's
' PropertyChanged event. Tags 1024 to 2047 are user properties that can be added, retagged,
' renamed and removed; lower tags are shown read-only.
Imports LORDATIX
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Base
Imports ZaldaTix.Common
Imports ZaldaTix.Languages

Namespace Global.ZaldaTix.WinForms
Friend NotInheritable Class ucEditorInformation
    Inherits IContentControl

    ''' <summary>
    ''' File being edited, or Nothing when the editor has no file key. Because it is declared
    ''' WithEvents, each new assignment moves the PropertyChanged handler to the new object, and
    ''' assigning Nothing detaches it.
    ''' </summary>
    Private WithEvents moFile As LORDATIX.Profiles.DataFile
    ''' <summary>
    ''' Table behind the properties grid, rebuilt on every UpdateData. Columns are read by position:
    ''' 0 is the tag, 1 the name, 3 the value and 4 the property object itself. Grid row handles are
    ''' used directly as row indexes into this table.
    ''' </summary>
    Private moProperties As DataTable

    ''' <summary>
    ''' Ribbon buttons owned by this panel; Initialize links them into the first page's "editor"
    ''' group, and Show and Hide only change their visibility.
    ''' </summary>
    Private WithEvents tbbAddProperty As New BarButtonItem
    Private WithEvents tbbRemoveProperty As New BarButtonItem

#Region "Private Subroutines"

    ''' <summary>
    ''' The file raises PropertyChanged when a metadata value such as its history changes, and may
    ''' raise it off the UI thread. The refresh is marshalled onto the control's thread because
    ''' txtHistory cannot be touched from another thread.
    ''' </summary>
    Private Sub moFile_HistoryChanged() Handles moFile.PropertyChanged
        If InvokeRequired Then
            BeginInvoke(New Action(AddressOf UpdateHistory))
        Else
            UpdateHistory()
        End If
    End Sub

#Region "UI Event Handlers..."

    ''' <summary>
    ''' Makes the chosen profile the file's only center channel. It then clears the same profile
    ''' from the other two combos so no profile is shown in two channels.
    ''' </summary>
    Private Sub ddCenterProfile_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddCenterProfile.SelectedIndexChanged
        ' UPDATE CENTER PROFILE

        Dim ksNewCenterProfile As String
        ' Ready is False while UpdateData loads the combos. This keeps loading from writing
        ' back to the file or adding history.
        If Not Ready Then Exit Sub

        ' The "No Selection" entry carries an empty key. For example, choosing it matches no
        ' profile in the loop below, so any profile currently marked Center drops to Undefined and
        ' the file has no center channel.
        ksNewCenterProfile = ddCenterProfile.SelectedStringItem.Value
        ' One pass both promotes and demotes: the profile whose key matches becomes Center, and
        ' every other profile that was Center becomes Undefined. At most one profile keeps the
        ' Center type afterwards.
        For Each tmpProfile As Profiles.Profile In moFile.Profiles
            If tmpProfile.Key = ksNewCenterProfile Then
                tmpProfile.Type.SetValue(Profiles.eChannelType.Center)
            ElseIf tmpProfile.Type.GetValue = Profiles.eChannelType.Center Then
                tmpProfile.Type.SetValue(Profiles.eChannelType.Undefined)
            End If
        Next

        ' If new center profile is the same as the left profile, set the combo to No Selection
        If ddLeftProfile.SelectedStringItem.Value = ksNewCenterProfile Then
            ' The loop has already changed this profile's type from Left to Center, so the left
            ' combo would otherwise show a profile that is no longer Left.
            ddLeftProfile.SetCurrentItem(String.Empty)
        End If

        ' If new center profile is the same as the right profile, set the combo to No Selection
        If ddRightProfile.SelectedStringItem.Value = ksNewCenterProfile Then
            ddRightProfile.SetCurrentItem(String.Empty)
        End If

        ' The history line uses the combo's display text (the profile name or "No Selection"), not
        ' the profile key.
        moFile.AddHistoryItem(Strings.CenterProfile & Strings.HistoryChangedTo & ddCenterProfile.Text)
    End Sub

    ''' <summary>
    ''' Same pattern as the center handler, applied to the Left channel type; it clears the right
    ''' and center combos when they hold the newly chosen profile.
    ''' </summary>
    Private Sub ddLeftProfile_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddLeftProfile.SelectedIndexChanged
        ' UPDATE LEFT PROFILE

        Dim ksNewLeftProfile As String
        If Not Ready Then Exit Sub

        ksNewLeftProfile = ddLeftProfile.SelectedStringItem.Value

        For Each tmpProfile As Profiles.Profile In moFile.Profiles
            If tmpProfile.Key = ksNewLeftProfile Then
                tmpProfile.Type.SetValue(Profiles.eChannelType.Left)
            ElseIf tmpProfile.Type.GetValue = Profiles.eChannelType.Left Then
                tmpProfile.Type.SetValue(Profiles.eChannelType.Undefined)
            End If
        Next

        ' If new left profile is the same as the right profile, set the combo to No Selection
        If ddRightProfile.SelectedStringItem.Value = ksNewLeftProfile Then
            ddRightProfile.SetCurrentItem(String.Empty)
        End If

        ' If new left profile is the same as the center profile, set the combo to No Selection
        If ddCenterProfile.SelectedStringItem.Value = ksNewLeftProfile Then
            ddCenterProfile.SetCurrentItem(String.Empty)
        End If

        moFile.AddHistoryItem(Strings.LeftProfile & Strings.HistoryChangedTo & ddLeftProfile.Text)
    End Sub

    ''' <summary>
    ''' Same pattern as the center handler, applied to the Right channel type; it clears the left
    ''' and center combos when they hold the newly chosen profile.
    ''' </summary>
    Private Sub ddRightProfile_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRightProfile.SelectedIndexChanged
        ' UPDATE RIGHT PROFILE

        Dim ksNewRightProfile As String
        If Not Ready Then Exit Sub

        ksNewRightProfile = ddRightProfile.SelectedStringItem.Value

        For Each tmpProfile As Profiles.Profile In moFile.Profiles
            If tmpProfile.Key = ksNewRightProfile Then
                tmpProfile.Type.SetValue(Profiles.eChannelType.Right)
            ElseIf tmpProfile.Type.GetValue = Profiles.eChannelType.Right Then
                tmpProfile.Type.SetValue(Profiles.eChannelType.Undefined)
            End If
        Next

        ' If new right profile is the same as the left profile, set the combo to No Selection
        If ddLeftProfile.SelectedStringItem.Value = ksNewRightProfile Then
            ddLeftProfile.SetCurrentItem(String.Empty)
        End If

        ' If new right profile is the same as the center profile, set the combo to No Selection
        If ddCenterProfile.SelectedStringItem.Value = ksNewRightProfile Then
            ddCenterProfile.SetCurrentItem(String.Empty)
        End If

        moFile.AddHistoryItem(Strings.RightProfile & Strings.HistoryChangedTo & ddRightProfile.Text)

    End Sub

    ''' <summary>
    ''' Writes the chosen climate type and logs both the old and the new names. The other enum
    ''' combos below follow the same capture, set, then log order.
    ''' </summary>
    Private Sub ddClimateType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddClimateType.SelectedIndexChanged
        ' UPDATE CLIMATE TYPE
        Dim keType As Profiles.eClimateType
        If Not Ready Then Exit Sub

        ' The old value must be read before SetValue, or the history entry would show the new
        ' value on both sides.
        keType = CType(moFile.ClimaticConditions.GetValue, Profiles.eClimateType)
        moFile.ClimaticConditions.SetValue(ddClimateType.SelectedInt32Item.Value)
        ' The "to" text is read back from the file after SetValue rather than taken from the
        ' combo, so the log records what the file actually stored.
        moFile.AddHistoryItem(Profiles.Metadata.GetName(Profiles.eMetadata.ClimaticConditions) & Strings.HistoryChangedFrom & """" & Profiles.ClimateType.ToString(keType) & """" & Strings.HistoryTo & """" & Profiles.ClimateType.ToString(CType(moFile.ClimaticConditions.GetValue, Profiles.eClimateType)) & """")
    End Sub

    Private Sub ddProfilerType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProfilerType.SelectedIndexChanged
        ' UPDATE PROFILER TYPE
        Dim keType As Profiles.eProfilerType
        If Not Ready Then Exit Sub

        keType = CType(moFile.ProfilerType.GetValue, Profiles.eProfilerType)
        moFile.ProfilerType.SetValue(ddProfilerType.SelectedInt32Item.Value)
        moFile.AddHistoryItem(Profiles.Metadata.GetName(Profiles.eMetadata.ProfilerType) & Strings.HistoryChangedFrom & """" & Profiles.ProfilerType.ToString(keType) & """" & Strings.HistoryTo & """" & Profiles.ProfilerType.ToString(CType(moFile.ProfilerType.GetValue, Profiles.eProfilerType)) & """")
    End Sub

    Private Sub ddSurfaceType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddSurfaceType.SelectedIndexChanged
        ' UPDATE SURFACE TYPE
        Dim keType As Profiles.eSurfaceType
        If Not Ready Then Exit Sub

        keType = CType(moFile.PavementSurface.GetValue, Profiles.eSurfaceType)
        moFile.PavementSurface.SetValue(ddSurfaceType.SelectedInt32Item.Value)
        moFile.AddHistoryItem(Profiles.Metadata.GetName(Profiles.eMetadata.PavementSurface) & Strings.HistoryChangedFrom & """" & Profiles.SurfaceType.ToString(keType) & """" & Strings.HistoryTo & """" & Profiles.SurfaceType.ToString(CType(moFile.PavementSurface.GetValue, Profiles.eSurfaceType)) & """")
    End Sub

    ''' <summary>
    ''' Switches both speed quantities, vehicle and wind, to the chosen unit so they always share
    ''' one unit. UpdateData reads the speed combo back from VehicleSpeed.
    ''' </summary>
    Private Sub ddSpeedUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddSpeedUnit.SelectedIndexChanged
        ' UPDATE SPEED UNIT
        If Not Ready Then Exit Sub

        Dim keUnitID As LORDATIX.Units.eUnit

        ' The old unit ID is taken before SetUnit so the history line can name both the old and
        ' the new unit.
        keUnitID = moFile.VehicleSpeed.Unit.ID
        moFile.VehicleSpeed.SetUnit(CType(Me.ddSpeedUnit.SelectedInt32Item.Value, LORDATIX.Units.eUnit), True)
        moFile.WindSpeed.SetUnit(CType(Me.ddSpeedUnit.SelectedInt32Item.Value, LORDATIX.Units.eUnit), True)
        moFile.AddHistoryItem(Strings.SpeedUnit & Strings.HistoryChangedFrom & """" & LORDATIX.Units.UnitConversion.Units(keUnitID).ToString & """" & Strings.HistoryTo & """" & moFile.VehicleSpeed.Unit.ToString & """")
        ' Reloads the whole panel so the grid and the combos reflect the file after the unit
        ' change. UpdateData clears Ready while it runs, so its own combo updates do not re-enter
        ' this handler.
        UpdateData()
    End Sub

    ''' <summary>
    ''' Switches ambient and surface temperature together. UpdateData selects the combo from
    ''' SurfaceTemp's unit, so keeping the two in step keeps the combo consistent with both
    ''' quantities.
    ''' </summary>
    Private Sub ddTemperatureUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddTemperatureUnit.SelectedIndexChanged
        ' UPDATE TEMPERATURE UNIT
        If Not Ready Then Exit Sub

        Dim keUnitID As LORDATIX.Units.eUnit

        keUnitID = moFile.AmbientTemp.Unit.ID
        moFile.AmbientTemp.SetUnit(CType(Me.ddTemperatureUnit.SelectedInt32Item.Value, LORDATIX.Units.eUnit), True)
        moFile.SurfaceTemp.SetUnit(CType(Me.ddTemperatureUnit.SelectedInt32Item.Value, LORDATIX.Units.eUnit), True)
        ' The first character of each unit's text is dropped in the history line; the combo list
        ' itself shows the full text.
        moFile.AddHistoryItem(Strings.TemperatureUnit & Strings.HistoryChangedFrom & """" & LORDATIX.Units.UnitConversion.Units(keUnitID).ToString.Substring(1) & """" & Strings.HistoryTo & """" & moFile.AmbientTemp.Unit.ToString.Substring(1) & """")
        UpdateData()
    End Sub

#Region "Properties handlers..."

    ''' <summary>
    ''' Applies one grid cell edit to the underlying property and logs it. The column index selects
    ''' the kind of edit: 0 retags, 1 renames and 3 sets the value.
    ''' </summary>
    Private Sub grdPropertiesView_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs) Handles gvProperties.CellValueChanged
        ' UPDATE PROPERTIES
        Dim tmpProperty As LORDATIX.Properties.IProperty
        Dim ksReason As String
        Dim keValue As String
        Dim ksName As String
        Dim kiTag As Integer
        Dim ksUnit As String

        If Not Ready Then Exit Sub

        ' Ready stays False until the end so that grid events raised during the update, such as
        ' focus changes, are ignored.
        Ready = False

        ' GET NAME OR ID OF THE PROPERTY
        ksUnit = CStr(moProperties.Rows(e.RowHandle).Item(1))
        ' Column 1 holds the name cell, despite the variable's name. Column 4 holds the property
        ' object, so changes made through it reach the file directly.
        tmpProperty = CType(moProperties.Rows(e.RowHandle).Item(4), LORDATIX.Properties.IProperty)

        ksName = tmpProperty.Name
        ' Properties without their own name fall back to the standard metadata name for their ID,
        ' which may also be empty.
        If String.IsNullOrEmpty(ksName) Then ksName = Profiles.Metadata.GetName(CType(tmpProperty.ID, Profiles.eMetadata))

        Select Case e.Column.AbsoluteIndex
            Case 0      ' TAG COLUMN
                ' The message is built before the ID is reassigned, so it shows the old ID. For
                ' example, property "Lane" retagged from 1030 to 1031 logs "Lane (1030) tag
                ' changed to 1031".
                kiTag = CInt(moProperties.Rows(e.RowHandle).Item(0))
                If String.IsNullOrEmpty(ksName) Then
                    ksReason = String.Format("Property {0} tag changed to {1}", tmpProperty.ID.ToString, kiTag.ToString)
                Else
                    ksReason = String.Format("{0} ({1}) tag changed to {2}", ksName, tmpProperty.ID.ToString, kiTag.ToString)
                End If

                tmpProperty.ID = kiTag

            Case 1      ' NAME COLUMN
                ' Only user tags 1024 to 2047 can be renamed. For a lower tag the name is left
                ' untouched, which matches ShowingEditor refusing the editor there.
                If tmpProperty.ID > 1023 AndAlso tmpProperty.ID < 2048 Then
                    If String.IsNullOrEmpty(ksName) Then
                        ksReason = String.Format("Property {0} renamed to {1}", tmpProperty.ID.ToString, ksUnit)
                    Else
                        ksReason = String.Format("{0} renamed to {1}", ksName, ksUnit)
                    End If
                    tmpProperty.Name = ksUnit
                End If

            Case 3      ' VALUE COLUMN
                ' GET THE VALUE
                Select Case tmpProperty.DataType
                    Case LORDATIX.Properties.eDataType.DTInt32
                        With CType(tmpProperty, LORDATIX.Properties.TGInt32)
                            ' The current value is captured as text before SetValue so the log can
                            ' show the old and new values. The grid cell is converted to the
                            ' property's own data type before it is stored.
                            keValue = .ToString
                            .SetValue(CType(moProperties.Rows(e.RowHandle).Item(3), Integer))
                        End With
                    Case LORDATIX.Properties.eDataType.DTSingle
                        With CType(tmpProperty, LORDATIX.Properties.TGSingle)
                            keValue = .ToString
                            .SetValue(CType(moProperties.Rows(e.RowHandle).Item(3), Single))
                        End With
                    Case LORDATIX.Properties.eDataType.DTString
                        With CType(tmpProperty, LORDATIX.Properties.TGString)
                            keValue = .ToString
                            .SetValue(CType(moProperties.Rows(e.RowHandle).Item(3), String))
                        End With
                End Select
                ' For example, a string property "Operator" edited from "A" to "B" logs: Operator
                ' changed from "A" to "B".
                ksReason = String.Format("{0} changed from ""{1}"" to ""{2}""", ksName, keValue, moProperties.Rows(e.RowHandle).Item(3).ToString)
        End Select

        moFile.AddHistoryItem(ksReason)
        ' Column widths are refitted because a new name or value can be wider than the current
        ' column.
        gvProperties.BestFitColumns()
        Ready = True
    End Sub

    ''' <summary>
    ''' Keeps the remove button in step with the focused row, but only when the grid is not being
    ''' loaded or edited by this code.
    ''' </summary>
    Private Sub gvProperties_FocusedRowChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) Handles gvProperties.FocusedRowChanged
        If Ready Then EnableControls(e.FocusedRowHandle)
    End Sub

    ''' <summary>
    ''' Only the tag column is checked. A new tag is accepted only if it lies in 1024 to 2047 and no
    ''' row already uses it.
    ''' </summary>
    Private Sub gvProperties_ValidatingEditor(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs) Handles gvProperties.ValidatingEditor
        ' Prevents editing values if tag is not valid
        Dim kiTag As Integer
        If Not Ready Then Exit Sub

        If gvProperties.FocusedColumn.AbsoluteIndex <> 0 Then Exit Sub
        kiTag = CType(e.Value, Integer)
        ' For example, 1500 passes when no row has tag 1500. Entering 900, 3000 or a tag already
        ' in the table falls through to the rejection below.
        If kiTag >= 1024 AndAlso kiTag <= 2047 Then
            ' DataTable.Select filters by the tag column's name. A zero-length result means the
            ' tag is free.
            If moProperties.Select(LORDATIX.Profiles.Resources.Strings.Tag & "=" & e.Value.ToString).Length = 0 Then Exit Sub
        End If
        e.Valid = False
        e.ErrorText = "Invalid tag"
        ' On rejection the editor value is reset to the row's stored tag, so the cell keeps its
        ' previous valid tag.
        e.Value = moProperties.Rows(gvProperties.FocusedRowHandle).Item(0)

    End Sub

    ''' <summary>
    ''' Shades the tag cell of built-in properties (tags below 1024) with the grid's read-only
    ''' color. Other columns keep their normal look.
    ''' </summary>
    Private Sub gvProperties_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles gvProperties.RowCellStyle
        ' Int32.MinValue is the grid's invalid row handle, which has no table row to read.
        If e.RowHandle = Int32.MinValue OrElse e.Column.AbsoluteIndex <> 0 Then Exit Sub

        Select Case CType(moProperties.Rows(e.RowHandle).Item(0), Integer)
            Case Is < 1024
                e.Appearance.BackColor = grdProperties.ReadOnlyColor
        End Select

    End Sub

    ''' <summary>
    ''' Decides which cells may open an editor. The unit column never can, the tag and name columns
    ''' only for user tags of 1024 or more, and the value column always can.
    ''' </summary>
    Private Sub grdPropertiesView_ShowingEditor(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs) Handles gvProperties.ShowingEditor

        If gvProperties.FocusedColumn.FieldName = Strings.Unit Then
            e.Cancel = True
        ElseIf gvProperties.FocusedColumn.FieldName = Strings.Tag OrElse gvProperties.FocusedColumn.FieldName = Strings.Name Then
            e.Cancel = CType(moProperties.Rows(gvProperties.FocusedRowHandle).Item(0), Integer) < 1024
        End If

    End Sub

#End Region
#End Region

#Region "Ribbon button..."

    ''' <summary>
    ''' Adds a new user property. It asks for a tag, suggests the first free one, and appends a
    ''' matching row to the grid.
    ''' </summary>
    Private Sub tbbAddProperty_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbAddProperty.ItemClick
        ' Int32.MinValue marks "no tag chosen" because it can never fall in the valid tag range.
        Const kiNullTag = Int32.MinValue
        Dim kiTag As Integer = kiNullTag
        Dim ksDefaultTag As String = Nothing

        If Not Ready OrElse moFile Is Nothing Then Exit Sub

        Dim tmpProperty As LORDATIX.Properties.IProperty
        Dim kiCandidate As Integer

        ' Find a default tag.
        With moFile.Metadata
            ' Scans upward from 1024 for the first tag the file does not use. For example, if 1024
            ' and 1025 exist, the suggestion is "1026". If all 1024 tags are taken, there is no
            ' suggestion.
            kiCandidate = 1024
            Do
                If .Contains(kiCandidate) = False Then
                    ksDefaultTag = kiCandidate.ToString
                    Exit Do
                Else
                    kiCandidate += 1
                End If
            Loop While kiCandidate <= 2047
        End With

        ' Loop until a valid Tag is input by the user
        Do
            ' The previous entry becomes the next default, so a rejected entry is shown again for
            ' correction instead of being lost.
            ksDefaultTag = InputBox("Enter the tag of the new property." & LORDATIX.ControlChars.CrLf & "Valid tags range from 1024 to 2047.", Strings.AddProperty, ksDefaultTag)
            ' InputBox returns an empty string when cancelled, so an empty answer ends the dialog
            ' without adding anything.
            If ksDefaultTag.Length = 0 Then
                kiTag = kiNullTag
                Exit Do
            End If
            If Integer.TryParse(ksDefaultTag, kiTag) Then
                ' A number outside 1024 to 2047 or already in the file is reset to the null tag,
                ' and the loop prompts again.
                If kiTag >= 1024 And kiTag <= 2047 AndAlso Not moFile.Metadata.Contains(kiTag) Then Exit Do
                kiTag = kiNullTag
            End If
        Loop

        If kiTag = kiNullTag Then Exit Sub

        gvProperties.BeginDataUpdate()
        ' New properties always start as empty strings. Their type is fixed here and cannot be
        ' changed from this panel.
        moFile.Metadata.Add(kiTag, String.Empty, LORDATIX.Properties.eDataType.DTString)
        tmpProperty = moFile.Metadata.Item(kiTag)
        moFile.AddHistoryItem(String.Format("Property {0} added", kiTag.ToString))

        ' The same property object is added to the table row, so later value edits in the grid go
        ' straight into the file's metadata.
        ZaldaTix.Common.Viewer.AddRow(moProperties, tmpProperty)
        gvProperties.EndDataUpdate()
        ' Focuses the appended row, which is the last one. This also raises FocusedRowChanged and
        ' so updates the remove button.
        gvProperties.FocusedRowHandle = moProperties.Rows.Count - 1
        gvProperties.BestFitColumns()

    End Sub

    ''' <summary>
    ''' Removes the focused property from the file and from the table, then logs the removal. The
    ''' button is enabled only on user-tag rows.
    ''' </summary>
    Private Sub tbbRemoveProperty_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbRemoveProperty.ItemClick
        Dim ksTag As String
        If Not Ready OrElse moFile Is Nothing Then Exit Sub

        gvProperties.CancelUpdateCurrentRow() ' to prevent an exception

        ' The tag is read by column name and parsed back to an integer to find the metadata entry.
        ksTag = CStr(moProperties.Rows(gvProperties.FocusedRowHandle).Item(Strings.Tag))
        moFile.Metadata.Remove(CType(ksTag, Integer))
        ' The row is removed after the metadata entry, both by the same focused handle.
        moProperties.Rows.Remove(moProperties.Rows(gvProperties.FocusedRowHandle))
        moFile.AddHistoryItem(String.Format("Property {0} removed", ksTag))
    End Sub

#End Region

#Region "Relating to Comments..."

    ''' <summary>
    ''' Comments are not written on every keystroke; editing only enables the save button.
    ''' </summary>
    Private Sub txtComments_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComments.EditValueChanged
        If Not Ready Then Exit Sub
        btnSaveComments.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes the comment text to the file in one step and logs a single history entry for it.
    ''' </summary>
    Private Sub btnSaveComments_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveComments.Click
        If Not Ready Then Exit Sub

        moFile.Comments.SetValue(txtComments.Text)
        moFile.AddHistoryItem("Comments changed")
        btnSaveComments.Enabled = False
    End Sub

#End Region

#End Region

#Region "Private Functions & Properties"

    ''' <summary>
    ''' Refreshes the remove button for whichever row is currently focused.
    ''' </summary>
    Private Sub EnableControls()
        EnableControls(gvProperties.FocusedRowHandle)
    End Sub
    ''' <summary>
    ''' e is a grid row handle. The remove button is enabled only when the handle points to a row
    ''' whose tag lies in 1024 to 2047.
    ''' </summary>
    Private Sub EnableControls(ByVal e As Integer)
        ' Int32.MinValue is the grid's invalid handle, and an empty table has no row to read.
        If e = Int32.MinValue OrElse moProperties.Rows.Count = 0 Then
            tbbRemoveProperty.Enabled = False
        Else
            Dim ksTag As String = CStr(moProperties.Rows(e).Item(Strings.Tag))
            tbbRemoveProperty.Enabled = CType(ksTag, Integer) > 1023 AndAlso CType(ksTag, Integer) < 2048
        End If
    End Sub

#End Region

#Region "Overriden Subs"

    ''' <summary>
    ''' Hides the panel and its two buttons. The ribbon's "editor" group itself is left visible.
    ''' </summary>
    Public Overrides Sub Hide()
        MyBase.Visible = False
        tbbAddProperty.Visibility = BarItemVisibility.Never
        tbbRemoveProperty.Visibility = BarItemVisibility.Never
    End Sub

    Public Overrides Sub Show(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        ' The first ribbon page must have a group named "editor"; Initialize places the two
        ' buttons there.
        aoRibbon.Pages.Item(0).Groups("editor").Visible = True
        ' Both buttons are shown on every Show; EnableControls then decides whether remove is
        ' usable for the current row.
        tbbAddProperty.Visibility = BarItemVisibility.Always
        tbbRemoveProperty.Visibility = BarItemVisibility.Always
        MyBase.Visible = True
        EnableControls()
    End Sub

    ''' <summary>
    ''' Links the two ribbon buttons into the first page's "editor" group and fills the combos whose
    ''' lists never change. Each item pairs display text with the enum value that SetCurrentItem
    ''' later selects by.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        tbbAddProperty.Glyph = My.Resources.tableInsertColumnRight
        tbbAddProperty.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        tbbRemoveProperty.Glyph = My.Resources.tableDeleteColumn
        tbbRemoveProperty.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        aoRibbon.Pages.Item(0).Groups("editor").ItemLinks.Add(tbbAddProperty)
        aoRibbon.Pages.Item(0).Groups("editor").ItemLinks.Add(tbbRemoveProperty)

        ' LOAD COMBO DATA
        ddSpeedUnit.AddItem(LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.FeetPerSec).ToString(), LORDATIX.Units.eUnit.FeetPerSec)
        ' Only the four listed speed units can be chosen; a file whose unit is not among them has
        ' no matching item to select.
        ddSpeedUnit.AddItem(LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.MPH).ToString(), LORDATIX.Units.eUnit.MPH)
        ddSpeedUnit.AddItem(LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.MetersPerSec).ToString(), LORDATIX.Units.eUnit.MetersPerSec)
        ddSpeedUnit.AddItem(LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.KPH).ToString(), LORDATIX.Units.eUnit.KPH)

        ddTemperatureUnit.AddItem(LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.DegreesC).ToString(), LORDATIX.Units.eUnit.DegreesC)
        ddTemperatureUnit.AddItem(LORDATIX.Units.UnitConversion.Units(LORDATIX.Units.eUnit.DegreesF).ToString(), LORDATIX.Units.eUnit.DegreesF)

        ddSurfaceType.AddItem(Profiles.SurfaceType.ToString(Profiles.eSurfaceType.Undefined), Profiles.eSurfaceType.Undefined)
        ddSurfaceType.AddItem(Profiles.SurfaceType.ToString(Profiles.eSurfaceType.Asphalt), Profiles.eSurfaceType.Asphalt)
        ddSurfaceType.AddItem(Profiles.SurfaceType.ToString(Profiles.eSurfaceType.Concrete), Profiles.eSurfaceType.Concrete)
        ddSurfaceType.AddItem(Profiles.SurfaceType.ToString(Profiles.eSurfaceType.Unpaved), Profiles.eSurfaceType.Unpaved)

        ddClimateType.AddItem(Profiles.ClimateType.ToString(Profiles.eClimateType.Undefined), Profiles.eClimateType.Undefined)
        ddClimateType.AddItem(Profiles.ClimateType.ToString(Profiles.eClimateType.Sunny), Profiles.eClimateType.Sunny)
        ddClimateType.AddItem(Profiles.ClimateType.ToString(Profiles.eClimateType.HazeOrFog), Profiles.eClimateType.HazeOrFog)
        ddClimateType.AddItem(Profiles.ClimateType.ToString(Profiles.eClimateType.PartlyCloudy), Profiles.eClimateType.PartlyCloudy)
        ddClimateType.AddItem(Profiles.ClimateType.ToString(Profiles.eClimateType.MostlyCloudy), Profiles.eClimateType.MostlyCloudy)
        ddClimateType.AddItem(Profiles.ClimateType.ToString(Profiles.eClimateType.Overcast), Profiles.eClimateType.Overcast)
        ddClimateType.AddItem(Profiles.ClimateType.ToString(Profiles.eClimateType.LightRainOrSnow), Profiles.eClimateType.LightRainOrSnow)
        ddClimateType.AddItem(Profiles.ClimateType.ToString(Profiles.eClimateType.ModerateRain), Profiles.eClimateType.ModerateRain)
        ddClimateType.AddItem(Profiles.ClimateType.ToString(Profiles.eClimateType.HeavyRain), Profiles.eClimateType.HeavyRain)

        ddProfilerType.AddItem(Profiles.ProfilerType.ToString(Profiles.eProfilerType.HighSpeed), Profiles.eProfilerType.HighSpeed)
        ddProfilerType.AddItem(Profiles.ProfilerType.ToString(Profiles.eProfilerType.LightWeight), Profiles.eProfilerType.LightWeight)
        ddProfilerType.AddItem(Profiles.ProfilerType.ToString(Profiles.eProfilerType.Manual), Profiles.eProfilerType.Manual)
        ddProfilerType.AddItem(Profiles.ProfilerType.ToString(Profiles.eProfilerType.Undefined), Profiles.eProfilerType.Undefined)

    End Sub

    ''' <summary>
    ''' Dropping the reference also detaches the WithEvents handler, so the old file's
    ''' PropertyChanged no longer refreshes this panel.
    ''' </summary>
    Public Overrides Sub ClearData()
        moFile = Nothing
    End Sub

    ''' <summary>
    ''' Reloads the whole panel from the file named by the editor's file key, or blanks it when
    ''' there is none. Ready is False for the whole load.
    ''' </summary>
    Public Overrides Sub UpdateData()

        ' GET THE FILE IF IT HAS ONE.  ELSE, DISPLAY A BLANK SCREEN
        If Workspace.Project.Editor.FileKey.Length = 0 Then
            moFile = Nothing
        Else
            moFile = Workspace.Project.Files.Item(Workspace.Project.Editor.FileKey.GetValue)
        End If

        ' From here to the end, combo and grid events fired by loading are ignored by the
        ' handlers.
        Ready = False

        ' CLEAR COMBOBOXES
        ddLeftProfile.Properties.Items.Clear()
        ' Each profile combo is rebuilt with a "No Selection" entry keyed by an empty string. The
        ' profile handlers rely on that empty key.
        ddLeftProfile.AddItem(Strings.NoSelection, String.Empty)
        ddRightProfile.Properties.Items.Clear()
        ddRightProfile.AddItem(Strings.NoSelection, String.Empty)
        ddCenterProfile.Properties.Items.Clear()
        ddCenterProfile.AddItem(Strings.NoSelection, String.Empty)
        ddLeftProfile.SelectedItem = Nothing
        ddRightProfile.SelectedItem = Nothing
        ddCenterProfile.SelectedItem = Nothing

        ' With no file, every control is cleared and the grid loses its data source.
        If moFile Is Nothing Then
            ' NO FILE.  CLEAR EVERYTHING
            ddSpeedUnit.SetCurrentItem(-1)
            ddTemperatureUnit.SetCurrentItem(-1)
            ddClimateType.SetCurrentItem(-1)
            ddProfilerType.SetCurrentItem(-1)
            ddSurfaceType.SetCurrentItem(-1)
            txtHistory.Text = String.Empty
            txtComments.Text = String.Empty
            btnSaveComments.Enabled = False
            grdProperties.DataSource = Nothing
        Else

            ' LOAD LEFT PROFILE
            For Each tmpProfile As Profiles.Profile In moFile.Profiles
                ' Every profile is listed in each combo. If several profiles share a channel type,
                ' the last one in the collection ends up selected.
                ddLeftProfile.AddItem(tmpProfile.Name.GetValue, tmpProfile.Key)
                If tmpProfile.Type.GetValue = Profiles.eChannelType.Left Then
                    ddLeftProfile.SetCurrentItem(tmpProfile.Key)
                End If
            Next

            ' Falls back to "No Selection" when no profile has this channel type.
            If ddLeftProfile.SelectedItem Is Nothing Then
                ddLeftProfile.SetCurrentItem(String.Empty)
            End If

            ' LOAD RIGHT PROFILE
            For Each tmpProfile As Profiles.Profile In moFile.Profiles
                ddRightProfile.AddItem(tmpProfile.Name.GetValue, tmpProfile.Key)
                If tmpProfile.Type.GetValue = Profiles.eChannelType.Right Then
                    ddRightProfile.SetCurrentItem(tmpProfile.Key)
                End If
            Next

            If ddRightProfile.SelectedItem Is Nothing Then
                ddRightProfile.SetCurrentItem(String.Empty)
            End If

            ' LOAD center PROFILE
            For Each tmpProfile As Profiles.Profile In moFile.Profiles
                ddCenterProfile.AddItem(tmpProfile.Name.GetValue, tmpProfile.Key)
                If tmpProfile.Type.GetValue = Profiles.eChannelType.Center Then
                    ddCenterProfile.SetCurrentItem(tmpProfile.Key)
                End If
            Next

            If ddCenterProfile.SelectedItem Is Nothing Then
                ddCenterProfile.SetCurrentItem(String.Empty)
            End If

            ' LOAD DISPLAY UNIT
            ddSpeedUnit.SetCurrentItem(CType(moFile.VehicleSpeed.Unit.ID, Integer))

            ' LOAD TEMPERATURE
            ddTemperatureUnit.SetCurrentItem(CType(moFile.SurfaceTemp.Unit.ID, Integer))

            ' LOAD CLIMATE TYPE
            ddClimateType.SetCurrentItem(moFile.ClimaticConditions.GetValue)

            ' LOAD PROFILER TYPE
            ddProfilerType.SetCurrentItem(moFile.ProfilerType.GetValue)

            ' LOAD SURFACE TYPE
            ddSurfaceType.SetCurrentItem(moFile.PavementSurface.GetValue)

            ' LOAD COMMENTS
            txtComments.Text = moFile.Comments.GetValue

            ' LOAD HISTORY
            UpdateHistory()

            ' LOAD PROPERTIES
            moProperties = New DataTable
            ' The table uses the current culture, which governs how DataTable.Select filters such
            ' as the tag check parse values.
            moProperties.Locale = Globalization.CultureInfo.CurrentCulture
            ' The shared viewer builds the columns and one row per property. The column positions
            ' used throughout this panel depend on that layout.
            ZaldaTix.Common.Viewer.CreatePropertiesDataTable(moProperties, moFile)
            gvProperties.BeginDataUpdate()
            grdProperties.DataSource = moProperties
            gvProperties.PopulateColumns()
            ' Column 2 is made read-only and the last column is hidden, while column 0 keeps a
            ' minimum width of 60.
            gvProperties.Columns(0).MinWidth = 60
            gvProperties.Columns(2).OptionsColumn.ReadOnly = True
            gvProperties.Columns(gvProperties.Columns.Count - 1).Visible = False
            gvProperties.EndDataUpdate()
            gvProperties.BestFitColumns()
        End If

        ' Set last, so only edits made by the user after loading reach the file and the history.
        Ready = True

    End Sub

    ''' <summary>
    ''' Reapplies all captions in the current language. Accessibility names are copied from the
    ''' labels, so they must be set after the labels are updated.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        grpSensorLocations.Text = Strings.SensorLocations
        lblLeftProfile.Text = Strings.Left
        lblRightProfile.Text = Strings.Right
        lblCenterProfile.Text = Strings.Center
        lblClimateType.Text = Profiles.Metadata.GetName(Profiles.eMetadata.ClimaticConditions)
        lblProfilerType.Text = Profiles.Metadata.GetName(Profiles.eMetadata.ProfilerType)
        lblSurfaceType.Text = Profiles.Metadata.GetName(Profiles.eMetadata.PavementSurface)
        lblSpeedUnit.Text = Strings.SpeedUnit
        lblTemperatureUnit.Text = Strings.TemperatureUnit

        tbbAddProperty.Caption = Strings.AddProperty
        tbbRemoveProperty.Caption = Strings.RemoveProperty

        grpComments.Text = Strings.Comments
        grpHistory.Text = Strings.History

        ' The save button's caption is a fixed literal rather than a language string.
        btnSaveComments.Text = "Save"
        ddSpeedUnit.AccessibilityObject.Name = lblSpeedUnit.Text
        ddTemperatureUnit.AccessibilityObject.Name = lblTemperatureUnit.Text
        ddSurfaceType.AccessibilityObject.Name = lblSurfaceType.Text
        ddClimateType.AccessibilityObject.Name = lblClimateType.Text
        ddProfilerType.AccessibilityObject.Name = lblProfilerType.Text
        ddLeftProfile.AccessibilityObject.Name = lblLeftProfile.Text
        ddCenterProfile.AccessibilityObject.Name = lblCenterProfile.Text
        ddRightProfile.AccessibilityObject.Name = lblRightProfile.Text
        txtComments.AccessibilityObject.Name = Strings.Comments

    End Sub

#End Region

    ''' <summary>
    ''' Copies the file's full history text into the history box. Callers run it when moFile is set:
    ''' from UpdateData and from the file's PropertyChanged event.
    ''' </summary>
    Private Sub UpdateHistory()
        txtHistory.Text = moFile.DataHistory.GetValue
    End Sub

End Class
End Namespace
