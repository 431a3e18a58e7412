' Builds this analysis control's ribbon template drop-down and keeps a validation panel in step
' with the analysis's messages. Initialize places the drop-down with a fixed header item. Each
' Popup adds one sub-menu per template of the current analysis type, with Apply, Edit, Save and
' Delete buttons that carry the template key in their Description, and CloseUp strips them again.
' The handlers read that key and act on the application template collection and on the analysis in
' mao, which must be set through Analysis before the menu opens. Apply and Save raise
' FinishEditing before changing the analysis.
Namespace ZaldaTix.WinForms
Partial Class IAnalysisControl
    Inherits IContentControl

    ''' <summary>
    ''' Backing field for IsActivated, whose value is copied to the template dialog's IsValid in
    ''' both Edit and New.
    ''' </summary>
    Private mbActivated As Boolean

    Protected Property IsActivated() As Boolean
        Get
            Return mbActivated
        End Get
        Set(ByVal value As Boolean)
            mbActivated = value
        End Set
    End Property

    ''' <summary>
    ''' Passed unchanged to every frmTemplate dialog this class opens; nothing in this class assigns
    ''' it.
    ''' </summary>
    Protected maFilterStandards() As LORDATIX.WavelengthFilterType.eWavelengthFilterType

    ''' <summary>
    ''' Drop-down whose links are rebuilt on every Popup; link 0 is the fixed header item added in
    ''' Initialize and is never removed.
    ''' </summary>
    Private WithEvents tbbTemplates As New DevExpress.XtraBars.BarSubItem
    ''' <summary>
    ''' Header item standing for the original template; Popup sets its Description to that
    ''' template's key, so Apply through it uses that key.
    ''' </summary>
    Private tbbTemplatesItemApply As New DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' Re-added as the last link at every Popup, starting its own group.
    ''' </summary>
    Private WithEvents tbbTemplatesNew As New DevExpress.XtraBars.BarButtonItem
    Protected RibbonPageGroupAnalysis As New DevExpress.XtraBars.Ribbon.RibbonPageGroup(My.Resources.Strings.Analysis)

    Protected WithEvents moBackgroundWorker As New System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Raised with the template key after that key has been written into the analysis.
    ''' </summary>
    Friend Event TemplateSelected(ByVal asTemplateKey As String)
    ''' <summary>
    ''' Raised ahead of Apply and Save changing the analysis, so listeners can finish their pending
    ''' edits first.
    ''' </summary>
    Protected Event FinishEditing()

    Private mao As ZaldaTix.Common.IAnalysis

