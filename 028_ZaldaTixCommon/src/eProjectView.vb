''' <summary>
''' Names the project views with fixed integer codes; None is zero, the default.
''' </summary>
Public Enum eProjectView
    None = 0
    Home = 1
    Viewer = 2
    Editor = 3
    Analysis = 10
End Enum
