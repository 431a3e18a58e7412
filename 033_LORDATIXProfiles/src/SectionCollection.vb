' Holds the profile's sections by string key, adds sections under fresh GUID keys, finds the Full
' section, orders sections by start index and checks locations against Ignore sections.
Imports LORDATIX.Collections
Imports LORDATIX.Common.CTG
Imports LORDATIX.Common.LORDATIXError

''' <summary>
''' Gets a strongly typed collection of <see cref="Section">sections</see> 
''' </summary>
''' <remarks>A section are derived from the control points defined in the profile</remarks>
Public NotInheritable Class SectionCollection
    Inherits ObservableKeyedCollection(Of String, Section)

#Region " Collection accessors "
    Public Overloads Function Add(ByVal asName As String) As Section
        Dim loItem As New Section
        With loItem
            ' A new GUID on each call gives sections with duplicate names distinct keys.
            .Key = Guid.NewGuid.ToString("D")
            .Name = asName
        End With
        MyBase.Add(loItem)

        Return loItem
    End Function

    Public ReadOnly Property TotalSectionKey As String
        Get
            ' The first Full section's key wins; an empty string comes back when there is none.
            For Each item As Section In Me.Items
                If item.Type.GetValue = eSectionType.Full Then
                    Return item.Key
                End If
            Next

            Return ""
        End Get
    End Property

    Public ReadOnly Property TotalSection As Section
        Get
            ' Nothing comes back when no section is of type Full.
            Return Me.Items.FirstOrDefault(Function(item) item.Type.GetValue = eSectionType.Full)
        End Get
    End Property

    Sub Sort()
        ' Sorts the underlying list in place by StartIndex; sections with equal indexes may change
        ' order.
        CType(Me.Items, List(Of Section)).Sort(Function(x, y) x.StartIndex.CompareTo(y.StartIndex))
    End Sub

    Function IsLocationInExclusion(ByVal aLocation As Double) As Boolean
        ' False when no Ignore section contains the location, including when there are no Ignore
        ' sections.
        Return Me.Where(Function(item) item.Type.GetValue = eSectionType.Ignore).Any(Function(item) item.Contains(aLocation))
    End Function

#End Region

End Class
