' Event record laid out sequentially, with fixed 256-character strings, so it can be marshalled to
' and from unmanaged code. AddEvent writes the trimmed message and title, with the event type, to
' the application event log. miID is not used there.
Imports System.Runtime.InteropServices
Imports LORDATIX.EventLogger

<StructLayout(LayoutKind.Sequential)> _
Friend Structure FortranEvent
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)> _
    Public msTitle As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)> _
    Public msMessage As String
    Public miID As Integer
    Public meEventType As LORDATIX.EventLogger.eEventType

    Friend Sub AddEvent()
        Application.EventLog.AddError(Me.msMessage.Trim, String.Empty, String.Empty, Me.meEventType, Me.msTitle.Trim, String.Empty)
    End Sub

End Structure
