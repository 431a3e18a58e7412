' Represents a byte-array property. Every constructor chains to the three-argument one, with an ID
' of 0 and empty name and path as defaults. That constructor sets the type to DTByteArray with one
' byte per element.
Imports System.Runtime.CompilerServices

Namespace Properties
    Public Class TGByteArray2
        Inherits IPropertyArray3(Of Byte)

        Public Sub New()
            Me.New(0, "", "")
        End Sub

        Public Sub New(ByVal aiID As Integer)
            Me.New(aiID, "", "")
        End Sub

        Public Sub New(ByVal asDiskMapPath As String)
            Me.New(0, "", asDiskMapPath)
        End Sub

        Public Sub New(ByVal aiID As Integer, ByVal asName As String)
            Me.New(aiID, asName, "")
        End Sub

        Public Sub New(ByVal aiID As Integer, ByVal asName As String, ByVal asDiskMapPath As String)
            Me.ID = aiID
            Me.Name = asName
            Me.DataType = eDataType.DTByteArray
            Me.ElementByteSize = 1
            Me.IsArray = True
            ' An empty path keeps the data in memory and removes the object from finalization. Any
            ' other path turns on memory mapping with that DiskMapPath.
            If (String.IsNullOrEmpty(asDiskMapPath)) Then
                GC.SuppressFinalize(Me)
            Else
                Me.IsMapped = True
                Me.DiskMapPath = asDiskMapPath
            End If

            Me.moReady.Push(True)
        End Sub

    End Class

End Namespace
