' Stores the editor's selected view as an integer property and maps each view to its localized
' display name.
Imports LORDATIX.Properties

Public NotInheritable Class EditorViewType
	Inherits TGInt32

	''' <summary>
	''' Stored values are the numbers given here, not the declaration order; Information is 3 and
	''' Filtering is 4.
	''' </summary>
	Public Enum eEditorView
		Undefined = 0
		Basic = 1
		Sections = 2
		Filtering = 4
		Information = 3
		Events = 5
		Joints = 6
	End Enum

	Public Function GetValue() As eEditorView
		Return CType(miValue, eEditorView)
	End Function

	Public Sub SetValue(ByVal Value As eEditorView)
		miValue = CInt(Value)
	End Sub

	Public Function ToString() As String
		Return ToString(GetValue)
	End Function

	Public Shared Function ToString(ByVal Value As eEditorView) As String
		Select Case (Value)
			Case eEditorView.Basic
				Return Languages.Strings.EditorViewBasic
			Case eEditorView.Filtering
				Return Languages.Strings.EditorViewFiltering
			Case eEditorView.Information
				Return Languages.Strings.EditorViewInformation
			Case eEditorView.Joints
				Return Languages.Strings.Joints
			Case eEditorView.Sections
				Return Languages.Strings.EditorViewSections
			Case eEditorView.Events
				Return Languages.Strings.Events
			' Undefined and unlisted values display as an empty string.
			Case Else
				Return ""
		End Select
	End Function

	Friend Sub New(ByVal aiID As Integer, ByVal asName As String)
		MyBase.new(aiID, asName)

		' Marks the property as a derived Int32 type instead of a plain one.
		DataType = eDataType.DTInheritedInt32
	End Sub
End Class
