using System.Drawing;

namespace FenveDor.Photo
{
    /// <summary>
    /// A photo that is opened and closed around access to Image, with its position data.
    /// </summary>
    public interface IPhoto
    {
        /// <summary>
        /// Raw image access.
        /// </summary>
        Image Image { get; }

        /// <summary>
        /// The GPS entry closest to the photo for lat/lon assist.
        /// </summary>
        GPSPoint GPS { get; }

        string CameraDirection { get; }

        double Distance { get; }

        /// <summary>
        /// Open must come before reading Image.
        /// </summary>
        void Open();
        void Close();
    }
}
