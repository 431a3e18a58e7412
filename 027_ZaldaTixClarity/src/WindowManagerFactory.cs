/*
 * Builds a window manager from the Win32 handle behind a WPF window. The handle is zero until the
 * window's source exists.
 */
using System.Windows;
using System.Windows.Interop;

namespace ZaldaTix.Clarity
{
    public class WindowManagerFactory : IWindowManagerFactory
    {
        public IWindowManager Create(Window window)
        {
            return new WindowManager(new WindowInteropHelper(window).Handle);
        }
    }
}
