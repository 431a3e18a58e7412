''' <summary>
''' Replaces the navigation bar's Up/Down handling with a search that moves one link at a time
''' through the groups, wrapping around, and expands the group of the link it lands on. Tab first
''' moves the focus into the control, and later Tabs go to the base handling. FindNearItemLink
''' starts from the current selection and steps through groups with NextGroup, which treats the
''' group list as circular. The constructor turns on link selection and tab stops so there is a
''' selected link to move from.
''' </summary>
Public NotInheritable Class DxNavBarControl
    Inherits DevExpress.XtraNavBar.NavBarControl

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub


#Region " Keyboard navigation "
    'Keyboard input is customized here, since the default navigation skips too many items.
    'Items that aren't visible should be skipped.

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Masking with KeyCode drops modifiers, so Shift+Down moves like Down and Shift+Tab is
        ' handled like Tab.
        Select Case keyData And Keys.KeyCode
            Case Keys.Down : SelectedLink = Me.FindNearItemLink(True)
            Case Keys.Up : SelectedLink = Me.FindNearItemLink(False)
            Case Keys.Tab
                'If the NavBarControl is not active then force focus.
                If Not Focused Then
                    MyBase.Select()
                Else
                    Return MyBase.ProcessDialogKey(keyData)
                End If
            Case Else
                Return MyBase.ProcessDialogKey(keyData)
        End Select

        ' A link reached in a collapsed group expands that group. Down, Up and a Tab that brings
        ' the focus here then return False instead of going to the base handler.
        If SelectedLink IsNot Nothing AndAlso Not SelectedLink.Group.Expanded Then SelectedLink.Group.Expanded = True
        Return False
    End Function

    ''' <summary>
    ''' Without a group, the first group is returned going forward or the last going backward.
    ''' Otherwise the neighbour is returned, wrapping around; with three groups, forward from index
    ''' 2 gives 0 and backward from 0 gives 2. Groups are counted whether expanded or not.
    ''' </summary>
    Private Function NextGroup(ByVal group As DevExpress.XtraNavBar.NavBarGroup, ByVal forward As Boolean) As DevExpress.XtraNavBar.NavBarGroup
        If Groups.Count = 0 Then Return Nothing
        If group Is Nothing Then
            If forward Then
                Return Groups(0)
            Else
                Return Groups(Groups.Count - 1)
            End If
        Else
            If forward Then
                If Groups.IndexOf(CType(group, DevExpress.XtraNavBar.ICollectionItem)) < Groups.Count - 1 Then
                    Return Groups(Groups.IndexOf(CType(group, DevExpress.XtraNavBar.ICollectionItem)) + 1)
                Else
                    Return Groups(0)
                End If
            Else
                If Groups.IndexOf(CType(group, DevExpress.XtraNavBar.ICollectionItem)) > 0 Then
                    Return Groups(Groups.IndexOf(CType(group, DevExpress.XtraNavBar.ICollectionItem)) - 1)
                Else
                    Return Groups(Groups.Count - 1)
                End If
            End If
        End If
    End Function

    Private Function FindNearItemLink(ByVal forward As Boolean) As DevExpress.XtraNavBar.NavBarItemLink
        Dim currentLink As DevExpress.XtraNavBar.NavBarItemLink = SelectedLink
        Dim currentGroup As DevExpress.XtraNavBar.NavBarGroup
        If currentLink Is Nothing Then
            currentGroup = NextGroup(Nothing, forward)
        Else
            currentGroup = currentLink.Group
        End If
        If currentGroup Is Nothing Then Return Nothing
        Dim startGroup As DevExpress.XtraNavBar.NavBarGroup = currentGroup
        Dim i As Integer
        ' With no selection, i starts one step outside the group (-1 or Count), so the first step
        ' lands on its first or last link.
        If currentLink IsNot Nothing Then
            i = currentGroup.ItemLinks.IndexOf(CType(currentLink, DevExpress.XtraNavBar.ICollectionItem))
        Else
            If forward Then
                i = -1
            Else
                i = currentGroup.ItemLinks.Count
            End If
        End If
        Dim startFromMiddle As Boolean = False
        Do
            If forward Then
                If i < currentGroup.ItemLinks.Count - 1 Then
                    Return currentGroup.ItemLinks(i + 1)
                Else
                    currentGroup = NextGroup(currentGroup, forward)
                    ' Set once the search leaves a group partway through, so the loop goes on past
                    ' the start group to find links before the starting one. For example, with G1
                    ' holding links a and b, G2 empty and b selected, Down goes to G2, comes back
                    ' to G1 and returns a. A lone link in a lone group gives Nothing.
                    startFromMiddle = startFromMiddle OrElse i > 0
                    i = -1
                End If
            Else
                If i > 0 AndAlso currentGroup.ItemLinks.Count > 0 Then
                    Return currentGroup.ItemLinks(i - 1)
                Else
                    currentGroup = NextGroup(currentGroup, forward)
                    startFromMiddle = startFromMiddle OrElse i < currentGroup.ItemLinks.Count - 1
                    i = currentGroup.ItemLinks.Count
                End If
            End If
        Loop While Not currentGroup.Equals(startGroup) OrElse startFromMiddle
        Return Nothing
    End Function
#End Region

    Private Sub InitializeComponent()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        AllowSelectedLink = True
        TabStop = True
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)

    End Sub


End Class