#Region " Template Toolbar"

    ''' <summary>
    ''' The key comes from the clicked item's Description, set either in Popup or on the header
    ''' item; nothing happens when IsValid() is false.
    ''' </summary>
    Private Sub TemplatesItemApply_ItemClick(ByVal o As Object, ByVal be As DevExpress.XtraBars.ItemClickEventArgs)
        If Me.IsValid() Then
            Utils.AddTrace(Me.Name, "Template Applied", be.Item.Caption)
            RaiseEvent FinishEditing()
            mao.TemplateKey.SetValue(be.Item.Description)
            RaiseEvent TemplateSelected(be.Item.Description)
        End If
    End Sub

    Private Sub TemplatesItemDelete_ItemClick(ByVal o As Object, ByVal be As DevExpress.XtraBars.ItemClickEventArgs)
        ' The prompt shows the owning sub-menu's caption, which is the template name, while the
        ' removal uses the key held in Description.
        If LORDATIX.UI.Win.Utils.ShowMessageBox(Me, My.Resources.Strings.DeleteTemplatePrompt + " " + be.Link.OwnerItem.Caption + "?", My.Resources.Strings.ZaldaTix, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
            Dim lsTemplate As String = be.Item.Description
            Utils.AddTrace(Me.Name, "Template Deleted", lsTemplate)
            ZaldaTix.Common.Application.AnalysisTemplates.Remove(lsTemplate)
        End If
    End Sub

    Private Sub TemplatesItemEdit_ItemClick(ByVal o As Object, ByVal be As DevExpress.XtraBars.ItemClickEventArgs)
        Dim lsTemplate As String = be.Item.Description
        Utils.AddTrace(Me.Name, "Template Edited", lsTemplate)

        Dim loTemplateForm As New frmTemplate(maFilterStandards, ZaldaTix.Common.Application.AnalysisTemplates(lsTemplate))
        loTemplateForm.IsValid = IsActivated
        If loTemplateForm.ShowDialog(Me.ParentForm) = Windows.Forms.DialogResult.OK Then
            ' The name is written only when the dialog returns a different one.
            If Not ZaldaTix.Common.Application.AnalysisTemplates(lsTemplate).Name.GetValue = loTemplateForm.TemplateName Then
                ZaldaTix.Common.Application.AnalysisTemplates(lsTemplate).Name.SetValue(loTemplateForm.TemplateName)
            End If

            ' Four cases: a default that was unticked clears the type's default by passing an
            ' empty key; a non-default that was ticked becomes the default; unchanged states do
            ' nothing.
            If ZaldaTix.Common.Application.AnalysisTemplates(lsTemplate).IsDefault.GetValue() Then
                If Not loTemplateForm.Is_Default Then
                    ZaldaTix.Common.Application.AnalysisTemplates.MakeDefault(mao.AnalysisType.GetValue, String.Empty)
                End If
            Else
                If loTemplateForm.Is_Default Then
                    ZaldaTix.Common.Application.AnalysisTemplates.MakeDefault(mao.AnalysisType.GetValue, lsTemplate)
                End If
            End If
            ' A single save covers both the name and the default changes, and runs only when the
            ' dialog returned OK.
            ZaldaTix.Common.Application.AnalysisTemplates.Save()
        End If
        ' Hide and dispose run whether the dialog was confirmed or cancelled.
        loTemplateForm.HideDialog()
        loTemplateForm.Dispose()
    End Sub

    Private Sub TemplatesItemSave_ItemClick(ByVal o As Object, ByVal be As DevExpress.XtraBars.ItemClickEventArgs)
        If Me.IsValid() Then
            Utils.AddTrace(Me.Name, "Save Template", be.Item.Description)
            RaiseEvent FinishEditing()
            ' Writes the current analysis settings into the existing template named by the key.
            mao.SaveToExistingTemplate(be.Item.Description)
        End If
    End Sub

    ''' <summary>
    ''' Removes from the last link down to index 1 so removals do not shift unvisited links, and
    ''' link 0, the header, stays; the initial value of i is replaced by the loop.
    ''' </summary>
    Private Sub tbbTemplates_CloseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbbTemplates.CloseUp
        Dim i As Integer = 1
        For i = tbbTemplates.ItemLinks.Count - 1 To 1 Step -1
            tbbTemplates.ItemLinks.RemoveAt(i)
        Next
    End Sub

    Private Sub tbbTemplates_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbbTemplates.Popup
        ' The whole rebuild is bracketed by IsValid(False) here and IsValid(True) after the loop.
        Me.IsValid(False)
        For Each loTemplate As ZaldaTix.Common.AnalysisTemplate In ZaldaTix.Common.Application.AnalysisTemplates.Values
            ' Only templates of the same analysis type as mao are listed; the original one updates
            ' the header instead of getting a sub-menu.
            If loTemplate.AnalysisType.GetValue() = mao.AnalysisType.GetValue() Then
                If loTemplate.IsOriginal.GetValue() Then
                    'the original is the header item, if we are in the original just set the description
                    tbbTemplatesItemApply.Description = loTemplate.Key.GetValue()
                Else
                    'add a new set of items
                    Dim tbbTemplatesItem As New DevExpress.XtraBars.BarSubItem
                    tbbTemplatesItem.Caption = loTemplate.Name.GetValue
                    tbbTemplatesItem.Description = loTemplate.Key.GetValue
                    tbbTemplatesItem.Hint = loTemplate.Comments.GetValue
                    tbbTemplatesItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
                    ' The second argument begins a group only when the header is the sole link, so
                    ' with Count = 1 the first template sub-menu gets a separator and later ones
                    ' (Count 2 and up) do not.
                    tbbTemplates.ItemLinks.Add(tbbTemplatesItem, tbbTemplates.ItemLinks.Count = 1)

                    '------------------ Apply ------------------ 
                    Dim tbbTemplatesItemApply As New DevExpress.XtraBars.BarButtonItem
                    tbbTemplatesItemApply.Caption = My.Resources.Strings.Apply
                    tbbTemplatesItemApply.Description = loTemplate.Key.GetValue
                    tbbTemplatesItemApply.Hint = My.Resources.Strings.TemplateApplyHelp
                    ' Fresh items and handlers are created on each Popup; the previous set was
                    ' removed from the drop-down in CloseUp.
                    AddHandler tbbTemplatesItemApply.ItemClick, AddressOf TemplatesItemApply_ItemClick
                    tbbTemplatesItem.ItemLinks.Add(tbbTemplatesItemApply)

                    '------------------ Edit ------------------ 
                    Dim tbbTemplatesItemEdit As New DevExpress.XtraBars.BarButtonItem
                    tbbTemplatesItemEdit.Caption = My.Resources.Strings.Edit
                    tbbTemplatesItemEdit.Description = loTemplate.Key.GetValue
                    tbbTemplatesItemEdit.Hint = My.Resources.Strings.TemplateEditHelp
                    AddHandler tbbTemplatesItemEdit.ItemClick, AddressOf TemplatesItemEdit_ItemClick
                    tbbTemplatesItem.ItemLinks.Add(tbbTemplatesItemEdit)

                    '------------------ Save ------------------ 
                    Dim tbbTemplatesItemSave As New DevExpress.XtraBars.BarButtonItem
                    tbbTemplatesItemSave.Caption = My.Resources.Strings.Save
                    tbbTemplatesItemSave.Description = loTemplate.Key.GetValue
                    tbbTemplatesItemSave.Hint = My.Resources.Strings.TemplateSaveHelp
                    AddHandler tbbTemplatesItemSave.ItemClick, AddressOf TemplatesItemSave_ItemClick
                    tbbTemplatesItem.ItemLinks.Add(tbbTemplatesItemSave)

                    '------------------ Delete ------------------ 
                    Dim tbbTemplatesItemDelete As New DevExpress.XtraBars.BarButtonItem
                    tbbTemplatesItemDelete.Caption = My.Resources.Strings.Delete
                    tbbTemplatesItemDelete.Description = loTemplate.Key.GetValue
                    tbbTemplatesItemDelete.Hint = My.Resources.Strings.TemplateDeleteHelp
                    AddHandler tbbTemplatesItemDelete.ItemClick, AddressOf TemplatesItemDelete_ItemClick
                    tbbTemplatesItem.ItemLinks.Add(tbbTemplatesItemDelete)
                End If
            End If
        Next
        IsValid(True)
        ' Added after the loop so it always comes last; BeginGroup on its current link draws a
        ' separator above it.
        tbbTemplates.ItemLinks.Add(tbbTemplatesNew)
        tbbTemplatesNew.Links.Item(0).BeginGroup = True
    End Sub

    Private Sub tbbTemplatesNew_ItemClick(ByVal o As Object, ByVal be As DevExpress.XtraBars.ItemClickEventArgs) Handles tbbTemplatesNew.ItemClick
        If IsValid() Then
            Utils.AddTrace(Me.Name, "New Template", String.Empty)
            Dim loTemplateForm As frmTemplate
            ' A zero-length key means no template is selected, so the dialog starts from the
            ' analysis's own filter template; otherwise it starts from the selected template's
            ' filter inputs.
            If mao.TemplateKey.Length = 0 Then
                loTemplateForm = New frmTemplate(maFilterStandards, mao.FilterTemplate)
            Else
                loTemplateForm = New frmTemplate(maFilterStandards, mao.SelectedTemplate.FilterInputs)
            End If
            loTemplateForm.IsValid = IsActivated
            If loTemplateForm.ShowDialog(Me.ParentForm) = Windows.Forms.DialogResult.OK Then
                ' Processes pending window messages before the new template is saved.
                System.Windows.Forms.Application.DoEvents()
                ' Returns the new template's key, which MakeDefault needs below.
                Dim lsTemplate As String = mao.SaveAsNewTemplate(loTemplateForm.TemplateName)
                'Copy the FilterInputs from the new template to the selected one 
                'because while the change was saved to xml it would not have been applied to the current analysis
                If loTemplateForm.FilterTemplate IsNot Nothing Then mao.SelectedTemplate.FilterInputs.CopyValues(loTemplateForm.FilterTemplate)

                ' Unlike Edit, this can only set a default, never clear one.
                If loTemplateForm.Is_Default Then
                    ZaldaTix.Common.Application.AnalysisTemplates.MakeDefault(mao.AnalysisType.GetValue, lsTemplate)
                End If
                ZaldaTix.Common.Application.AnalysisTemplates.Save()
            End If
            loTemplateForm.HideDialog()
            loTemplateForm.Dispose()
        End If
    End Sub
#End Region

#Region " Validation "
    Protected Property Analysis() As ZaldaTix.Common.IAnalysis
        Get
            Return mao
        End Get
        Set(ByVal value As ZaldaTix.Common.IAnalysis)
            mao = value
        End Set
    End Property

    Protected Sub UpdateValidation()
        ' With no messages the panel is hidden and the content keeps only a 2-pixel top padding.
        If mao.ValidationMessages.Count = 0 Then
            pnlValidation.Visible = False
            pnlContent.Padding = New Padding(0, 2, 0, 0)
            txtValidation.Text = String.Empty
        Else
            Dim lsb As New System.Text.StringBuilder
            Dim liSize As SizeF
            For Each loMessage As ZaldaTix.Common.ValidationMessage In mao.ValidationMessages
                lsb.AppendLine(loMessage.Message)
            Next
            ' TrimEnd drops the final line break left by AppendLine, so no empty last line is
            ' measured or shown.
            Dim lsMessage As String = lsb.ToString.TrimEnd
            pnlContent.Padding = New Padding(0, 2, 0, 2)
            ' Measured with word wrap inside the text box's current client size, so the height
            ' follows its width; a measured height of 30 gives a panel height of 34.
            liSize = TextRenderer.MeasureText(lsMessage, txtValidation.Font, txtValidation.ClientRectangle.Size, TextFormatFlags.WordBreak)
            pnlValidation.Height = CInt(liSize.Height) + 4 'two pixels because of the border plus two more for the bottom and top paddings
            txtValidation.Text = lsMessage
            pnlValidation.Visible = True
        End If

    End Sub

#End Region

    ''' <summary>
    ''' The header Apply item is wired once here; Popup only refreshes its Description.
    ''' </summary>
    Friend Overrides Sub Initialize(ByVal e As DevExpress.XtraBars.Ribbon.RibbonControl)
        tbbTemplates.LargeGlyph = My.Resources.TemplateSimple
        tbbTemplates.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        RibbonPageGroupAnalysis.ItemLinks.Add(tbbTemplates)
        tbbTemplates.AddItem(tbbTemplatesItemApply)
        AddHandler tbbTemplatesItemApply.ItemClick, AddressOf TemplatesItemApply_ItemClick
    End Sub

    Friend Overrides Sub UpdateLanguage()
        RibbonPageGroupAnalysis.Text = My.Resources.Strings.Analysis
        tbbTemplates.Caption = My.Resources.Strings.Template
        tbbTemplatesNew.Caption = My.Resources.Strings.NewTemplate
        ' The header item is captioned as the original template because Popup gives it that
        ' template's key.
        tbbTemplatesItemApply.Caption = My.Resources.Strings.Original

    End Sub

End Class
End Namespace
