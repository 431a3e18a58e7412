Imports System.Collections.ObjectModel
Imports System.Xml
Imports LORDATIX.Profiles

''' <summary>
''' Items are keyed by SelectedProfile.Key. The two-key members build that key as file &amp; "."
''' &amp; profile, so "A" and "B" give "A.B".
''' </summary>
Public NotInheritable Class SelectedProfileCollection
    Inherits KeyedCollection(Of String, SelectedProfile)

#Region "ItemRemoved"

    ''' <summary>
    ''' Occurs when the item is removed from the SelectedProfileCollection
    ''' </summary>
    Friend Shadows Event ItemRemoved(ByVal asKey As String)

#End Region

#Region "FilterValueChanged"

    ''' <summary>
    ''' Raised only through OnFilterValueChanged. aiID is passed on unchanged.
    ''' </summary>
    Public Event FilterValueChanged(ByVal aiID As Integer)
    Friend Sub OnFilterValueChanged(ByVal aiID As Integer)

        RaiseEvent FilterValueChanged(aiID)

    End Sub
#End Region

#Region "Units"

    ''' <summary>
    ''' A setting to retain the units defined by the last units change on the project.
    ''' </summary>
    ''' <remarks>
    ''' Make sure units sync up when first profile is added. But not just when first profile is added
    ''' </remarks>
    ''' <value>
    ''' mnMetric property can be TRUE for Metric, and False for US units. 
    ''' </value>
    Private Property mnMetric As Boolean

#End Region

#Region "New"

    ''' <summary>
    ''' abMetric seeds the unit setting that Add(file, profile) applies to new profiles.
    ''' </summary>
    Friend Sub New(ByVal abMetric As Boolean)
        mnMetric = abMetric
    End Sub

#End Region

#Region "Read"

    Friend Sub Read(ByVal aoNode As XmlNode, ByVal aoFiles As IReadOnlyDictionary(Of String, File))

        ' The loaded selections replace the current ones. Clear goes through ClearItems, not
        ' RemoveItem, so ItemRemoved is not raised here.
        Clear()

        For Each loSelectionNode As XmlNode In aoNode.SelectNodes("SelectedProfile")

            Dim loSelection As New SelectedProfile(loSelectionNode)

            Dim loFile As File

            ' Selections whose file is not in aoFiles are dropped.
            If aoFiles.TryGetValue(loSelection.FileKey.GetValue, loFile) Then

                ' A section the file no longer has falls back to the file's default section.
                If Not loFile.Sections.Contains(loSelection.SectionKey.GetValue) Then
                    loSelection.SectionKey.SetValue(loFile.DefaultSectionKey.GetValue)
                End If

                'Add to selected files but do not add duplicates.  
                'eg.  For bridge joint envelope file, the prev/next file be duplicates.
                '     If they were shifted to the prev/next reference line.

                If Not Contains(loSelection.Key) Then
                    ' When keys repeat, the first one read wins and later ones are skipped.
                    Add(loSelection)
                    'Attach an OnItemRemoved event for this collection.
                    loSelection.OnAdded(Me)
                End If

            End If

        Next

    End Sub
#End Region

#Region "Add"

    ''' <summary>
    ''' Add a selected profile from File and set the SectionKey to the first Selected profile with the same file key.
    ''' </summary>
    ''' <param name="asFileKey"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' There will always be a selected reference profile. Therefore, there will always be a section. The default section is 
    ''' the same as the selected reference profiles' section key.
    ''' </remarks>
    Friend Overloads Function Add(ByVal asFileKey As String) As SelectedProfile

        ' The argument is used directly as the item key.
        If Contains(asFileKey) Then
            Return Me.Item(asFileKey)
        Else

            Dim loSelectedProfile As SelectedProfile = New SelectedProfile(asFileKey)

            ' A new profile shares the section of the first selection from the same file. With no
            ' such selection, it keeps its constructed section.
            For Each loItem As SelectedProfile In Me
                If loItem.FileKey.GetValue = asFileKey Then
                    loSelectedProfile.SectionKey.SetValue(loItem.SectionKey.GetValue)
                    Exit For
                End If
            Next loItem

            'Attach an OnItemRemoved event for this collection.
            loSelectedProfile.OnAdded(Me)

            MyBase.Add(loSelectedProfile)
            Return MyBase.Item(loSelectedProfile.Key)
        End If

    End Function

    ''' <summary>
    ''' Add a selected profile from File and set the SectionKey to the first Selected profile with the same file key.
    ''' </summary>
    ''' <param name="asFileKey">The key of the file to add the profile</param>
    ''' <param name="asProfileKey">The key of the profile to add</param>
    ''' <returns>The added profile</returns>
    ''' <remarks>
    ''' There will always be a selected reference profile. Therefore, there will always be a section. The default section is 
    ''' the same as the selected reference profiles' section key.
    '''  * Analyses that refer to the Selected Profile's section key will 
    ''' throw errors if the section key is not populated.
    ''' </remarks>
    Friend Overloads Function Add(ByVal asFileKey As String, ByVal asProfileKey As String) As SelectedProfile

        If Contains(asFileKey, asProfileKey) Then
            Return MyBase.Item(asFileKey & "." & asProfileKey)
        Else
            Dim loSelectedProfile As SelectedProfile = New SelectedProfile(asFileKey, asProfileKey)
            ' New profiles take the last unit setting, so they match profiles already converted by
            ' SetUnitSystem.
            loSelectedProfile.WavelengthFilterInputs.SetUnits(mnMetric)

            For Each loItem As SelectedProfile In Me
                If loItem.FileKey.GetValue = asFileKey Then
                    loSelectedProfile.SectionKey.SetValue(loItem.SectionKey.GetValue)
                    Exit For
                End If
            Next loItem

            'Attach an OnItemRemoved event for this collection.
            loSelectedProfile.OnAdded(Me)

            MyBase.Add(loSelectedProfile)
            Return MyBase.Item(loSelectedProfile.Key)
        End If

    End Function

