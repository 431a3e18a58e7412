Namespace Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Class Strings

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LORDATIX.Profiles.Strings", GetType(Strings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Public Shared ReadOnly Property AgencyName() As String
            Get
                Return ResourceManager.GetString("AgencyName", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AgencyNumber() As String
            Get
                Return ResourceManager.GetString("AgencyNumber", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property AmbientTemp() As String
            Get
                Return ResourceManager.GetString("AmbientTemp", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property BeginStation() As String
            Get
                Return ResourceManager.GetString("BeginStation", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ClimateTypeHazy() As String
            Get
                Return ResourceManager.GetString("ClimateTypeHazy", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ClimateTypeHeavyRain() As String
            Get
                Return ResourceManager.GetString("ClimateTypeHeavyRain", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ClimateTypeLightRain() As String
            Get
                Return ResourceManager.GetString("ClimateTypeLightRain", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ClimateTypeModerateRain() As String
            Get
                Return ResourceManager.GetString("ClimateTypeModerateRain", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ClimateTypeMostlyCloudy() As String
            Get
                Return ResourceManager.GetString("ClimateTypeMostlyCloudy", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ClimateTypeOvercast() As String
            Get
                Return ResourceManager.GetString("ClimateTypeOvercast", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ClimateTypePartlyCloudy() As String
            Get
                Return ResourceManager.GetString("ClimateTypePartlyCloudy", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ClimateTypeSunny() As String
            Get
                Return ResourceManager.GetString("ClimateTypeSunny", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ClimaticConditions() As String
            Get
                Return ResourceManager.GetString("ClimaticConditions", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Comments() As String
            Get
                Return ResourceManager.GetString("Comments", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CountryName() As String
            Get
                Return ResourceManager.GetString("CountryName", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CountyName() As String
            Get
                Return ResourceManager.GetString("CountyName", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property CountyNumber() As String
            Get
                Return ResourceManager.GetString("CountyNumber", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DataDataCollected() As String
            Get
                Return ResourceManager.GetString("DataDataCollected", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DateImported() As String
            Get
                Return ResourceManager.GetString("DateImported", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property DateLastModified() As String
            Get
                Return ResourceManager.GetString("DateLastModified", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Direction() As String
            Get
                Return ResourceManager.GetString("Direction", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property EndStation() As String
            Get
                Return ResourceManager.GetString("EndStation", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImportColumnTypeCenter() As String
            Get
                Return ResourceManager.GetString("ImportColumnTypeCenter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImportColumnTypeEvent() As String
            Get
                Return ResourceManager.GetString("ImportColumnTypeEvent", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImportColumnTypeLatitude() As String
            Get
                Return ResourceManager.GetString("ImportColumnTypeLatitude", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImportColumnTypeLeft() As String
            Get
                Return ResourceManager.GetString("ImportColumnTypeLeft", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImportColumnTypeLongitude() As String
            Get
                Return ResourceManager.GetString("ImportColumnTypeLongitude", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImportColumnTypeNotProfile() As String
            Get
                Return ResourceManager.GetString("ImportColumnTypeNotProfile", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImportColumnTypeRight() As String
            Get
                Return ResourceManager.GetString("ImportColumnTypeRight", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ImportColumnTypeUnknown() As String
            Get
                Return ResourceManager.GetString("ImportColumnTypeUnknown", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property LaneID() As String
            Get
                Return ResourceManager.GetString("LaneID", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Name() As String
            Get
                Return ResourceManager.GetString("Name", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property NearbyCity() As String
            Get
                Return ResourceManager.GetString("NearbyCity", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property OriginalFile() As String
            Get
                Return ResourceManager.GetString("OriginalFile", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PavementSurface() As String
            Get
                Return ResourceManager.GetString("PavementSurface", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Profile() As String
            Get
                Return ResourceManager.GetString("Profile", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProfilerOperatorName() As String
            Get
                Return ResourceManager.GetString("ProfilerOperatorName", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProfilerType() As String
            Get
                Return ResourceManager.GetString("ProfilerType", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProfilerTypeHighSpeed() As String
            Get
                Return ResourceManager.GetString("ProfilerTypeHighSpeed", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProfilerTypeLightWeight() As String
            Get
                Return ResourceManager.GetString("ProfilerTypeLightWeight", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProfilerTypeManual() As String
            Get
                Return ResourceManager.GetString("ProfilerTypeManual", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProfilerTypeRealTime() As String
            Get
                Return ResourceManager.GetString("ProfilerTypeRealTime", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ProfilingInstrumentID() As String
            Get
                Return ResourceManager.GetString("ProfilingInstrumentID", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Roadway() As String
            Get
                Return ResourceManager.GetString("Roadway", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property RunNumber() As String
            Get
                Return ResourceManager.GetString("RunNumber", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SectionTitle() As String
            Get
                Return ResourceManager.GetString("SectionTitle", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property StateProvinceName() As String
            Get
                Return ResourceManager.GetString("StateProvinceName", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SurfaceTemp() As String
            Get
                Return ResourceManager.GetString("SurfaceTemp", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SurfaceTypeAsphalt() As String
            Get
                Return ResourceManager.GetString("SurfaceTypeAsphalt", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SurfaceTypeConcrete() As String
            Get
                Return ResourceManager.GetString("SurfaceTypeConcrete", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property SurfaceTypeUnpaved() As String
            Get
                Return ResourceManager.GetString("SurfaceTypeUnpaved", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Tag() As String
            Get
                Return ResourceManager.GetString("Tag", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TimeDataCollected() As String
            Get
                Return ResourceManager.GetString("TimeDataCollected", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TimeImported() As String
            Get
                Return ResourceManager.GetString("TimeImported", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TimeLastModified() As String
            Get
                Return ResourceManager.GetString("TimeLastModified", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Undefined() As String
            Get
                Return ResourceManager.GetString("Undefined", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Unit() As String
            Get
                Return ResourceManager.GetString("Unit", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Value() As String
            Get
                Return ResourceManager.GetString("Value", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VehicleID() As String
            Get
                Return ResourceManager.GetString("VehicleID", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property VehicleSpeed() As String
            Get
                Return ResourceManager.GetString("VehicleSpeed", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property WindDirection() As String
            Get
                Return ResourceManager.GetString("WindDirection", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property WindSpeed() As String
            Get
                Return ResourceManager.GetString("WindSpeed", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
