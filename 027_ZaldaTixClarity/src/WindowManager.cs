using System.Runtime.InteropServices;

namespace ZaldaTix.Clarity
{
    /// <summary>
    /// Reads and restores one window's placement through the Win32 placement calls.
    /// </summary>
    public class WindowManager : IWindowManager
    {
        // Show commands of the placement.
        private const int SW_SHOWNORMAL = 1;
        private const int SW_SHOWMINIMIZED = 2;

        /// <summary>
        /// Field order and sizes must match the Win32 WINDOWPLACEMENT layout.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct WINDOWPLACEMENT
        {
            public int length;
            public int flags;
            public int showCmd;
            public int minX, minY;
            public int maxX, maxY;
            public int left, top, right, bottom;
        }

        [DllImport("user32.dll", SetLastError = true)]
        private static extern bool GetWindowPlacement(IntPtr hWnd, ref WINDOWPLACEMENT lpwndpl);

        [DllImport("user32.dll", SetLastError = true)]
        private static extern bool SetWindowPlacement(IntPtr hWnd, ref WINDOWPLACEMENT lpwndpl);

        private IntPtr Handle { get; }

        public WindowManager(IntPtr hwnd)
        {
            Handle = hwnd;
        }

        /// <summary>
        /// A window saved minimized is restored as a normal window, so it does not start hidden.
        /// </summary>
        public bool RestorePlacement(WindowPlacement placement)
        {
            var native = new WINDOWPLACEMENT
            {
                length = Marshal.SizeOf<WINDOWPLACEMENT>(),
                flags = 0,
                showCmd = placement.ShowCmd == SW_SHOWMINIMIZED ? SW_SHOWNORMAL : placement.ShowCmd,
                minX = placement.MinPositionX,
                minY = placement.MinPositionY,
                maxX = placement.MaxPositionX,
                maxY = placement.MaxPositionY,
                left = placement.NormalLeft,
                top = placement.NormalTop,
                right = placement.NormalRight,
                bottom = placement.NormalBottom
            };
            return Handle != IntPtr.Zero && SetWindowPlacement(Handle, ref native);
        }

        public bool GetPlacement(out WindowPlacement placement)
        {
            var native = new WINDOWPLACEMENT { length = Marshal.SizeOf<WINDOWPLACEMENT>() };
            bool read = Handle != IntPtr.Zero && GetWindowPlacement(Handle, ref native);
            placement = new WindowPlacement
            {
                Flags = native.flags,
                ShowCmd = native.showCmd,
                MinPositionX = native.minX,
                MinPositionY = native.minY,
                MaxPositionX = native.maxX,
                MaxPositionY = native.maxY,
                NormalLeft = native.left,
                NormalTop = native.top,
                NormalRight = native.right,
                NormalBottom = native.bottom
            };
            return read;
        }
    }
}
