' Shared WinForms helpers, kept uninstantiable by a private constructor. Win32 functions from
' user32, gdi32 and shell32 are declared privately and reached through shared wrappers: copying a
' window's pixels into a bitmap, sending window messages, reading the foreground window and a
' window's restored bounds, and adding a file to the shell's recent documents. Other helpers
' dispose or search control trees, size a control in inches from its screen DPI, and show message
' boxes that follow right-to-left layout. Several wrappers catch exceptions and report failure as
' False or a zero handle.
#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

Imports System.Runtime.InteropServices

Public NotInheritable Class Utils

    ''' <summary>
    ''' Raster operation that tells BitBlt to copy source pixels unchanged.
    ''' </summary>
    Private Const SRCCOPY As Integer = &HCC0020

#Region " DLL Imports "

    ''' <summary>
    ''' Tells SHAddToRecentDocs whether its argument is an item ID list pointer or an ANSI path
    ''' string.
    ''' </summary>
    Private Enum eRecentDocsFlag As Integer
        SHARD_PIDL = &H1
        SHARD_PATHA = &H2
    End Enum

    Private Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    Private Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    ''' <summary>
    ''' The field order must match the Win32 WINDOWPLACEMENT layout, and Length must be set to its
    ''' marshalled size before GetWindowPlacement is called.
    ''' </summary>
    Private Structure WINDOWPLACEMENT
        Dim Length As Integer
        Dim flags As Integer
        Dim showCmd As Integer
        Dim ptMinPosition As POINTAPI
        Dim ptMaxPosition As POINTAPI
        Dim rcNormalPosition As RECT
    End Structure

    ''' <summary>
    ''' A Declare with no charset modifier marshals strings as ANSI, which matches the SHARD_PATHA
    ''' flag used by AddToRecentDocs.
    ''' </summary>
    Private Declare Sub SHAddToRecentDocs Lib "Shell32.dll" (ByVal aiFlags As eRecentDocsFlag, ByVal asFile As String)
    Private Declare Function GetWindowPlacement Lib "user32.dll" (ByVal hwnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Integer
    Private Declare Function BitBlt Lib "gdi32.dll" (ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
    Private Declare Function GetWindowDC Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    <DllImport("user32.dll", EntryPoint:="GetForegroundWindow", SetLastError:=True)> _
    Private Shared Function GetForegroundWindow() As IntPtr
    End Function

#Region " Message Tools "

    Private Declare Function SendMessageInt32 Lib "user32.dll" Alias "SendMessageW" (ByVal hwnd As IntPtr, ByVal wMsg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    ''' <summary>
    ''' The Unicode modifier marshals the string as UTF-16, matching the wide SendMessageW entry
    ''' point; the IntPtr overload above passes no strings, so its charset does not matter.
    ''' </summary>
    Private Declare Unicode Function SendMessageInt32 Lib "user32.dll" Alias "SendMessageW" (ByVal hwnd As IntPtr, ByVal wMsg As UInteger, ByVal wParam As IntPtr, ByVal lParam As String) As IntPtr


#End Region

#End Region

#Region " Structure "

    Private Sub New()
    End Sub

#End Region

#Region " Methods "

#Region " Graphic Methods "

    ''' <summary>
    ''' Copies from the control's window DC, which includes borders and caption, into the bitmap's
    ''' top-left corner, limited to the bitmap's size. Here liDestDC is the BitBlt source and
    ''' liSrcDC the bitmap target. Any exception returns False.
    ''' </summary>
    Public Shared Function ControlToBitmap(ByVal aoControl As Control, ByVal aoBitmap As Drawing.Bitmap) As Boolean
        Try
            Dim loGraphic As Drawing.Graphics = Drawing.Graphics.FromImage(aoBitmap)

            Dim liDestDC As IntPtr = GetWindowDC(aoControl.Handle)
            Dim liSrcDC As IntPtr = loGraphic.GetHdc
            BitBlt(liSrcDC, 0, 0, aoBitmap.Width, aoBitmap.Height, liDestDC, 0, 0, SRCCOPY)
            ' Both DCs are released before Dispose, because GetHdc keeps the Graphics locked until
            ' ReleaseHdc.
            ReleaseDC(aoControl.Handle, liDestDC)
            loGraphic.ReleaseHdc(liSrcDC)

            loGraphic.Dispose()

            Return True

        Catch ex As Exception
            Return False

        End Try

    End Function

#End Region

#Region " Control Methods "

#Region " Clear "

    ''' <summary>
    ''' Loops backwards because disposing a control removes it from its parent's collection, which
    ''' shifts the indexes of later items.
    ''' </summary>
    Public Shared Sub ClearControls(ByVal aoControls As Control.ControlCollection)
        For liCnt As Integer = aoControls.Count - 1 To 0 Step -1
            aoControls.Item(liCnt).Dispose()
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Searches depth-first, checking each control before its children, and returns the first name
    ''' match, or Nothing if there is none.
    ''' </summary>
    Public Shared Function FindControl(ByVal controls As System.Windows.Forms.Control.ControlCollection, ByVal ctrlName As String) As System.Windows.Forms.Control
        For Each ctrl As System.Windows.Forms.Control In controls
            If ctrl.Name = ctrlName Then
                Return ctrl
            End If

            Dim innerCtrl As System.Windows.Forms.Control = FindControl(ctrl.Controls, ctrlName)

            If innerCtrl IsNot Nothing Then
                Return innerCtrl
            End If
        Next

        Return Nothing
    End Function

