' Stores an array of value-type elements either in the managed array moValues or in a temporary
' memory-mapped file, chosen by IsMapped. Add and Resize branch on that flag. In mapped mode,
' ResizeMapping tears down and rebuilds the file mapping at each new size, and the accessor serves
' as the element store. The stream helpers reuse the current mapping, so a mapping must exist
' before they are called. When the object is disposed in mapped mode, the backing file is deleted.
Imports System.IO.MemoryMappedFiles
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.Reflection.Emit

Namespace Properties
	Partial Public MustInherit Class IPropertyArray2(Of T As Structure)
		Inherits IProperty
		Implements IDisposable

		Private miLength As Integer
		Private miElementByteSize As Integer

		''' <summary>
		''' Backing file mapping and its accessor; both stay Nothing while the array is in memory or
		''' has zero length.
		''' </summary>
		Private moFile As MemoryMappedFile
		Protected moAccessor As MemoryMappedViewAccessor
		Protected msDiskMapPath As String
		''' <summary>
		''' Temporary file path; it is created on the first non-empty resize and reused for every
		''' later resize.
		''' </summary>
		Private msFile As String = ""

		Private disposedValue As Boolean ' To detect redundant calls
		Protected moValues() As T

		Public Property ElementByteSize As Integer
			Get
				Return miElementByteSize
			End Get
			Protected Set(value As Integer)
				miElementByteSize = value
			End Set
		End Property
		Public Property Length As Integer
			Get
				Return miLength
			End Get
			Protected Set(value As Integer)
				miLength = value
			End Set
		End Property
		Public ReadOnly Property UpperBound As Integer
			Get
				Return miLength - 1
			End Get
		End Property
		Protected Property IsMapped As Boolean
		Protected Sub RemoveMapping()
			If moAccessor IsNot Nothing Then
				moAccessor.Dispose()
				moAccessor = Nothing
			End If

			If moFile IsNot Nothing Then
				moFile.Dispose()
				moFile = Nothing
			End If
		End Sub
		''' <summary>
		''' Every call rebuilds the mapping. With abPreserve, the existing file is reopened and only
		''' grown, never shrunk, so old bytes keep their offsets. Without it, FileMode.Create
		''' truncates the file, which drops the old contents. The accessor always spans exactly
		''' aiSize * ElementByteSize bytes.
		''' </summary>
		Protected Sub ResizeMapping(aiSize As Integer, abPreserve As Boolean)
			Dim liBytesize As Integer = aiSize * Me.ElementByteSize

			Call Me.RemoveMapping()
			' A zero size truncates the file and leaves no accessor, so mapped reads and writes
			' need a later non-zero resize.
			If aiSize = 0 Then
				If Not String.IsNullOrEmpty(msFile) Then File.WriteAllBytes(msFile, New Byte() {})
			Else
				If String.IsNullOrEmpty(msFile) Then msFile = Utility.GetTempFileName(msDiskMapPath)
				If abPreserve Then
					' A capacity is passed only when growing; reopening without one maps the file
					' at its current length.
					If liBytesize > New FileInfo(msFile).Length Then
						moFile = MemoryMappedFile.CreateFromFile(msFile, FileMode.Open, IO.Path.GetFileNameWithoutExtension(msFile), liBytesize)
					Else
						moFile = MemoryMappedFile.CreateFromFile(msFile, FileMode.Open, IO.Path.GetFileNameWithoutExtension(msFile))
					End If
				Else
					moFile = MemoryMappedFile.CreateFromFile(msFile, FileMode.Create, IO.Path.GetFileNameWithoutExtension(msFile), liBytesize)
				End If
				moAccessor = moFile.CreateViewAccessor(0, liBytesize)
			End If
		End Sub
		''' <summary>
		''' Returns Nothing if there is no mapping or the view cannot be created, because the
		''' exception is swallowed.
		''' </summary>
		Protected Function CreateMMViewStream() As MemoryMappedViewStream
			Try
				Return moFile.CreateViewStream(0, moAccessor.Capacity)
			Catch ex As Exception
			End Try
		End Function
		''' <summary>
		''' Copies aiLength from the stream into the start of the mapping. Returns True only on
		''' success; a missing view or a failed copy leaves the default False.
		''' </summary>
		Protected Function WriteToMemoryMappedFile(aoStream As Stream, aiLength As Integer) As Boolean
			Dim loWriter As MemoryMappedViewStream = Me.CreateMMViewStream()
			If loWriter IsNot Nothing Then
				Try
					Utility.StreamCopy(aoStream, loWriter, aiLength)
					Return True
				Catch ex As Exception
					Trace.WriteLine(ex.ToString)
				Finally
					loWriter.Dispose()
				End Try
			End If
		End Function

#Region " IDisposable Support "
		Protected Overridable Sub Dispose(disposing As Boolean)
			If Not Me.disposedValue Then
				If Me.IsMapped Then
					Call RemoveMapping()
					If File.Exists(Me.msFile) Then File.Delete(Me.msFile)
				End If
			End If
			Me.disposedValue = True
		End Sub
		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region
		''' <summary>
		''' Appends after the current last element. For example, with Length 10 and ElementByteSize
		''' 8, adding 3 values resizes to 13 elements (104 bytes) and writes at byte offset 80.
		''' </summary>
		Public Sub Add(aoNewValues() As T)
			If aoNewValues.Length > 0 Then
				Dim liStartHere As Integer = Me.Length

				' Preserve keeps existing elements; if the resize fails, nothing is written and no
				' change is raised.
				If Not Me.Resize(Me.Length + aoNewValues.Length, True) Then Exit Sub
				If Me.IsMapped Then
					Me.moAccessor.WriteArray(liStartHere * Me.ElementByteSize, aoNewValues, 0, UBound(aoNewValues) + 1)
				Else
					aoNewValues.CopyTo(moValues, liStartHere)
				End If

				Me.OnArrayValueChanged(-1)
			End If
		End Sub
		''' <summary>
		''' Returns True on success and False (the default) if any exception occurs, in which case
		''' Length is left unchanged.
		''' </summary>
		Public Function Resize(aiLength As Integer, abPreserve As Boolean) As Boolean
			Try
				If Me.IsMapped Then
					ResizeMapping(aiLength, abPreserve)
				Else
					If abPreserve Then
						ReDim Preserve moValues(aiLength - 1)
					Else
						ReDim moValues(aiLength - 1)
					End If
				End If

				Me.Length = aiLength

				Return True
			Catch ex As Exception

			End Try
		End Function
		Public MustOverride Function GetValues(aiIndexes() As Integer) As T()
		Public MustOverride Sub SetValues(Values() As T)

	End Class
End Namespace
