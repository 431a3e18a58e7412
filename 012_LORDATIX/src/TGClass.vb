' Base class for objects whose state lives in a PropertyCollection. It passes that collection to
' XMLReader and XMLWriter for XML loading and saving, and to SetUnitSystem for unit switching.
' Subclasses call OnNotifyPropertyChanged to raise PropertyChanged.
Imports System.ComponentModel
Imports LORDATIX.Properties
Public MustInherit Class TGClass
	Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
	Private moProperties As New PropertyCollection()
	Friend Overridable Sub ReadXML(aoNavigator As Xml.XPath.XPathNavigator)
		XMLReader.LoadData(Me.Properties, aoNavigator)
	End Sub
	Friend Overridable Sub WriteXML(aoWriter As Xml.XmlWriter)
		XMLWriter.Write(Me.Properties, aoWriter)
	End Sub
	Protected Property Properties As PropertyCollection
		Get
			Return moProperties
		End Get
		Private Set(aoValue As PropertyCollection)
			moProperties = aoValue
		End Set
	End Property
	Public Sub New()
	End Sub
	Protected Sub OnNotifyPropertyChanged(asPropertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(asPropertyName))
	End Sub

	Public Overridable Sub SetUnitSystem(abMetric As Boolean)
		Properties.SetUnitSystem(abMetric)
	End Sub
End Class
