' Keeps profiles in a KeyedCollection keyed by each profile's Key and re-raises each member's
' DataChanged, NameChanged and TypeChanged events as its own. Handlers are attached when Add
' creates a profile and detached in RemoveItem, so only profiles in the collection bubble events.
' Profiles can also be looked up or tested by channel type, and CleanTypes leaves each of the
' Left, Right and Center types on at most one profile.
Option Strict On
Option Explicit On

Imports System.Collections.ObjectModel

Public NotInheritable Class ProfileCollection : Inherits KeyedCollection(Of String, Profile)

#Region "Local Events"

#Region "DataChanged"
    Friend Event DataChanged(ByVal asProfileKey As String)
#End Region

#Region "NameChanged"
    Friend Event NameChanged(ByVal asProfileKey As String)
#End Region

#Region "TypeChanged"
    Friend Event TypeChanged(ByVal asProfileKey As String)
#End Region

#End Region

#Region "Profile Events"

#Region "TypeChanged"
    Private Sub Profile_TypeChanged(ByVal asProfileKey As String)
        RaiseEvent TypeChanged(asProfileKey)
    End Sub
#End Region

#Region "DataChanged"
    Private Sub Profile_DataChanged(ByVal asProfileKey As String)
        RaiseEvent DataChanged(asProfileKey)
    End Sub
#End Region

#Region "NameChanged"
    Private Sub Profile_NameChanged(ByVal asProfileKey As String)
        RaiseEvent NameChanged(asProfileKey)
    End Sub
#End Region

#End Region

#Region "Public Methods"

#Region "Add"
    Overloads Function Add() As Profile
        ' The "D" format gives the hyphenated 36-character GUID string, used as the new profile's
        ' key.
        Return Add(Guid.NewGuid().ToString("D"))
    End Function

    Overloads Function Add(ByVal asKey As String) As Profile
        Dim loProfile As Profile
        ' A Nothing key makes the comparison Nothing, which If treats as False, so Nothing and
        ' empty strings both fall back to the profile's own GUID key.
        If asKey?.Length > 0 Then
            loProfile = New Profile(asKey)
        Else
            loProfile = New Profile()
        End If

        AddHandler loProfile.DataChanged, AddressOf Profile_DataChanged
        AddHandler loProfile.TypeChanged, AddressOf Profile_TypeChanged
        AddHandler loProfile.NameChanged, AddressOf Profile_NameChanged
        ' The base Add reads the key through GetKeyForItem; a key already in the collection makes
        ' it throw.
        Add(loProfile)

        Return loProfile
    End Function
#End Region

#Region "Contains"
    Public Overloads Function Contains(aiType As eChannelType) As Boolean
        ' True when at least one profile currently has the given channel type.
        Return Items.Any(Function(item) item.Type.GetValue = aiType)
    End Function
#End Region

#Region "ItemByType"
    Public Function ItemByType(aType As eChannelType) As Profile
        ' Take(2) is enough to tell a single match from several without scanning every match; zero
        ' or two and more matches both return Nothing.
        Dim loList = (From item In Me Where item.Type.GetValue() = aType).Take(2).ToList()
        If loList.Count = 1 Then
            ItemByType = loList(0)
        Else
            ItemByType = Nothing
        End If
    End Function
#End Region

#Region "GetKeyForItem"
    Protected Overrides Function GetKeyForItem(ByVal item As Profile) As String
        Return item.Key
    End Function
#End Region

#Region "RemoveItem"
    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        ' The profile is read before the base removal, because afterwards the index no longer
        ' refers to it.
        Dim loProf As Profile = Items(index)
        MyBase.RemoveItem(index)

        ' Detaching keeps a removed profile from raising this collection's events.
        RemoveHandler loProf.DataChanged, AddressOf Profile_DataChanged
        RemoveHandler loProf.TypeChanged, AddressOf Profile_TypeChanged
        RemoveHandler loProf.NameChanged, AddressOf Profile_NameChanged
    End Sub
#End Region

#Region "TryGetValue"
    Public Shadows Function TryGetValue(key As String, ByRef value As Profile) As Boolean
        ' Dictionary is Nothing when the base collection has not built its lookup table, for
        ' example before any item has been added, so this returns False instead of dereferencing
        ' it.
        If Dictionary Is Nothing Then
            value = Nothing
            Return False
        End If
        Return Dictionary.TryGetValue(key, value)
    End Function
#End Region

#End Region

#Region "CleanTypes"
    ''' <summary>
    ''' Walks profiles in collection order; the first profile of each type keeps it and every later
    ''' one is set to Undefined. Example: three Left profiles become Left, Undefined, Undefined.
    ''' Setting the type raises that profile's TypeChanged, which this collection re-raises.
    ''' </summary>
    Friend Sub CleanTypes()
        Dim lbTearConsolidated As Boolean
        Dim lbBurnConsolidated As Boolean
        Dim lbCountConsolidated As Boolean

        For Each loProfile In Me
            Select Case loProfile.Type.GetValue
                Case eChannelType.Left
                    If lbBurnConsolidated Then
                        loProfile.Type.SetValue(eChannelType.Undefined)
                    Else
                        lbBurnConsolidated = True
                    End If
                Case eChannelType.Right
                    If lbCountConsolidated Then
                        loProfile.Type.SetValue(eChannelType.Undefined)
                    Else
                        lbCountConsolidated = True
                    End If
                Case eChannelType.Center
                    If lbTearConsolidated Then
                        loProfile.Type.SetValue(eChannelType.Undefined)
                    Else
                        lbTearConsolidated = True
                    End If
            End Select
        Next
    End Sub
#End Region

End Class
