using System.Windows;
using System.Windows.Input;

namespace ZaldaTix.Clarity.Effects
{
    /// <summary>
    /// None means no picking; PickContrast picks a pixel for contrast.
    /// </summary>
    public enum ColorPickerMode : int
    {
        None,
        PickContrast,
    }

    public interface IPicker : IDisposable { }

    /// <summary>
    /// Forwards mouse positions over the image to subscribers of MouseMove. Owner is the command
    /// that created it.
    /// </summary>
    public class Picker : IPicker
    {
        private bool _IsDisposed;

        #region Events
        /// <summary>
        /// Occurs when the mouse moves over the image.
        /// </summary>
        public event EventHandler<PixelDataEventArgs>? MouseMove;
        #endregion

        public ICommand? Owner { get; }

        public Picker(ICommand? Owner)
        {
            this.Owner = Owner;
        }

        /// <summary>
        /// Executed when Mouse.Move event is raised.
        /// </summary>
        /// <param name="imagePixelPoint">X and Y image pixel coordinates.</param>
        public void OnMouseMove(Point? imagePixelPoint)
        {
            // Occurs when the mouse moves over the image.
            MouseMove?.Invoke(this, new PixelDataEventArgs(imagePixelPoint));
        }

        #region IDisposable implementation
        /// <summary>
        /// Only flips the disposed flag; nothing is released, and repeat calls do nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if(!_IsDisposed)
            {
                _IsDisposed = true;
            }
        }

        // This code added to correctly implement the disposable pattern.
        public void Dispose()
        {
            // Do not change this code. Put cleanup code in Dispose(bool disposing) above.
            Dispose(true);
        }
        #endregion
    }

    public class PixelDataEventArgs : EventArgs
    {
        /// <summary>
        /// Image Pixel location.
        /// </summary>
        public Point? Point { get; }
       
        /// <summary>
        /// A null point stands for a mouse position that does not map onto an image pixel.
        /// </summary>
        public PixelDataEventArgs(Point? imagePixelPoint)
        {
            Point = imagePixelPoint;
        }
    }
}
