Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ZaldaTix.WinForms.Resources", GetType(Resources).Assembly)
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
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Icone2() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Icone2", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Icone1() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Icone1", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Admin() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Admin", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ADSI() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("ADSI", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Blank() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Blank", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ButtonExports() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("ButtonExports", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ButtonFonctionCommands() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("ButtonFonctionCommands", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ButtonImports() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("ButtonImports", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Calculator() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Calculator", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ColorPalette() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("ColorPalette", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Corner() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Corner", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cshtml() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Cshtml", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Csv() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Csv", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Data() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Data", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Diagnostics() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Diagnostics", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Download() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Download", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DownloadModelButton() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("DownloadModelButton", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DRV() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("DRV", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Editor() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Editor", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Enthalpy() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Enthalpy", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Enthalpy_Entropy() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Enthalpy_Entropy", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Eta() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Eta", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Explorer() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Explorer", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Field_Tree() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Field_Tree", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property First() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("First", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Help() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Help", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Import() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Import", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Kristi() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Kristi", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Language() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Language", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Last() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Last", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property List_Units() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("List_Units", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property LngREF() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("LngREF", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Logo() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Logo", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property MetersConfiguration() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("MetersConfiguration", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Modification() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Modification", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Model() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Model", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property [Next]() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Next", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Open() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Open", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Optimizer() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Optimizer", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PDF() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("PDF", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Pin1() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Pin1", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Pin2() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Pin2", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Pressure() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Pressure", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Print() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Print", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Printer() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Printer", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Properties() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Properties", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Protection() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Protection", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Raw_Material() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Raw_Material", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Redo() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Redo", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ReferenceNewConditionsDown() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("ReferenceNewConditionsDown", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ReferencePointsSet() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("ReferencePointsSet", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Refresh() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Refresh", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Report_Transposed() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Report_Transposed", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Results() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Results", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Rs485() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Rs485", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property RS485_Converter() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("RS485_Converter", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Save() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Save", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SaveAs() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("SaveAs", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SavedProject() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("SavedProject", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SavedSpecification() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("SavedSpecification", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ScriptEditor() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("ScriptEditor", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ScriptMetersDown() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("ScriptMetersDown", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Search() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Search", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Search_2() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Search_2", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Select_Meters() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Select_Meters", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SerialPort() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("SerialPort", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Spire() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Spire", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property [Stop]() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Stop", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tables() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Tables", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Temperature() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Temperature", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Title() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Title", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Undo() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Undo", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Units() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Units", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property User() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("User", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Valve_75x75() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Valve_75x75", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ValveChart() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("ValveChart", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ValveSelection() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("ValveSelection", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Vapour() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Vapour", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Window() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Window", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Window_Inactive() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Window_Inactive", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Meters() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Meters", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Pressure1() As System.Drawing.Bitmap
            Get
                Dim ressource As Object = ResourceManager.GetObject("Pressure1", resourceCulture)
                Return CType(ressource, System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
