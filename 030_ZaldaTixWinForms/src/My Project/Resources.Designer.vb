Namespace My.Resources

    ''' <summary>
    ''' Typed access to the images and the cursor in Resources.resx. The images are stored as PNG
    ''' bytes and each read gives a new Bitmap.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ZaldaTix.WinForms.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Private Function GetBitmap(ByVal asName As String) As System.Drawing.Bitmap
            Return New System.Drawing.Bitmap(New System.IO.MemoryStream(CType(ResourceManager.GetObject(asName, resourceCulture), Byte())))
        End Function

        Friend ReadOnly Property Add_32() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Add_32")
            End Get
        End Property

        Friend ReadOnly Property BingLogoGray_Medium2() As System.Drawing.Bitmap
            Get
                Return GetBitmap("BingLogoGray_Medium2")
            End Get
        End Property

        Friend ReadOnly Property Center_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Center_16x16")
            End Get
        End Property

        Friend ReadOnly Property Chart_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Chart_16")
            End Get
        End Property

        Friend ReadOnly Property ChartExportImageFile_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("ChartExportImageFile_16")
            End Get
        End Property

        Friend ReadOnly Property ChartSync_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("ChartSync_16")
            End Get
        End Property

        Friend ReadOnly Property Clear_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Clear_16x16")
            End Get
        End Property

        Friend ReadOnly Property ClearFiles_32() As System.Drawing.Bitmap
            Get
                Return GetBitmap("ClearFiles_32")
            End Get
        End Property

        Friend ReadOnly Property Copy_32() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Copy_32")
            End Get
        End Property

        Friend ReadOnly Property CPG12Wheel() As System.Drawing.Bitmap
            Get
                Return GetBitmap("CPG12Wheel")
            End Get
        End Property

        Friend ReadOnly Property CPG2Wheel() As System.Drawing.Bitmap
            Get
                Return GetBitmap("CPG2Wheel")
            End Get
        End Property

        Friend ReadOnly Property CPG6Wheel() As System.Drawing.Bitmap
            Get
                Return GetBitmap("CPG6Wheel")
            End Get
        End Property

        ''' <summary>The pan cursor, as the bytes of a .cur file.</summary>
        Friend ReadOnly Property CursorPan() As Byte()
            Get
                Return CType(ResourceManager.GetObject("CursorPan", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property CYLAVIK() As System.Drawing.Bitmap
            Get
                Return GetBitmap("CYLAVIK")
            End Get
        End Property

        Friend ReadOnly Property EditorAddEvent_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("EditorAddEvent_16")
            End Get
        End Property

        Friend ReadOnly Property EditorRemoveEvent_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("EditorRemoveEvent_16")
            End Get
        End Property

        Friend ReadOnly Property Export_Clipboard_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Export_Clipboard_16x16")
            End Get
        End Property

        Friend ReadOnly Property Graph_Back_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Graph_Back_16x16")
            End Get
        End Property

        Friend ReadOnly Property Graph_Forward_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Graph_Forward_16x16")
            End Get
        End Property

        Friend ReadOnly Property Graph_Full_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Graph_Full_16x16")
            End Get
        End Property

        Friend ReadOnly Property Graph_Scale_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Graph_Scale_16x16")
            End Get
        End Property

        Friend ReadOnly Property HelpUsersGuide_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("HelpUsersGuide_16")
            End Get
        End Property

        Friend ReadOnly Property Left_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Left_16x16")
            End Get
        End Property

        Friend ReadOnly Property loading() As System.Drawing.Bitmap
            Get
                Return GetBitmap("loading")
            End Get
        End Property

        Friend ReadOnly Property Manage_Templates_32x32() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Manage_Templates_32x32")
            End Get
        End Property

        Friend ReadOnly Property Map_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Map_16")
            End Get
        End Property

        Friend ReadOnly Property Navigate_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Navigate_16x16")
            End Get
        End Property

        Friend ReadOnly Property NewProject_32x32() As System.Drawing.Bitmap
            Get
                Return GetBitmap("NewProject_32x32")
            End Get
        End Property

        Friend ReadOnly Property OpenProject_32x32() As System.Drawing.Bitmap
            Get
                Return GetBitmap("OpenProject_32x32")
            End Get
        End Property

        Friend ReadOnly Property Options_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Options_16")
            End Get
        End Property

        Friend ReadOnly Property Paste_32() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Paste_32")
            End Get
        End Property

        Friend ReadOnly Property Print_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Print_16")
            End Get
        End Property

        Friend ReadOnly Property PrisaviaLogo() As System.Drawing.Bitmap
            Get
                Return GetBitmap("PrisaviaLogo")
            End Get
        End Property

        Friend ReadOnly Property Recover_File_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Recover_File_16x16")
            End Get
        End Property

        Friend ReadOnly Property Right_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Right_16x16")
            End Get
        End Property

        Friend ReadOnly Property Screenshot_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Screenshot_16")
            End Get
        End Property

        Friend ReadOnly Property SelectAll_16x16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("SelectAll_16x16")
            End Get
        End Property

        Friend ReadOnly Property Start_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Start_16")
            End Get
        End Property

        Friend ReadOnly Property Stop_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Stop_16")
            End Get
        End Property

        Friend ReadOnly Property Table_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Table_16")
            End Get
        End Property

        Friend ReadOnly Property tableDeleteColumn() As System.Drawing.Bitmap
            Get
                Return GetBitmap("tableDeleteColumn")
            End Get
        End Property

        Friend ReadOnly Property tableInsertColumnRight() As System.Drawing.Bitmap
            Get
                Return GetBitmap("tableInsertColumnRight")
            End Get
        End Property

        Friend ReadOnly Property Templates_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("Templates_16")
            End Get
        End Property

        Friend ReadOnly Property ZaldaTix() As System.Drawing.Bitmap
            Get
                Return GetBitmap("ZaldaTix")
            End Get
        End Property

        Friend ReadOnly Property ZoomIn_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("ZoomIn_16")
            End Get
        End Property

        Friend ReadOnly Property ZoomOut_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("ZoomOut_16")
            End Get
        End Property
        Friend ReadOnly Property ReportPDF_32() As System.Drawing.Bitmap
            Get
                Return GetBitmap("ReportPDF_32")
            End Get
        End Property

        Friend ReadOnly Property ReportExcel_32() As System.Drawing.Bitmap
            Get
                Return GetBitmap("ReportExcel_32")
            End Get
        End Property

        Friend ReadOnly Property ReportText_32() As System.Drawing.Bitmap
            Get
                Return GetBitmap("ReportText_32")
            End Get
        End Property

        Friend ReadOnly Property WLFilterBWBP_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("WLFilterBWBP_16")
            End Get
        End Property

        Friend ReadOnly Property WLFilterBWHP_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("WLFilterBWHP_16")
            End Get
        End Property

        Friend ReadOnly Property WLFilterBWLP_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("WLFilterBWLP_16")
            End Get
        End Property

        Friend ReadOnly Property WLFilterIRI_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("WLFilterIRI_16")
            End Get
        End Property

        Friend ReadOnly Property WLFilterMABP_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("WLFilterMABP_16")
            End Get
        End Property

        Friend ReadOnly Property WLFilterMAHP_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("WLFilterMAHP_16")
            End Get
        End Property

        Friend ReadOnly Property WLFilterMALP_16() As System.Drawing.Bitmap
            Get
                Return GetBitmap("WLFilterMALP_16")
            End Get
        End Property
    End Module
End Namespace