#Region " Dialog Box "

    Public Shared Function ShowMessageBox( _
                ByVal owner As IWin32Window, _
                ByVal text As String, _
                ByVal caption As String, _
                ByVal buttons As MessageBoxButtons, _
                ByVal icon As MessageBoxIcon) _
            As DialogResult

        'Support of RTL
        If IsRightToLeft(owner) Then
            ' Right-to-left owners get right-aligned text with RTL reading; otherwise the default
            ' button is Button1 (value 0) and no options are set.
            Return MessageBox.Show(owner, text, caption, buttons, icon, MessageBoxDefaultButton.Button1, MessageBoxOptions.RightAlign Or MessageBoxOptions.RtlReading)
        Else
            Return MessageBox.Show(owner, text, caption, buttons, icon, CType(0, MessageBoxDefaultButton), Nothing)
        End If

    End Function

    ''' <summary>
    ''' A control owner's own RightToLeft setting decides; any other owner, Nothing included, falls
    ''' back to the current UI culture's text direction.
    ''' </summary>
    Private Shared Function IsRightToLeft(ByVal owner As IWin32Window) As Boolean
        Dim ctrl As Control = TryCast(owner, Control)

        If ctrl IsNot Nothing Then
            Return (ctrl.RightToLeft = RightToLeft.Yes)
        Else
            Return System.Globalization.CultureInfo.CurrentUICulture.TextInfo.IsRightToLeft
        End If
    End Function


#End Region

#End Region

#Region " Window APIs "

    Public Shared Function SendMessage _
                    ( _
                ByVal aiHandle As IntPtr, _
                ByVal aiMessage As Integer, _
                ByVal WParam As IntPtr, _
                ByVal LParam As IntPtr _
                    ) _
                As IntPtr

        ' The Integer message code is converted to UInteger to match the native signature.
        Return SendMessageInt32(aiHandle, CType(aiMessage, UInteger), WParam, LParam)

    End Function

    Public Shared Function SendMessage _
                    ( _
                ByVal aiHandle As IntPtr, _
                ByVal aiMessage As Integer, _
                ByVal WParam As IntPtr, _
                ByVal LParam As String _
                    ) _
                As IntPtr

        Return SendMessageInt32(aiHandle, CType(aiMessage, UInteger), WParam, LParam)

    End Function

#End Region

#Region " Taskbar Methods "

    ''' <summary>
    ''' Returns IntPtr.Zero, the value of Nothing for IntPtr, if the native call throws.
    ''' </summary>
    Friend Shared Function FindForegroundWindow() As IntPtr

        Try
            Return GetForegroundWindow()

        Catch ex As Exception
            Return Nothing

        End Try

    End Function

#End Region

    Public Shared Sub AddToRecentDocs(ByVal asFile As String)

        SHAddToRecentDocs(eRecentDocsFlag.SHARD_PATHA, asFile)

    End Sub

#Region " Size Methods "

    ''' <summary>
    ''' Converts inches to pixels per axis using that control's DPI: for example, 3 by 2 inches at
    ''' 96 DPI gives 288 by 192 px.
    ''' </summary>
    Public Shared Sub SetSize(ByVal aoControl As System.Windows.Forms.Control, ByVal afWidthInches As Single, ByVal afHeightInches As Single)
        Using loGraphics As System.Drawing.Graphics = aoControl.CreateGraphics
            aoControl.Size = New System.Drawing.Size(CType(afWidthInches * loGraphics.DpiX, Integer), CType(afHeightInches * loGraphics.DpiY, Integer))
        End Using
    End Sub


    ''' <summary>
    ''' rcNormalPosition is the restored position, even when the window is minimized or maximized.
    ''' RECT edges become a width and height: Left 100 and Right 500 give width 400. On failure or
    ''' an exception the function falls through, returns False, and leaves aoRectangle unchanged.
    ''' </summary>
    Public Shared Function GetWindowNormalBounds(ByVal aiHandle As IntPtr, ByRef aoRectangle As Drawing.Rectangle) As Boolean
        Dim loWindowPlacement As WINDOWPLACEMENT
        loWindowPlacement.Length = Marshal.SizeOf(GetType(WINDOWPLACEMENT))
        Try
            If GetWindowPlacement(aiHandle, loWindowPlacement) <> 0 Then
                With loWindowPlacement.rcNormalPosition
                    aoRectangle = New System.Drawing.Rectangle(.Left, .Top, .Right - .Left, .Bottom - .Top)
                    Return True
                End With
            End If
        Catch ex As Exception
        End Try
    End Function

#End Region

#End Region

End Class
