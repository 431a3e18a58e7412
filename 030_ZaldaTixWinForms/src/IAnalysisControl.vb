' Supplies the shared base for controls that show an analysis, adding a ribbon group with a
' Templates menu and a validation message panel. The menu is rebuilt from
' Workspace.AnalysisTemplates each time it opens, listing only templates whose analysis type
' matches the current analysis, and is cut back to its first link when it closes. Every generated
' menu item stores the template key in its Description, which the Apply, Edit, Save and Delete
' handlers read back. Initialize must run before the menu is first opened, so that the Original
' item holds link index 0, which the close-up cleanup keeps.
Imports System.Text
Imports ZaldaTix.Common
Imports ZaldaTix.Languages
Imports LORDATIX.UI.Win


''' <summary>
''' Base control UI for displaying an analysis
''' </summary>
Friend MustInherit Class IAnalysisControl
    Inherits IContentControl

    Protected Property IAnalysis As ZaldaTix.Common.IAnalysis

    Protected Property AllowStandalone250Filter As Boolean
    ''' <summary>
    ''' Shadows hides any base member of this name; these filter types are passed to every
    ''' frmTemplate dialog opened here.
    ''' </summary>
    Protected Shadows miAvailableFilters() As eWavelengthFilterType

    Private WithEvents tbbTemplates As New DevExpress.XtraBars.BarSubItem
    ''' <summary>
    ''' Always the first link in tbbTemplates. Popup fills in its Description with the key of the
    ''' matching original template.
    ''' </summary>
    Private ReadOnly tbbTemplatesOriginal As New DevExpress.XtraBars.BarButtonItem
    Private WithEvents tbbTemplatesNew As New DevExpress.XtraBars.BarButtonItem
    Protected moRibbonPageGroup As New DevExpress.XtraBars.Ribbon.RibbonPageGroup(Strings.Analysis)

    Friend Event TemplateSelected(ByVal asKey As String)
    Protected Event FinishEditing()

#Region "Templates"

    ''' <summary>
    ''' Shared by the Original item and every custom Apply button. FinishEditing is raised before
    ''' the key changes, so subscribers act while the previous template is still current.
    ''' </summary>
    Private Sub TemplatesItemApply_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If Ready Then
            RaiseEvent FinishEditing()
            IAnalysis.TemplateKey.SetValue(e.Item.Description)
            RaiseEvent TemplateSelected(e.Item.Description)
        End If
    End Sub

    Private Sub TemplatesItemDelete_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        ' The prompt shows the caption of the owning submenu, which is the template name rather
        ' than the "Delete" button text.
        If WindowsUtils.ShowMessageBox(Me, Strings.DeleteTemplatePrompt & ": " & e.Link.OwnerItem.Caption & "?", Strings.ZaldaTix, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
            Dim lsKey As String = e.Item.Description
            Workspace.AnalysisTemplates.Remove(lsKey)
        End If
    End Sub

    ''' <summary>
    ''' Edits the template's name and default flag through frmTemplate, then saves the whole
    ''' collection. The dialog is hidden and disposed whether or not OK was pressed.
    ''' </summary>
    Private Sub TemplatesItemEdit_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim lsKey As String = e.Item.Description
        Dim lForm As New frmTemplate(miAvailableFilters,
                                     Workspace.AnalysisTemplates.Item(lsKey))
        lForm.AllowStandalone250Filter = AllowStandalone250Filter

        If lForm.ShowDialog(ParentForm) = Windows.Forms.DialogResult.OK Then
            ' The name is written back only when it actually changed.
            If Workspace.AnalysisTemplates.Item(lsKey).Name.GetValue <> lForm.TemplateName Then
                Workspace.AnalysisTemplates.Item(lsKey).Name.SetValue(lForm.TemplateName)
            End If
            ' If the template was default and the box is now cleared, passing an empty key to
            ' MakeDefault removes the default for this analysis type. If it was not default and
            ' the box is now checked, this key becomes the default. Otherwise nothing changes.
            If Workspace.AnalysisTemplates.Item(lsKey).IsDefault.GetValue Then
                If Not lForm.TemplateIsDefault Then
                    Workspace.AnalysisTemplates.MakeDefault(IAnalysis.AnalysisType.GetValue, "")
                End If
            ElseIf lForm.TemplateIsDefault Then
                'default status custom
                Workspace.AnalysisTemplates.MakeDefault(IAnalysis.AnalysisType.GetValue, lsKey)
            End If
            Workspace.AnalysisTemplates.Save()
        End If
        lForm.HideDialog()
        lForm.Dispose()
    End Sub

    ''' <summary>
    ''' Overwrites the chosen template with the analysis's current settings, then persists all
    ''' templates.
    ''' </summary>
    Private Sub TemplatesItemSave_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If Ready Then
            RaiseEvent FinishEditing()
            Dim lTemplate As AnalysisTemplate = Workspace.AnalysisTemplates.Item(e.Item.Description)
            IAnalysis.SaveToExistingTemplate(lTemplate)
            Workspace.AnalysisTemplates.Save()
        End If
    End Sub

    Private Sub tbbTemplates_CloseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbTemplates.CloseUp
        ' Removes links from the last one down to index 1, so removals never shift a link that is
        ' still to be visited and the Original item at index 0 survives. For example, with 4
        ' links, indexes 3, 2 and 1 are removed. The New link is removed too and is added again on
        ' the next Popup.
        For lIndex As Integer = tbbTemplates.ItemLinks.Count - 1 To 1 Step -1
            tbbTemplates.ItemLinks.RemoveAt(lIndex)
        Next
    End Sub

    Private Sub tbbTemplates_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbTemplates.Popup
        ' Ready stays False while the menu is rebuilt, so the item handlers ignore clicks until it
        ' is finished.
        Ready = False
        'update templates
        For Each loTemplate As AnalysisTemplate In Workspace.AnalysisTemplates.Values
            If loTemplate.AnalysisType.GetValue = IAnalysis.AnalysisType.GetValue Then
                ' If more than one original template matches, the last one found sets the key.
                If loTemplate.IsOriginal.GetValue Then
                    'original
                    tbbTemplatesOriginal.Description = loTemplate.Key.GetValue
                Else
                    'custom
                    Dim loBarItem As New DevExpress.XtraBars.BarSubItem
                    loBarItem.Caption = loTemplate.Name.GetValue
                    loBarItem.Description = loTemplate.Key.GetValue
                    loBarItem.Hint = loTemplate.Comments.GetValue
                    loBarItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
                    ' The second argument is True only when the Original link is the sole link, so
                    ' the first custom template begins a new group set apart from Original.
                    tbbTemplates.ItemLinks.Add(loBarItem, tbbTemplates.ItemLinks.Count = 1)

                    Dim loSubItem = New DevExpress.XtraBars.BarButtonItem
                    loSubItem.Caption = Strings.Apply
                    loSubItem.Description = loTemplate.Key.GetValue
                    loSubItem.Hint = Strings.TemplateApplyHelp
                    AddHandler loSubItem.ItemClick, AddressOf TemplatesItemApply_ItemClick
                    loBarItem.ItemLinks.Add(loSubItem)

                    loSubItem = New DevExpress.XtraBars.BarButtonItem
                    loSubItem.Caption = Strings.Edit
                    loSubItem.Description = loTemplate.Key.GetValue
                    loSubItem.Hint = Strings.TemplateEditHelp
                    AddHandler loSubItem.ItemClick, AddressOf TemplatesItemEdit_ItemClick
                    loBarItem.ItemLinks.Add(loSubItem)

                    loSubItem = New DevExpress.XtraBars.BarButtonItem
                    loSubItem.Caption = Strings.Save
                    loSubItem.Description = loTemplate.Key.GetValue
                    loSubItem.Hint = Strings.TemplateSaveHelp
                    AddHandler loSubItem.ItemClick, AddressOf TemplatesItemSave_ItemClick
                    loBarItem.ItemLinks.Add(loSubItem)

                    loSubItem = New DevExpress.XtraBars.BarButtonItem
                    loSubItem.Caption = Strings.Delete
                    loSubItem.Description = loTemplate.Key.GetValue
                    loSubItem.Hint = Strings.TemplateDeleteHelp
                    AddHandler loSubItem.ItemClick, AddressOf TemplatesItemDelete_ItemClick
                    loBarItem.ItemLinks.Add(loSubItem)
                End If
            End If
        Next
        Ready = True
        ' New is appended after all custom templates, and its own group separator sets it apart
        ' from them.
        tbbTemplates.ItemLinks.Add(tbbTemplatesNew)
        tbbTemplatesNew.Links(0).BeginGroup = True
    End Sub

    Private Sub tbbTemplatesNew_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbTemplatesNew.ItemClick
        If Ready Then
            Dim loCurrentTemplate As AnalysisTemplate = Nothing
            Dim loFilterCurrentTemplate As WavelengthFilterInputs
            ' The dialog starts from the filter inputs of the analysis's current template when its
            ' key is found, and otherwise from the analysis's own filter template.
            If Workspace.AnalysisTemplates.TryGetValue(IAnalysis.TemplateKey.GetValue, loCurrentTemplate) Then
                loFilterCurrentTemplate = loCurrentTemplate.FilterInputs
            Else
                loFilterCurrentTemplate = IAnalysis.FilterTemplate
            End If
            Using lForm As New frmTemplate(miAvailableFilters,
                                           loFilterCurrentTemplate)
                lForm.AllowStandalone250Filter = AllowStandalone250Filter
                If lForm.ShowDialog(ParentForm) = Windows.Forms.DialogResult.OK Then
                    ' The template is created and added first so that its key exists. The filters
                    ' chosen in the dialog are then copied into it, and default status and saving
                    ' follow.
                    Dim loNewTemplate As AnalysisTemplate = IAnalysis.SaveToNewTemplate(lForm.TemplateName)
                    Workspace.AnalysisTemplates.Add(loNewTemplate, True)
                    Dim lsKey As String = loNewTemplate.Key.GetValue
                    IAnalysis.TemplateKey.SetValue(lsKey)
                    'copy over filter inputs
                    If lForm.FilterInputs IsNot Nothing AndAlso loNewTemplate.FilterInputs IsNot Nothing Then
                        loNewTemplate.FilterInputs.CopyFrom(lForm.FilterInputs)
                    End If
                    If lForm.TemplateIsDefault Then
                        Workspace.AnalysisTemplates.MakeDefault(IAnalysis.AnalysisType.GetValue, lsKey)
                    End If
                    Workspace.AnalysisTemplates.Save()
                End If
                lForm.HideDialog()
            End Using
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Shows the validation messages currently held by the analysis.
    ''' </summary>
    Protected Overloads Sub UpdateValidation()
        UpdateValidation(IAnalysis.ValidationMessages)
    End Sub
    Protected Overloads Sub UpdateValidation(ByVal aMessages As IList(Of ValidationMessage))
        ' With no messages, the panel is hidden and the bottom padding drops to 0.
        If aMessages.Count = 0 Then
            pnlValidation.Visible = False
            pnlContent.Padding = New Padding(0, 2, 0, 0)
            txtValidation.Text = ""
        Else
            'update controls
            Dim lsValidationText As String
            Dim lStringBuilder As New StringBuilder
            For Each loMessage In aMessages
                lStringBuilder.AppendLine(loMessage.Message)
            Next
            ' Joins the messages one per line and trims the final line break. For example,
            ' messages "A" and "B" give "A" + newline + "B".
            lsValidationText = lStringBuilder.ToString.TrimEnd

            pnlContent.Padding = New Padding(0, 2, 0, 2)
            Dim loSize As Drawing.SizeF
            'Calculate height
            loSize = TextRenderer.MeasureText(lsValidationText,
                                              txtValidation.Font,
                                              txtValidation.ClientRectangle.Size,
                                              TextFormatFlags.WordBreak)
            pnlValidation.Height = CInt(loSize.Height) + 4

            txtValidation.Text = lsValidationText
            pnlValidation.Visible = True

        End If
    End Sub

    ''' <summary>
    ''' Adds the Templates menu to the ribbon group and places the Original item at index 0. That
    ''' item reuses the Apply handler, relying on Popup to set its Description.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal aoRibbon As DevExpress.XtraBars.Ribbon.RibbonControl)
        tbbTemplates.LargeGlyph = My.Resources.Manage_Templates_32x32
        tbbTemplates.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        moRibbonPageGroup.ItemLinks.Add(tbbTemplates)

        tbbTemplates.AddItem(tbbTemplatesOriginal)
        AddHandler tbbTemplatesOriginal.ItemClick, AddressOf TemplatesItemApply_ItemClick
    End Sub

    ''' <summary>
    ''' Refreshes only the fixed captions. Custom template items take their captions from template
    ''' names when the menu opens.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        moRibbonPageGroup.Text = Strings.Analysis
        tbbTemplates.Caption = Strings.Template
        tbbTemplatesNew.Caption = Strings.NewTemplate
        tbbTemplatesOriginal.Caption = Strings.Original
    End Sub

End Class
