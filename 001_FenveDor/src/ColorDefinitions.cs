using System.Drawing;

namespace FenveDor
{
    /// <summary>
    /// Color Definitions for data display.
    /// </summary>
    /// <remarks>
    /// Windows Color Codes:  https://www.w3schools.com/colors/colors_names.asp
    ///<example>
    ///Dark Red      -  139, 000, 000
    ///Dark Blue     -  000, 000, 139
    ///Dark Green    -  000, 100, 000
    ///Dark Gold     -  184, 134, 011
    ///Dark Cyan     -  000, 139, 139
    ///Dark Magenta  -  139, 000, 139
    ///Dark Khaki    -  189, 183, 107
    ///</example>
    /// </remarks>
    public class ColorDefinitions
    {
        public static readonly Color SELECTED_ROW = Color.Fuchsia;

        public static readonly Color SPEED = Color.LightSeaGreen;
        public static readonly Color IGNORE = Color.SlateGray;
        public static readonly Color IGNORE_ALPHA = Color.FromArgb(192, IGNORE);
        public static readonly Color IGNORE_SELECTED = Color.Lime;

        public static readonly Color MARKER_GENERIC = Color.Gold;
        public static readonly Color MARKER_KEY = Color.Goldenrod;
        public static readonly Color MARKER_GPS = Color.YellowGreen;
        public static readonly Color MARKER_EQUATION = Color.FromArgb(69, 69, 69);
        public static readonly Color MARKER_BEGIN = Color.DarkGreen;
        public static readonly Color MARKER_END = Color.DarkRed;
        public static readonly Color MARKER_SELECTED = Color.Fuchsia;

        public static readonly Color WINDOW_EDGE = Color.Cyan;
        public static readonly Color ERROR = Color.DodgerBlue;
        public static readonly Color THRESHOLD = Color.Magenta;
        public static readonly Color DEFECTIVE = Color.DarkMagenta;
        public static readonly Color DEFECTIVE_TEXT = Color.AliceBlue;
        public static readonly Color GRIND = Color.Orange;
        public static readonly Color GRIND_WARNING = Color.OrangeRed;

        public static readonly Color CURVE_PREPOST = Color.DimGray;

        public static readonly Color PROFILE_REF = Color.FromArgb(240, Color.Fuchsia);

        /// <summary>
        /// Curve color array.
        /// The 7th (last) is a Khaki color.
        /// </summary>
        public static Color[] CurveColor =
            {   Color.DarkRed,
                Color.DarkBlue,
                Color.DarkGreen,
                Color.DarkGoldenrod,
                Color.DarkCyan,
                Color.DarkMagenta,
                Color.DarkKhaki
            };

        /// <summary>
        /// Curve index color array (selected).
        /// The 7th (last) is a Khaki color.
        /// </summary>
        public static Color[] CurveIndexColor = { Color.Red, Color.Blue, Color.Green, Color.Goldenrod,
                                                   Color.Cyan, Color.Magenta, Color.Khaki };

        /// <summary>
        /// Curve color array.
        /// The 7th (last) is a Khaki color.
        /// </summary>
        /// <returns> Curver Color with a low alpha.</returns>
        public static Color[] CurveDefectiveColor =
            {   Color.FromArgb(24, Color.DarkRed),
                Color.FromArgb(24, Color.DarkBlue),
                Color.FromArgb(24, Color.DarkGreen),
                Color.FromArgb(24, Color.DarkGoldenrod),
                Color.FromArgb(24, Color.DarkCyan),
                Color.FromArgb(24, Color.DarkMagenta),
                Color.FromArgb(24, Color.DarkKhaki)
            };

        /// <summary>
        /// Curve color array.
        /// The 7th (last) is a Khaki color.
        /// </summary>
        /// <returns> Curver Color with a low alpha.</returns>
        public static Color[] CurveDefectiveBorderColor =
            {   Color.FromArgb(48, Color.DarkRed),
                Color.FromArgb(48, Color.DarkBlue),
                Color.FromArgb(48, Color.DarkGreen),
                Color.FromArgb(48, Color.DarkGoldenrod),
                Color.FromArgb(48, Color.DarkCyan),
                Color.FromArgb(48, Color.DarkMagenta),
                Color.FromArgb(48, Color.DarkKhaki)
            };

        public static readonly Color TEXTBOX_OK = Color.White;
        public static readonly Color TEXTBOX_ERROR1 = Color.IndianRed;
        public static readonly Color TEXTBOX_ERROR2 = Color.LightCoral;
    }

    /// <summary>
    /// Color Definitions for data display on Darker colored background.
    /// </summary>
    /// <remarks>
    /// Windows Color Codes:  https://www.w3schools.com/colors/colors_names.asp
    ///<example>
    ///Dark Red      -  139, 000, 000
    ///Dark Blue     -  000, 000, 139
    ///Dark Green    -  000, 100, 000
    ///Dark Gold     -  184, 134, 011
    ///Dark Cyan     -  000, 139, 139
    ///Dark Magenta  -  139, 000, 139
    ///Dark Khaki    -  189, 183, 107
    ///</example>
    /// </remarks>
    public class DarkColorDefinitions
    {
        public static readonly Color PRE_POST_RUN_COLOR = Color.FromArgb(200, 193, 199, 195);
        public static readonly Color COLECTION_SOLID_COLOR = Color.FromArgb(26, 233, 26);
        public static readonly Color COLECTION_ALPHA_COLOR =
                                            Color.FromArgb(200, COLECTION_SOLID_COLOR);
        public static readonly Color COLECTION_TEXT_COLOR = Color.FromArgb(16, 162, 16);

        public static readonly Color TEXTURE_COLOR = Color.FromArgb(139, 191, 244);
        public static readonly Color TEXTURE_TEXT_COLOR = Color.FromArgb(22, 128, 233);

        public static readonly Color IMG_RANGE_COLOR = Color.FromArgb(233, 130, 28);
        public static readonly Color IMG_RANGE_TEXT_COLOR = Color.FromArgb(209, 115, 21);
        public static readonly Color IMG_INTENSITY_COLOR = Color.FromArgb(233, 28, 130);
        public static readonly Color IMG_RUT_COLOR = Color.FromArgb(128, 131, 28, 233);
        public static readonly Color IMG_LANE_COLOR = Color.FromArgb(28, 233, 230);

        public static readonly Color EVENT_COLOR = Color.FromArgb(242, 97, 196);

        public static readonly Color KEY_COLOR = Color.DodgerBlue;
        public static readonly Color EQ_COLOR = Color.Goldenrod;
        public static readonly Color IGNORE_COLOR = Color.OrangeRed;


        public static readonly Color ALPHA_BLEND_BLACK = Color.FromArgb(128, Color.Black);

        public static readonly Brush FOREGROUND = Brushes.White;
    }

    public class ButtonColorDefinitions
    {
        public static readonly Color AutoTriggerEnabledColor = Color.FromArgb(144, 180, 203);
        public static readonly Color EventArmedColor = Color.FromArgb(242, 105, 228);
        public static readonly Color IgnoredArmedColor = Color.FromArgb(255, 223, 153);
        public static readonly Color IgnoringColor = Color.FromArgb(245, 128, 102);
        public static readonly Color StartArmedColor = Color.FromArgb(123, 183, 141);
        public static readonly Color StopArmedColor = Color.FromArgb(231, 143, 136);
    }
}
