Imports System.IO
Imports System.IO.MemoryMappedFiles
Imports LORDATIX.Units

'Numeric classes dimension the natural value types for the unit data type.

''' -----------------------------------------------------------------------------
''' <summary>
''' Base class for numeric properties that does not hold an array.
''' </summary>
''' -----------------------------------------------------------------------------
Public MustInherit Class IPropertyNumeric
	Inherits IProperty

#Region "  Members"

	''' <summary>
	''' -1 means no explicit digit count. The display format then follows the unit's DecimalDigits.
	''' </summary>
	Private miNumberDecimalDigits As Integer = -1
    Private Property moDefaultUSCSUnit As Unit
    Private Property moDefaultMetricUnit As Unit
    Private moUnit As Unit
    ''' <summary>
    ''' Built from a new CultureInfo, so it is writable and separate from the thread's current
    ''' culture object.
    ''' </summary>
    Private Property moDisplayFormat As Globalization.NumberFormatInfo = New Globalization.CultureInfo(Globalization.CultureInfo.CurrentCulture.Name).NumberFormat
#End Region

#Region "  New"

	Protected Sub New()

	End Sub

#End Region

#Region "  Events"
	''' <summary>
	''' This decorates subs in a collection when they respond to the UnitChanged event.
	''' </summary>
	Public Event UnitChanged()
#End Region

#Region "  Properties"

    Public ReadOnly Property DisplayFormat() As Globalization.NumberFormatInfo
        Get
            Return moDisplayFormat
        End Get
    End Property

	''' <summary>
	''' Applies to DisplayFormat at once. With no units, setting -1 leaves the previous digit count
	''' in place.
	''' </summary>
	Public Property NumberDecimalDigits() As Integer
		Get
			Return miNumberDecimalDigits
		End Get
		Set(Value As Integer)
			miNumberDecimalDigits = Value
			UpdateDisplayFormat()
		End Set
	End Property

	Public Property DefaultMetricUnit() As Unit
		Get
			Return moDefaultMetricUnit
		End Get
		Set(Value As Unit)
			moDefaultMetricUnit = Value
		End Set
	End Property

	Public Property DefaultUSCSUnit() As Unit
		Get
			Return moDefaultUSCSUnit
		End Get
		Set(Value As Unit)
			moDefaultUSCSUnit = Value
		End Set
	End Property

	''' <summary>
	''' Get the current units for this property.
	''' </summary>
	''' <value>If the property value is unitless, null or nothing will be returned.</value>
	Public ReadOnly Property Unit() As Unit
		Get
			Return moUnit
		End Get
	End Property

    ''' <summary>
    ''' The current unit is one of the two defaults, chosen by unit system.
    ''' </summary>
    Public Sub InitializeUnits(ByVal abCurrentIsMetric As Boolean, ByVal aiDefaultUSCS As eUnit, ByVal aiDefaultMetric As eUnit)
        moDefaultUSCSUnit = UnitConversion.Units.Item(aiDefaultUSCS)
        moDefaultMetricUnit = UnitConversion.Units.Item(aiDefaultMetric)
        If abCurrentIsMetric Then
            moUnit = moDefaultMetricUnit
        Else
            moUnit = moDefaultUSCSUnit
        End If
        Me.HasUnits = True
        UpdateDisplayFormat()
    End Sub

    ''' <summary>
    ''' The current unit is given explicitly and need not match either default.
    ''' </summary>
    Public Sub InitializeUnits(ByVal aiCurrent As eUnit, ByVal aiDefaultUSCS As eUnit, ByVal aiDefaultMetric As eUnit)
        moUnit = UnitConversion.Units.Item(aiCurrent)
        moDefaultUSCSUnit = UnitConversion.Units.Item(aiDefaultUSCS)
        moDefaultMetricUnit = UnitConversion.Units.Item(aiDefaultMetric)
        Me.HasUnits = True
        UpdateDisplayFormat()
    End Sub

	''' <summary>
	''' One unit serves as both defaults, so SetUnitSystem never switches it.
	''' </summary>
	Public Sub InitializeUnits(ByVal aiCurrent As eUnit)
        moUnit = UnitConversion.Units.Item(aiCurrent)
		moDefaultUSCSUnit = moUnit
		moDefaultMetricUnit = moUnit
		Me.HasUnits = True
		UpdateDisplayFormat()
	End Sub

	''' <summary>
	''' Units are copied only when the source has them; otherwise this object's units stay as they
	''' are. Digits are copied only when the source set them explicitly (not -1).
	''' </summary>
	Public Sub InitializeUnits(ByVal aoProperty As IPropertyNumeric)
		If aoProperty.HasUnits Then
			moUnit = aoProperty.Unit
			moDefaultUSCSUnit = aoProperty.DefaultUSCSUnit
			moDefaultMetricUnit = aoProperty.DefaultMetricUnit
			Me.HasUnits = True
		End If
		If aoProperty.NumberDecimalDigits <> -1 Then Me.NumberDecimalDigits = aoProperty.NumberDecimalDigits
		UpdateDisplayFormat()
	End Sub

	''' <summary>
	''' The base body is empty, so SetUnit(Unit, Boolean) and SetUnitSystem have no effect unless a
	''' derived class overrides this.
	''' </summary>
	Public Overridable Sub SetUnit(aiNewUnit As eUnit, abConvert As Boolean)

		End Sub

	''' <summary>
	''' Forwards by ID, so Value must not be Nothing.
	''' </summary>
	Public Sub SetUnit(Value As Unit, ByVal abConvert As Boolean)
		SetUnit(Value.ID, abConvert)
	End Sub

	''' <summary>
	''' Changes the current units and changes the value associated with the property.
	''' </summary>
	Protected Sub SetUnit(aiUnit As eUnit)
		If aiUnit = 0 Then
			Me.HasUnits = False
			moUnit = Nothing
		Else
			Me.HasUnits = True
			moUnit = UnitConversion.Units.Item(aiUnit)
		End If
		UpdateDisplayFormat()
		RaiseEvent UnitChanged()
	End Sub

	''' <summary>
	''' Switches the current unit to the default metric or US customary unit, converting the value.
	''' </summary>
	''' <param name="abMetric">True for the default metric unit, False for the default US customary unit.</param>
	Public Sub SetUnitSystem(ByVal abMetric As Boolean)
		' Unitless properties are left alone. A call is made only when the current unit ID differs
		' from the target default.
		If Me.HasUnits Then
			If abMetric Then
				If Me.Unit.ID <> moDefaultMetricUnit.ID Then SetUnit(moDefaultMetricUnit, True)
			Else
				If Me.Unit.ID <> moDefaultUSCSUnit.ID Then SetUnit(moDefaultUSCSUnit, True)
			End If
		End If
	End Sub

	''' <summary>
	''' An explicit NumberDecimalDigits overrides the unit's DecimalDigits, e.g. a unit with 2 and
	''' an explicit 4 shows 4.
	''' </summary>
	Private Sub UpdateDisplayFormat()
		'********************************
        ' Set .NumberDecimalDigits
        'Let the type default to the unit's default, if applicable
        '********************************
        If Me.HasUnits Then
			If Me.NumberDecimalDigits = -1 Then
				moDisplayFormat.NumberDecimalDigits = Me.Unit.DecimalDigits
			Else
				moDisplayFormat.NumberDecimalDigits = Me.NumberDecimalDigits
			End If
		Else
			' Unitless with -1 keeps whatever the format already holds, which starts as the
			' culture's own value.
			If Me.NumberDecimalDigits <> -1 Then moDisplayFormat.NumberDecimalDigits = Me.NumberDecimalDigits
		End If
	End Sub

