''' <summary>
''' Stores and provides values for disaggregation weigths. The very same as TGByte
''' </summary>
Friend NotInheritable Class TGInheritedByte
	Inherits TGByte

#Region "Constructors"

	''' <summary>
	''' Adds no members; only the DataType tag set here tells it apart from TGByte.
	''' </summary>
	Public Sub New(ByVal aiID As Int32)
		ID = aiID
		DataType = eDataType.DTInheritedByte
		moReady.Push(True)
	End Sub

#End Region

End Class