#End Region

#Region "Contains"

    Public Overloads Function Contains(ByVal asFileKey As String, ByVal asProfileKey As String) As Boolean

        Return MyBase.Contains(asFileKey & "." & asProfileKey)

    End Function

    ''' <summary>
    ''' This is a linear scan over every selection, including reference profiles.
    ''' </summary>
    Public Overloads Function ContainsFile(ByVal asFileKey As String) As Boolean

        For Each loItem As SelectedProfile In Me
            If loItem.FileKey.GetValue = asFileKey Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Returns False for an empty collection.
    ''' </summary>
    Public Function HasMappableData(ByVal aoFiles As FileCollection) As Boolean

        For Each loSelected As SelectedProfile In Me

            Dim loFile As File = aoFiles.Item(loSelected.FileKey.GetValue)
            If loFile.HasMappableData Then
                Return True
            End If

        Next
            Return False

    End Function

    ''' <summary>
    ''' If no file has route coordinates, the function ends without Return and gives False, the
    ''' Boolean default.
    ''' </summary>
    Public Function HasRoutes(ByVal aoFiles As FileCollection) As Boolean

        For Each loSelected As SelectedProfile In Me

            Dim loFile As File = aoFiles.Item(loSelected.FileKey.GetValue)

            If loFile.RouteCoordinateX.Length <> 0 Then
                Return True
            End If

        Next

    End Function


#End Region

#Region "Items"

    Default Public Overloads ReadOnly Property Item(ByVal asFileKey As String, ByVal asProfileKey As String) As SelectedProfile
        Get
            Return MyBase.Item(asFileKey & "." & asProfileKey)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first match, which may be a reference profile. Returns Nothing when no run
    ''' number matches.
    ''' </summary>
    Public ReadOnly Property ItemByRunNumber(ByVal aiValue As Integer) As SelectedProfile
        Get

            For Each loItem As SelectedProfile In Me
                If loItem.RunNumber.GetValue = aiValue Then

                    Return loItem
                End If

            Next

        End Get
    End Property

    ''' <summary>
    ''' Returns the first reference profile, or Nothing if none is marked.
    ''' </summary>
    Public ReadOnly Property BasisSelection() As SelectedProfile
        Get
            For Each loItem As SelectedProfile In Me
                If loItem.IsReference.GetValue Then
                    Return loItem
                End If
            Next
        End Get
    End Property


#End Region

#Region "FileKeys"

    ''' <summary>
    ''' The list is filled when the property is read, so later changes to the collection do not
    ''' alter the result.
    ''' </summary>
    Public ReadOnly Property FileKeys As IEnumerable(Of String)
        Get

            Dim loList As New Generic.List(Of String)

            For Each loSelected As SelectedProfile In Me

                loList.Add(loSelected.FileKey.GetValue)

            Next

            Return loList.Distinct


        End Get
    End Property

#End Region

#Region "Remove"

    Public Overloads Sub Remove(asFileKey As String, asProfileKey As String)
        Remove(asFileKey & "." & asProfileKey)

    End Sub

    Public Sub RemoveByFile(asFileKey As String)
        ' Iterating backward keeps the indices still to be visited valid as items are removed.
        For liIndex As Integer = Me.Count - 1 To 0 Step -1
            If Me(liIndex).FileKey.GetValue = asFileKey Then
                Remove(Me(liIndex).Key)
            End If
        Next
    End Sub


    Protected Overrides Sub RemoveItem(index As Integer)

        ' The key is read before removal because the index no longer refers to this item
        ' afterward.
        Dim loOldKey As String = Me(index).Key

        MyBase.RemoveItem(index)
        ' Raised after removal, so handlers see the collection without the item. Remove(key) and
        ' RemoveAt both pass through here.
        RaiseEvent ItemRemoved(loOldKey)

    End Sub

    ''' <summary>
    ''' The key must not change while the item is in the collection, or key lookups stop finding it.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As SelectedProfile) As String
        Return item.Key
    End Function

#End Region

#Region "RunNumbers"

    ''' <summary>
    ''' Gets the sorted run numbers of the selected profiles that are not reference profiles.
    ''' </summary>
    Friend Function RunNumbers() As Integer()
        ' Profiles without a run number add 0, and run numbers that repeat are kept as they are.
        Dim laRuns As New List(Of Integer)

        For Each loSelection As SelectedProfile In Me
            If Not loSelection.IsReference.GetValue Then
                laRuns.Add(loSelection.RunNumber.GetValue)
            End If
        Next

        laRuns.Sort()
        Return laRuns.ToArray

    End Function

