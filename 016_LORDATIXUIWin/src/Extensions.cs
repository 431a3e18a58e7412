/*
 * Converts System.Drawing colours to WPF Media colours, computes hue, saturation and lightness of
 * a Media colour, and packs one into an ARGB integer.
 */
using System.Windows.Media;

namespace LORDATIX.UI.Win
{
   public static class Extensions
   {
      public static Color ToMediaColor(this System.Drawing.Color aoValue)
      {
         return Color.FromArgb(aoValue.A, aoValue.R, aoValue.G, aoValue.B);
      }

      /// <summary>
      /// Lightness is the mean of the largest and smallest channel, so pure red gives (1 + 0) / 2 =
      /// 0.5.
      /// </summary>
      public static float GetBrightness(this Color aoColor)
      {
         // normalize red, green, blue values
         float r = (float)(aoColor.R / 255.0);
         float g = (float)(aoColor.G / 255.0);
         float b = (float)(aoColor.B / 255.0);

         float max = r;
         float min = r;

         if (g > max) max = g;
         if (b > max) max = b;

         if (g < min) min = g;
         if (b < min) min = b;

         return (max + min) / 2;
      }

      public static float GetHue(this Color aoColor)
      {
         // Greys return 0 early, because delta would be zero below. Otherwise the result is in
         // degrees from 0 up to 360; pure green gives 2 * 60 = 120.
         if (aoColor.G == aoColor.R && aoColor.G == aoColor.B) return 0.0f;

         float r = (float)(aoColor.R / 255.0);
         float g = (float)(aoColor.G / 255.0);
         float b = (float)(aoColor.B / 255.0);
         float liValue = 0;
         float max = r;
         float min = r;
         if (g > max) max = g;
         if (b > max) max = b;

         if (g < min) min = g;
         if (b < min) min = b;

         float delta = max - min;
         if (r == max)
         {
            liValue = (g - b) / delta;
         }
         else if (g == max)
         {
            liValue = 2 + (b - r) / delta;
         }
         else if (b == max)
         {
            liValue = 4 + (r - g) / delta;
         }

         liValue *= 60.0f;
         if (liValue < 0.0f) liValue += 360.0f;
         return liValue;
      }

      public static float GetSaturation(this Color aoColor)
      {
         float r = (float)(aoColor.R / 255.0); // normalize to 0 - 1 
         float g = (float)(aoColor.G / 255.0);
         float b = (float)(aoColor.B / 255.0);

         float max = r;
         float min = r;

         if (g > max) max = g;
         if (b > max) max = b;

         if (g < min) min = g;
         if (b < min) min = b;
         float liValue = 0;

         // Greys keep 0. The divisor depends on whether lightness is above one half; pure red
         // gives 1 / 1 = 1.
         if (max != min)
         {
            if ((max + min) / 2.0f > 0.5)
               liValue = (max - min) / (2 - max - min);
            else
               liValue = (max - min) / (max + min);
         }
         return liValue;
      }

      /// <summary>
      /// With A of 128 or more, the alpha lands in the sign bit and the result is negative.
      /// </summary>
      public static int ToARGB(this Color aoValue)
      {
         // format is 0xAARRGGBB
         return (aoValue.A << 24) + (aoValue.R << 16) + (aoValue.G << 8) + (aoValue.B);
      }
   }
}
