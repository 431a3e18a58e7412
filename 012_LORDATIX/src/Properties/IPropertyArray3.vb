' Stores an array of value-type elements either in the managed array moValues or as raw bytes in a
' FileStream, selected by IsMapped. In file mode, all reads and writes go through the stream in
' chunks of up to 32768 bytes, using ElementByteSize to turn element positions into byte offsets.
' CreateMapping must run before any file-mode call, because Resize, GetValues and SetValues use
' the stream directly. Add and SetValues resize first and then write, so the file length always
' matches Length * ElementByteSize.
Imports System.IO.MemoryMappedFiles
Imports System.IO

Namespace Properties
	Partial Public MustInherit Class IPropertyArray3(Of T As Structure)
		Inherits IProperty
		Implements IDisposable

		Private Const ciBufferSize As Integer = 32768

		Private moMappedFile As FileStream
		Private msMappedFile As String = ""
		Private disposedValue As Boolean ' To detect redundant calls
		Protected moValues() As T
		Private miLength As Integer
		Private Property FileReader As BinaryReader
		Private Property FileWriter As BinaryWriter

		Protected Property ElementByteSize As Integer
		Protected Property DiskMapPath As String

		''' <summary>
		''' Failures while closing or deleting are traced rather than thrown, so disposal always
		''' completes.
		''' </summary>
		Protected Sub RemoveMapping()
			Try
				If FileWriter IsNot Nothing Then FileWriter.Dispose()
				If FileReader IsNot Nothing Then FileReader.Dispose()
				If moMappedFile IsNot Nothing Then moMappedFile.Dispose()
				File.Delete(msMappedFile)
			Catch ex As Exception
				Trace.WriteLine(ex.ToString())
			End Try
		End Sub
		''' <summary>
		''' FileMode.Create truncates any existing file at DiskMapPath, so the mapping always starts
		''' empty.
		''' </summary>
		Protected Sub CreateMapping()
			Try
				moMappedFile = New FileStream(DiskMapPath, FileMode.Create, FileAccess.ReadWrite, FileShare.Read, ciBufferSize, FileOptions.SequentialScan)
				FileReader = New BinaryReader(moMappedFile)
				FileWriter = New BinaryWriter(moMappedFile)
			Catch ex As Exception
				Trace.WriteLine(ex.ToString())
			End Try
		End Sub
		Protected Overridable Sub Dispose(disposing As Boolean)
			If Not Me.disposedValue AndAlso IsMapped Then
				Call RemoveMapping()
			End If
			Me.disposedValue = True
		End Sub
		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		Public Property Length As Integer
			Get
				Return miLength
			End Get
			Private Set(value As Integer)
				miLength = value
			End Set
		End Property
		Public ReadOnly Property UpperBound As Integer
			Get
				Return Length - 1
			End Get
		End Property
		Protected Property IsMapped As Boolean
		''' <summary>
		''' In file mode, the whole file is read from the start and copied byte-wise into the
		''' result. Buffer.BlockCopy requires T to be a primitive type. For example, 10000 Doubles
		''' (80000 bytes) are read as 32768, 32768 and 14464 bytes, and a final read of 0 ends the
		''' loop.
		''' </summary>
		Public Function GetValues() As T()
			If Length = 0 Then Return New T() {}

			Dim result(UpperBound) As T
			If IsMapped Then
				Dim read As Integer
				Dim lyBuffer(ciBufferSize - 1) As Byte
				Dim e As Integer
				moMappedFile.Seek(0, SeekOrigin.Begin)
				Do
					read = moMappedFile.Read(lyBuffer, 0, ciBufferSize)
					Buffer.BlockCopy(lyBuffer, 0, result, e, read)
					' e is a byte offset into result, not an element index.
					e += read
				Loop Until read = 0
			Else
				moValues.CopyTo(result, 0)
			End If

			Return result
		End Function

		''' <summary>
		''' In file mode, the entire array is loaded before the requested elements are picked, so
		''' each call costs a full read. An index outside 0..UpperBound throws.
		''' </summary>
		Public Function GetValues(aiIndexes() As Integer) As T()
			If Length = 0 Then Return New T() {}

			Dim result(-1) As T
			Array.Resize(result, aiIndexes.Length)
			Dim values() As T
			If IsMapped Then
				values = Me.GetValues()
			Else
				values = moValues
			End If

			For i As Integer = 0 To aiIndexes.Length - 1
				result(i) = values(aiIndexes(i))
			Next
			values = Nothing

			Return result
		End Function

		''' <summary>
		''' Replaces all contents. Only the empty case raises OnArrayValueChanged here.
		''' </summary>
		Public Sub SetValues(Values() As T)
			Call Resize(Values.Length, False)

			If Values.Length = 0 Then
				Me.OnArrayValueChanged(-1)
			ElseIf IsMapped Then
				SetValues(Values, 0)
			Else
				Values.CopyTo(moValues, 0)
			End If
		End Sub
		Public Sub Add(aoNewValues() As T)
			If aoNewValues.Length > 0 Then
				Dim liStartHere As Integer = Me.Length

				' Preserve keeps old bytes, and the new values are then written starting at the
				' old end.
				Me.Resize(Me.Length + aoNewValues.Length, True)
				If IsMapped Then
					Call SetValues(aoNewValues, liStartHere)
				Else
					aoNewValues.CopyTo(moValues, liStartHere)
				End If

				Me.OnArrayValueChanged(-1)
			End If
		End Sub
		''' <summary>
		''' Writes aoValues starting at element aiPosition, with liPosition tracking the byte offset
		''' into the source. For example, 5000 eight-byte elements (40000 bytes) are written as
		''' chunks of 32768 and 7232 bytes.
		''' </summary>
		Protected Sub SetValues(aoValues() As T, aiPosition As Integer)
			Dim liPosition As Integer
			Dim liLength As Integer
			Dim liCount As Integer
			Dim lyBuffer(32767) As Byte
			moMappedFile.Seek(aiPosition * ElementByteSize, SeekOrigin.Begin)
			liCount = aoValues.Length * ElementByteSize
			Do While liCount > 0
				If liCount >= ciBufferSize Then
					liLength = ciBufferSize
				Else
					liLength = liCount
				End If
				Buffer.BlockCopy(aoValues, liPosition, lyBuffer, 0, liLength)
				moMappedFile.Write(lyBuffer, 0, liLength)
				liPosition += liLength
				liCount -= liLength
			Loop
		End Sub
		Public Function Resize(aiLength As Integer, abPreserve As Boolean) As Boolean
			Try
				If Me.IsMapped Then
					' Truncating to zero first discards old bytes, so the extended length reads
					' back as zeros.
					If Not abPreserve Then moMappedFile.SetLength(0)
					' The CLng keeps the byte count from overflowing Integer. For example,
					' 300,000,000 elements of 8 bytes is 2.4 billion bytes.
					moMappedFile.SetLength(CLng(aiLength) * ElementByteSize)
				Else
					If abPreserve Then
						ReDim Preserve moValues(aiLength - 1)
					Else
						' A length of 0 gives ReDim(-1), which is an empty array.
						ReDim moValues(aiLength - 1)
					End If
				End If

				Me.Length = aiLength

				Return True
			Catch ex As Exception
			End Try
		End Function
	End Class
End Namespace
