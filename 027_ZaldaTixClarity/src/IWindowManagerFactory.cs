/*
 * Contract for creating an IWindowManager bound to a given WPF Window.
 */
using System.Windows;

namespace ZaldaTix.Clarity
{
    public interface IWindowManagerFactory
    {
        IWindowManager Create(Window window);
    }
}
