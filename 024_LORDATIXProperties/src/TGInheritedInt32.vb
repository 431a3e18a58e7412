''' <summary>
''' Stores and provides scalar values for disaggregation weights. The very same as TGInt32
''' </summary>
Friend NotInheritable Class TGInheritedInt32
	Inherits TGInt32

#Region "Constructors"

	''' <summary>
	''' Runs the empty protected TGInt32 constructor, so ID, DataType and the ready flag are all set
	''' here.
	''' </summary>
	Public Sub New(ByVal aiID As Int32)
		ID = aiID
		DataType = eDataType.DTInheritedInt32
		moReady.Push(True)
	End Sub

#End Region

End Class
