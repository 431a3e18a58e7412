' Describes map imagery providers for a Telerik map. Each concrete manager sets its title,
' zoom-level name and table-property flag once, in its constructor, through the protected setters.
' It also supplies attribution content and a tiled provider. Both Bing managers shown add the same
' Bing-branded bitmap as an inline image on the given TextBlock, after converting it with
' Utils.BitmapToImageSource.
Imports System.Windows.Controls
Imports Telerik.Windows.Controls.Map

Namespace ZaldaTix.WinForms

Friend MustInherit Class ProviderManager
  Private _title As String
  Private _maximumZoomLevel As String
  Private _isTablePropertyAvailable As Boolean
  ''' <summary>
  ''' This field has a Friend setter, so code in the assembly outside the subclasses can assign it;
  ''' neither Bing manager sets it, so it stays Nothing until something does.
  ''' </summary>
  Private _imagerySet As String

  Friend MustOverride Sub CreateAttributions(ByVal attributionLabel As TextBlock)
  Friend MustOverride Function CreateTiledProvider() As TiledProvider

  Protected Sub New()

  End Sub

  ''' <summary>
  ''' Title is also the key in ProviderManagerCollection, so each manager added there needs a
  ''' distinct title.
  ''' </summary>
  Public Function Title() As String
    Return _title
  End Function

  Public Function MaximumZoomLevel() As String
    Return _maximumZoomLevel
  End Function

  Public Function IsTablePropertyAvailable() As Boolean
    Return _isTablePropertyAvailable
  End Function

  Protected Sub SetTitle(ByVal value As String)
    _title = value
  End Sub

  Protected Sub SetMaximumZoomLevel(ByVal maximumZoomLevel As String)
    _maximumZoomLevel = maximumZoomLevel
  End Sub

  Protected Sub SetIsTablePropertyAvailable(ByVal isTablePropertyAvailable As Boolean)
    _isTablePropertyAvailable = isTablePropertyAvailable
  End Sub

  Friend Function ImagerySet() As String
    Return _imagerySet
  End Function

  Friend Sub SetImagerySet(ByVal imagerySet As String)
    _imagerySet = imagerySet
  End Sub

End Class

Friend NotInheritable Class ProviderManagerBingAerial
  Inherits ProviderManager

  Friend Sub New()
    MyBase.SetIsTablePropertyAvailable(True)
    MyBase.SetTitle("Aerial View")
    MyBase.SetMaximumZoomLevel("Aerial")
  End Sub

  Friend Overrides Sub CreateAttributions(ByVal attributionLabel As TextBlock)
    Dim image As New System.Windows.Controls.Image
    ' Stretch.None keeps the branding image at its natural size instead of scaling it to the
    ' label.
    image.Stretch = System.Windows.Media.Stretch.None
    image.Source = Utils.BitmapToImageSource(My.Resources.BingBranded)
    attributionLabel.Inlines.Add(image)
  End Sub

End Class

Friend NotInheritable Class ProviderManagerBingRoad
  Inherits ProviderManager

  Friend Sub New()
    MyBase.SetIsTablePropertyAvailable(True)
    MyBase.SetTitle("Road View")
    MyBase.SetMaximumZoomLevel("Road")
  End Sub

  Friend Overrides Sub CreateAttributions(ByVal attributionLabel As TextBlock)
    Dim image As New System.Windows.Controls.Image
    image.Stretch = System.Windows.Media.Stretch.None
    image.Source = Utils.BitmapToImageSource(My.Resources.BingBranded)
    attributionLabel.Inlines.Add(image)
  End Sub


End Class

End Namespace
