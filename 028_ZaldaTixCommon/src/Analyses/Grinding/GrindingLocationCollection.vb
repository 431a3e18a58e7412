' Keeps grinding locations keyed by each location's Key string, with helpers to create, deep-copy
' and serialize them. As a KeyedCollection, it rejects a second item whose key is already present.
Imports System
Imports System.IO
Imports System.Text
Imports System.Xml
Imports ZaldaTix.Common.Analyses.FaultLocations
Imports ZaldaTix.Common.Analyses.Grinding
Imports LORDATIX.Properties

Namespace Analyses.Grinding

    Public NotInheritable Class GrindingLocationCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, GrindingLocation)

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' The new location's key is a fresh GUID from its constructor, so adding it does not
        ''' collide.
        ''' </summary>
        Friend Overloads Function Add() As GrindingLocation
            Dim oItem As New GrindingLocation
            MyBase.Add(oItem)
            Return oItem
        End Function

        ''' <summary>
        ''' Copies each location into the target and keeps each key, so the target must not already
        ''' hold those keys or Add throws.
        ''' </summary>
        Friend Sub Clone(ByVal aoGrindingLocationCollection As GrindingLocationCollection)
            For Each oGrindingLocation As GrindingLocation In Me
                Dim oCloneLocation As New GrindingLocation
                oCloneLocation.Read(oGrindingLocation, True)
                aoGrindingLocationCollection.Add(oCloneLocation)
            Next
        End Sub

        ''' <summary>
        ''' Replaces all existing content of aoNode with one Location element per item, and always
        ''' returns True.
        ''' </summary>
        Friend Function Save(ByVal aoNode As XmlNode) As Boolean
            Dim oSB As New StringBuilder
            Dim oWriter As XmlWriter = XmlWriter.Create(oSB, Globals.CreateXMLWriterSettings(True))
            For Each oLocation As GrindingLocation In Me
                oLocation.Write(oWriter)
            Next
            oWriter.Close()
            aoNode.InnerXml = oSB.ToString()
            Return True
        End Function

#End Region

#Region " Protected Methods "

        ''' <summary>
        ''' KeyedCollection records this key when an item is added, so changing a location's Key
        ''' while it is in the collection leaves lookups using the old key.
        ''' </summary>
        Protected Overrides Function getKeyForItem(ByVal aoItem As GrindingLocation) As String
            Return aoItem.Key
        End Function

#End Region

    End Class

End Namespace
