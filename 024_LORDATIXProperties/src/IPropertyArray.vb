Imports System.IO
Imports System.IO.MemoryMappedFiles

Public MustInherit Class IPropertyArray
	Inherits IProperty
	Implements IDisposable

#Region "  Members"

	Private miLength As Integer
	Private miElementByteSize As Integer
    Private moFile As MemoryMappedFile
	Protected moAccessor As MemoryMappedViewAccessor
	Protected msDiskMapPath As String
	Private msFile As String = ""
	Private disposedValue As Boolean
	Private _IsMapped As Boolean

#End Region

#Region "  Properties"
	Public Property ElementByteSize() As Integer
		Get
			Return miElementByteSize
		End Get
		Protected Set(aiByteSize As Integer)
			miElementByteSize = aiByteSize
		End Set
	End Property

	Public Property Length() As Integer
		Get
			Return miLength
		End Get
		Protected Set
			miLength = Value
		End Set
	End Property

	Public ReadOnly Property UpperBound() As Integer
		Get
			Return miLength - 1
		End Get
	End Property

	Protected Property IsMapped() As Boolean
		Get
			Return _IsMapped
		End Get
		Set(value As Boolean)
			_IsMapped = value
		End Set
	End Property

#End Region

#Region "  Methods"

	''' <summary>
	''' Disposes the accessor before the file. Both fields are set to Nothing, so a repeated call
	''' does nothing.
	''' </summary>
	Protected Sub RemoveMapping()
		'This shouldn't be necessary, but in some cases, if the .FreeHGlobal for the MM Accessor doesn't register it prevents the .FreeHGlobal for the MM File from releasing.
		If Not moAccessor Is Nothing Then
			moAccessor.Dispose()
			moAccessor = Nothing
		End If
		If Not moFile Is Nothing Then
			moFile.Dispose()
			moFile = Nothing
		End If
	End Sub

    ''' <summary>
    ''' liByteSize is aiSize * ElementByteSize, e.g. 100 elements of 8 bytes give 800 bytes. The old
    ''' mapping is released first so the file can be truncated or reopened.
    ''' </summary>
    Protected Sub ResizeMapping(ByVal aiSize As Integer, abPreserve As Boolean)
        Dim liByteSize As Integer = aiSize * ElementByteSize
        RemoveMapping()
        ' Zero length leaves no mapping. The temp file, if one exists, is emptied but kept, so its
        ' name is reused by the next resize.
        If aiSize = 0 Then
            If Not String.IsNullOrEmpty(msFile) Then _
           File.WriteAllBytes(msFile, Array.Empty(Of Byte))
        Else
            ' The temp file name is created once and kept for all later resizes.
            If String.IsNullOrEmpty(msFile) Then _
                msFile = Utility.GetTempFileName(msDiskMapPath)

            If abPreserve Then
                ' Growing past the file's size passes the new capacity, which extends the file. Otherwise
                ' the file is mapped at its current size, and the view covers only the first liByteSize bytes.
                If (liByteSize > New FileInfo(msFile).Length) Then
                    moFile = MemoryMappedFile.CreateFromFile(msFile, FileMode.Open, Path.GetFileNameWithoutExtension(msFile), liByteSize)
                Else
                    moFile = MemoryMappedFile.CreateFromFile(msFile, FileMode.Open, Path.GetFileNameWithoutExtension(msFile))
                End If
            Else
                ' Without preserve the file is recreated at the new size, so earlier contents are
                ' discarded.
                moFile = MemoryMappedFile.CreateFromFile(msFile, FileMode.Create, Path.GetFileNameWithoutExtension(msFile), liByteSize)
            End If
            moAccessor = moFile.CreateViewAccessor(0, liByteSize)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the view stream cannot be created, for example when there is no current
    ''' mapping.
    ''' </summary>
    Protected Function CreateMMViewStream() As MemoryMappedViewStream
        Dim loStream As MemoryMappedViewStream = Nothing
        Try
            loStream = moFile.CreateViewStream(0, moAccessor.Capacity)
        Catch loEx As Exception

        End Try
        Return loStream
    End Function

    ''' <summary>
    ''' Copies aiLength from aoStream to the start of the mapped view. Returns False if no stream
    ''' could be opened or the copy throws.
    ''' </summary>
    Protected Function WriteToMemoryMappedFile(aoStream As Stream, aiLength As Integer) As Boolean
        Dim loMMVStream As MemoryMappedViewStream = CreateMMViewStream()
        If loMMVStream IsNot Nothing Then
            Try
                Utility.StreamCopy(aoStream, loMMVStream, aiLength)
                Return True
            Catch loEx As Exception

            Finally
                loMMVStream.Dispose()
            End Try
        End If
    End Function

    ' IDisposable
    Protected Overridable Sub Dispose(Disposing As Boolean)
        ' The temp file is deleted only for mapped instances, and only after the mapping is
        ' released.
        If Not Me.disposedValue Then
            If Me.IsMapped Then
                RemoveMapping()

                If File.Exists(msFile) Then File.Delete(msFile)
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Best practice is for programmers to call dispose, not rely on the
        ' garbage collector to be called in a timely fashion.
        Me.Dispose(True)
        ' Prevent finalization code from executing.
        System.GC.SuppressFinalize(Me)
    End Sub

	''' <summary>
	''' COPIES values to the base array.  This method is for supplying type specific code.
	''' </summary>
	''' <typeparam name="T">Undefined type to be specified based on the actual array used.</typeparam>
	''' <param name="aoExistingValues">This is the array copied to.
	''' The class should specify this.</param>
	''' <param name="aoNewValues">The values to add at the end of the base array.</param>
	Protected Sub Add(Of t As Structure)(ByRef aoExistingValues() As t, aoNewValues() As t)
		' The old length is captured before Resize because the new values are written starting at
		' that element.
		Dim liCount As Integer = Me.Length
		If aoNewValues.Length > 0 Then
			If Not Me.Resize(Me.Length + aoNewValues.Length, True) Then Exit Sub
            If Me.IsMapped Then
                ' The offset is in bytes, e.g. 10 existing 8-byte elements put the first new value
                ' at byte 80.
                moAccessor.WriteArray(liCount * Me.ElementByteSize, aoNewValues, 0, aoNewValues.Length)
            Else
                aoNewValues.CopyTo(aoExistingValues, liCount)
            End If
            Me.OnArrayValueChanged(-1)
		End If
	End Sub

	''' <summary>
	''' RESIZES the base array.  This method is for supplying type specific code.
	''' </summary>
	''' <typeparam name="T">Undefined type to be specified based on the actual array used.</typeparam>
	''' <param name="aoValues">This is the array resized.  
	''' The class should specify this.</param>
	Protected Function Resize(Of T)(ByRef aoValues() As T, aiLength As Integer, abPreserve As Boolean) As Boolean
		' Any exception is swallowed and False is returned, with Length left unchanged. No change
		' event is raised here.
		Try
			If Me.IsMapped Then
				Me.ResizeMapping(aiLength, abPreserve)
			Else
				If abPreserve Then
					' An aiLength of 0 gives a bound of -1, which is an empty array.
					ReDim Preserve aoValues(aiLength - 1)
				Else
					aoValues = New T(aiLength - 1) {}
				End If
			End If
			Me.Length = aiLength
			Return True
		Catch loEx As Exception
        End Try
    End Function

    ''' <summary>
    ''' SETS the values to the base array.  This method is for supplying type specific code.
    ''' </summary>
    ''' <typeparam name="T">Undefined type to be specified based on the actual array used.</typeparam>
    ''' <param name="aoValues">This is the array to set.  
    ''' The class should specify this.</param>
    ''' <param name="aoNewValues">The new values.</param>
    ''' <param name="aiTargetIndex">The starting location of where to set the values.</param>
    Protected Sub SetValues(Of T As Structure)(aoValues() As T, aoNewValues() As T, aiTargetIndex As Integer)
        If aoNewValues.Length = 0 Then Exit Sub
        ' Empty input returns before this check. Writes that would run past Length throw, e.g.
        ' Length 10, index 8 and 3 values.
        If aoNewValues.Length + aiTargetIndex > Me.Length Then Throw New ArgumentOutOfRangeException("aiTargetIndex")
        If Me.IsMapped Then
            moAccessor.WriteArray(aiTargetIndex * Me.ElementByteSize, aoNewValues, 0, aoNewValues.Length)
        Else
            aoNewValues.CopyTo(aoValues, aiTargetIndex)
        End If
        Me.OnArrayValueChanged(-1)
    End Sub

#End Region

#Region "  Overrides"
    Public MustOverride Sub Sort(ByVal aiSortedIndexes() As Integer)
    Public MustOverride Function Resize(aiLength As Integer, abPreserve As Boolean) As Boolean

#End Region

End Class
