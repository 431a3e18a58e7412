''' <summary>
''' Represents a collection of strings.
''' </summary>
Public NotInheritable Class TGStringArray
    Inherits IPropertyArray
    Implements IEnumerable(Of String)

    ''' <summary>
    ''' Starts as an empty array; every method that changes it keeps Length equal to its element
    ''' count.
    ''' </summary>
    Private msValues() As String = Array.Empty(Of String) 'The elements of this array

    ''' <summary>
    ''' Creates a new instance of this class.
    ''' </summary>
    Public Sub New(ByVal aiID As Integer, ByVal asName As String)
        Me.ID = aiID
        Me.Name = asName
        Me.IsArray = True
        Me.DataType = eDataType.DTStringArray
        Me.HasUnits = False
        moReady.Push(True)
    End Sub

    ''' <summary>
    ''' Adds an element to the end of the array.
    ''' </summary>
    ''' <param name="Value">The string to add</param>
    Public Sub Add(ByVal Value As String)
        ' Grows by one element per call, so n calls copy the array n times. The new string
        ' goes at the old Length before Length is incremented, e.g. Length 3 grows to 4
        ' elements and writes index 3.
        ReDim Preserve msValues(Length)
        msValues(Length) = Value
        Length += 1
        OnArrayValueChanged(-1)
    End Sub

    ''' <summary>
    ''' Returns the string at the Index location of the array.
    ''' </summary>
    Public Overloads Function GetValue(ByVal Index As Integer) As String
        Return msValues(Index)
    End Function

    ''' <summary>
    ''' Returns all of the values of the array
    ''' </summary>
    Public Overloads Function GetValues() As String()
        ' Returns the internal array itself; changes made through it raise no change
        ' notification.
        Return msValues
    End Function

    ''' <summary>
    ''' Returns the index of a string in the array
    ''' </summary>
    Public Function IndexOf(ByVal Value As String) As Integer
        If msValues Is Nothing Then Return -1
        Return Array.IndexOf(msValues, Value)
    End Function

    ''' <summary>
    ''' Removes an item from the array.
    ''' </summary>
    Public Sub Remove(ByVal Value As String)
        Dim liItems As New List(Of String)(msValues)
        ' Only the first matching string is removed, using default string equality.
        If liItems.Remove(Value) = True Then
            msValues = liItems.ToArray
            Length -= 1
            OnArrayValueChanged(-1)
        End If
    End Sub

    ''' <summary>
    ''' Resizes the array.
    ''' </summary>
    ''' <param name="aiLength">The new length.</param>
    ''' <param name="abPreserve">If True the current contents of the array are not lost: 
    ''' only default values are placed in additional elements.
    ''' </param>
    Public Overrides Function Resize(ByVal aiLength As Integer,
                     ByVal abPreserve As Boolean) As Boolean
        Try
            ' Mapped storage is not supported here; the exception is caught and the function
            ' returns False.
            If Me.IsMapped Then Throw New NotSupportedException
            If abPreserve Then
                ' A length of 0 gives ReDim(-1), which is an empty array.
                ReDim Preserve msValues(aiLength - 1)
            Else
                ReDim msValues(aiLength - 1)
            End If
            Length = aiLength
            Return True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Sets the value of an element of the array.
    ''' </summary>
    ''' <param name="Value">The new string</param>
    ''' <param name="Index">The index of the string to set.</param>
    Public Sub SetValue(ByVal Value As String, ByVal Index As Integer)
        msValues(Index) = Value
        OnArrayValueChanged(Index)
    End Sub

    ''' <summary>
    ''' Sets the values of the array.
    ''' </summary>
    Public Overloads Sub SetValues(ByVal Values() As String)
        ' Length is set first because UpperBound in the ReDim derives from it. The values are
        ' copied, so later changes to the caller's array do not reach this one.
        Length = Values.Length
        ReDim msValues(UpperBound)
        Values.CopyTo(msValues, 0)
        OnArrayValueChanged(-1)
    End Sub

    ''' <summary>
    ''' Returns an element of the array as a string
    ''' </summary>
    ''' <param name="Index">The index of the string to return.</param>
    Public Overloads Function ToString(ByVal Index As Integer) As String
        Return If(msValues(Index), String.Empty)
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of String) _
      Implements System.Collections.Generic.IEnumerable(Of String).GetEnumerator
        Return CType(msValues, IEnumerable(Of String)).GetEnumerator
    End Function

    Private Function GetEnumeratorNonGeneric() As System.Collections.IEnumerator _
      Implements System.Collections.IEnumerable.GetEnumerator
        Return msValues.GetEnumerator
    End Function

    Public Overrides Sub Sort(aiSortedIndexes() As Integer)
        ' Reordering by index is not supported for string arrays.
        Throw New NotSupportedException
    End Sub

End Class