#End Region

End Class

''' -----------------------------------------------------------------------------
''' <summary>
''' Base class for numeric array properties.
''' </summary>
''' -----------------------------------------------------------------------------
Public MustInherit Class IPropertyNumericArray
	Inherits IPropertyNumeric
	Implements IDisposable

#Region "  Members"

	''' <summary>
	''' Same storage scheme as IPropertyArray, plus a view stream that stays open between writes and
	''' is reused by WriteToMemoryMappedFile.
	''' </summary>
	Private miLength As Integer
	Private miElementByteSize As Integer
    Private moFile As MemoryMappedFile
	Protected moAccessor As MemoryMappedViewAccessor
	Protected moMMFStream As MemoryMappedViewStream
	Protected msDiskMapPath As String
	Protected msFile As String = ""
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
	''' Releases in this order: stream, then accessor, then file. Each field is cleared to Nothing.
	''' </summary>
	Protected Sub RemoveMapping()
        'This shouldn't be necessary, but in some cases, if the .FreeHGlobal for the MM Accessor doesn't register it prevents the .FreeHGlobal for the MM File from releasing.
        If Not moMMFStream Is Nothing Then
            moMMFStream.Dispose()
            moMMFStream = Nothing
        End If
        If Not moAccessor Is Nothing Then
			moAccessor.Dispose()
			moAccessor = Nothing
		End If
        If Not moFile Is Nothing Then
            moFile.Dispose()
            moFile = Nothing
		End If
	End Sub

    Protected Sub ResizeMapping(ByVal aiSize As Integer, abPreserve As Boolean)
		Dim liByteSize As Integer = aiSize * Me.ElementByteSize
        Me.RemoveMapping()
        If aiSize = 0 Then
            If Not String.IsNullOrEmpty(msFile) Then _
                 File.WriteAllBytes(msFile, Array.Empty(Of Byte))
        Else
            If String.IsNullOrEmpty(msFile) Then _
                msFile = Utility.GetTempFileName(Me.msDiskMapPath)

            If abPreserve Then
                If (liByteSize > New FileInfo(msFile).Length) Then
                    moFile = MemoryMappedFile.CreateFromFile(msFile, FileMode.Open, Path.GetFileNameWithoutExtension(msFile), liByteSize)
                Else
                    moFile = MemoryMappedFile.CreateFromFile(msFile, FileMode.Open, Path.GetFileNameWithoutExtension(msFile))
                End If
            Else
                moFile = MemoryMappedFile.CreateFromFile(msFile, FileMode.Create, Path.GetFileNameWithoutExtension(msFile), liByteSize)
            End If
            moAccessor = moFile.CreateViewAccessor(0, liByteSize)
            ' The stream covers the same bytes as the accessor and stays open until the next
            ' RemoveMapping.
            moMMFStream = moFile.CreateViewStream(0, liByteSize, MemoryMappedFileAccess.ReadWrite)
        End If
    End Sub

    ''' <summary>
    ''' Seeks the shared stream back to 0 first, so each write starts at the beginning. Returns
    ''' False when there is no mapping or the copy throws.
    ''' </summary>
    Protected Function WriteToMemoryMappedFile(aoStream As Stream, aiLength As Integer) As Boolean
        Try
            moMMFStream.Seek(0, SeekOrigin.Begin)
            Utility.StreamCopy(aoStream, moMMFStream, aiLength)
            Return True
        Catch loEx As Exception

        End Try
    End Function

    ' IDisposable
    Protected Overridable Sub Dispose(Disposing As Boolean)
        If Not Me.disposedValue Then
            If Me.IsMapped Then
                RemoveMapping()

                If File.Exists(msFile) Then Utility.DeleteFile(msFile)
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
    ''' ADDS values to the base array.  This method is for supplying able type specific code.
    ''' </summary>
    ''' <typeparam name="T">Undefined type to be specified based on the actual array used.</typeparam>
    ''' <param name="aoExistingValues">This is the array modified.  
    ''' The class should specify this.</param>
    ''' <param name="aoNewValues">The values to add at the end of the base array.</param>
    Protected Sub Add(Of T As Structure)(ByRef aoExistingValues() As T, aoNewValues() As T)
        Dim liCount As Integer = Me.Length
        If aoNewValues.Length > 0 Then
            If Not Me.Resize(Me.Length + aoNewValues.Length, True) Then Exit Sub
            If Me.IsMapped Then
                moAccessor.WriteArray(liCount * Me.ElementByteSize, aoNewValues, 0, aoNewValues.Length)
            Else
                aoNewValues.CopyTo(aoExistingValues, liCount)
            End If
            Me.OnArrayValueChanged(-1)
        End If
    End Sub

    ''' <summary>
    ''' RESIZES the base array.  This method is for supplying able type specific code.
    ''' </summary>
    ''' <typeparam name="T">Undefined type to be specified based on the actual array used.</typeparam>
    ''' <param name="aoValues">This is the array resized.  
    ''' The class should specify this.</param>
    Protected Function Resize(Of T)(ByRef aoValues() As T, aiLength As Integer, abPreserve As Boolean) As Boolean
        Try
            If Me.IsMapped Then
                Me.ResizeMapping(aiLength, abPreserve)
            Else
                If abPreserve Then
                    ReDim Preserve aoValues(aiLength - 1)
                Else
                    aoValues = New T(aiLength - 1) {}
                End If
            End If
            ' Length and the -1 change event follow only a successful resize. On an exception both
            ' are skipped and False is returned.
            Me.Length = aiLength
            Me.OnArrayValueChanged(-1)
            Return True
        Catch loEx As Exception
        End Try
    End Function

    ''' <summary>
    ''' SETS the values to the base array.  This method is for supplying able type specific code.
    ''' </summary>
    ''' <typeparam name="T">Undefined type to be specified based on the actual array used.</typeparam>
    ''' <param name="aoValues">This is the array to set.  
    ''' The class should specify this.</param>
    ''' <param name="aoNewValues">The new values.</param>
    ''' <param name="aiTargetIndex">The starting location of where to set the values.</param>
    Protected Sub SetValues(Of T As Structure)(aoValues() As T, aoNewValues() As T, aiTargetIndex As Integer)
        SetValues(aoValues, New ArraySegment(Of T)(aoNewValues), aiTargetIndex)
    End Sub

    ''' <summary>
    ''' SETS the values to the base array.  This method is for supplying able type specific code.
    ''' </summary>
    ''' <typeparam name="T">Undefined type to be specified based on the actual array used.</typeparam>
    ''' <param name="aoValues">This is the array to set.  
    ''' The class should specify this.</param>
    ''' <param name="aoNewValues">The new values.</param>
    ''' <param name="aiTargetIndex">The starting location of where to set the values.</param>
    Protected Sub SetValues(Of T As Structure)(aoValues() As T, aoNewValues As ArraySegment(Of T), aiTargetIndex As Integer)
        If aoNewValues.Count = 0 Then Exit Sub
        ' Count plus target must fit in Length, e.g. Length 10 with target 8 allows at most 2
        ' values.
        If aoNewValues.Count + aiTargetIndex > Me.Length Then Throw New ArgumentOutOfRangeException("aiTargetIndex")
        If Me.IsMapped Then
            ' The byte offset is the target index times ElementByteSize. The segment's Offset and
            ' Count select the source elements.
            moAccessor.WriteArray(aiTargetIndex * Me.ElementByteSize, aoNewValues.Array, aoNewValues.Offset, aoNewValues.Count)
        Else
            Array.Copy(aoNewValues.Array, aoNewValues.Offset, aoValues, aiTargetIndex, aoNewValues.Count)
        End If
        Me.OnArrayValueChanged(-1)
    End Sub

#End Region

#Region "  Overrides"
    Public MustOverride Sub Sort(ByVal aiSortedIndexes() As Integer)
    Public MustOverride Function Resize(aiLength As Integer, abPreserve As Boolean) As Boolean

#End Region

End Class
