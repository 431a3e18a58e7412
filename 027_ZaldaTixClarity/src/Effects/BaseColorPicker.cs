/*
 * Base for effects that take mouse input over the image: its mouse hooks do nothing unless
 * overridden, and zoom-out stays allowed unless a subclass turns it off.
 */
using System.Windows.Ink;

namespace ZaldaTix.Clarity.Effects
{
    public abstract class BaseColorPicker : ObservableEffect
    {
        public virtual void OnMouseMove(MouseMoveInfo args)
        {
        }

        public virtual void OnMouseDown()
        {
        }

        public virtual bool EnableZoomOut
        {
            get => true;
        }
    }

    /// <summary>
    /// Carries the image-pixel point handed to OnMouseMove.
    /// </summary>
    public class MouseMoveInfo
    {
        /// <summary>
        /// Image Pixel location.
        /// </summary>
        public System.Windows.Point MouseLocation { get; }

        public MouseMoveInfo(System.Windows.Point mouseLoc)
        {
            MouseLocation = mouseLoc;
        }

    }
}