#End Region

#Region "Save"

    Friend Sub Save(ByVal aoNode As XmlNode)

        ' This requires an existing SelectedProfiles child, since SelectSingleNode returns Nothing
        ' when none exists.
        Dim loXmlNode As XmlNode = aoNode.SelectSingleNode("SelectedProfiles")

        For Each loItem As SelectedProfile In Me
            loItem.Save(loXmlNode)
        Next

    End Sub

    Public Sub Save(ByVal aoWriter As XmlWriter)

        ' The element is written even when the collection is empty.
        aoWriter.WriteStartElement("SelectedProfiles")

        For Each loSelectedProfile As SelectedProfile In Me
            loSelectedProfile.Save(aoWriter)
        Next

        aoWriter.WriteEndElement()

    End Sub
#End Region

#Region "Get SectionKey"

    ''' <summary>
    ''' Returns the section of the first selection from that file. Returns Nothing if the file is
    ''' not selected.
    ''' </summary>
    Public Function GetSectionKey(ByVal asFileKey As String) As String
        For Each loItem As SelectedProfile In Me
            If loItem.FileKey.GetValue = asFileKey Then
                Return loItem.SectionKey.GetValue
            End If
        Next
    End Function


#End Region

#Region "SetRunNumbers"
    Public Sub SetRunNumbers()

        ' Only run numbers 1 to 10 are handed out. Profiles past the tenth without a number keep
        ' 0.
        For liRunNumber As Integer = 1 To 10

            Dim lnRunNumberTaken As Boolean = False

            'Look for existing RunNumber
            For Each loItem As SelectedProfile In Me
                If Not loItem.IsReference.GetValue AndAlso loItem.RunNumber.GetValue = liRunNumber Then
                    lnRunNumberTaken = True
                    Exit For
                End If
            Next

            'If existing RunNumber not found then assign to first
            'profile without a RunNumber.
            If Not lnRunNumberTaken Then


                ' Each free number goes to the first non-reference profile still at 0. Example:
                ' runs 0, 2, 0 become 1, 2, 3.
                For Each loItem As SelectedProfile In Me
                    If Not loItem.IsReference.GetValue Then
                        If loItem.RunNumber.GetValue = 0 Then

                            loItem.RunNumber.SetValue(liRunNumber)
                            lnRunNumberTaken = True
                            Exit For
                        End If
                    End If
                Next

            End If

        Next

    End Sub
#End Region

#Region "SetUnitSystem"
    Public Sub SetUnitSystem(ByVal abMetric As Boolean)

        ' Existing profiles are converted first. The stored setting then covers profiles added
        ' later.
        For Each loItem As SelectedProfile In Me
            loItem.WavelengthFilterInputs.SetUnits(abMetric)
        Next

        'Save setting for added profiles
        mnMetric = abMetric

    End Sub

#End Region

#Region "Create Sorted Collection"

    Friend Sub Sort(aoFiles As IReadOnlyDictionary(Of String, File))

        ' The backing list is sorted in place. The key dictionary maps keys to items, not to
        ' positions, so lookups stay valid. List.Sort does not keep the order of equal items.
        DirectCast(Items, List(Of SelectedProfile)).Sort(New ProfileComparer(aoFiles))

    End Sub


#End Region

End Class
