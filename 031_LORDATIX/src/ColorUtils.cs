/*
 * Color helpers that map a packed ARGB integer to a named System.Drawing color, search the whole
 * RGB cube for a contrasting color, and test whether two colors contrast. Both contrast methods
 * score a pair by its summed channel difference and by a weighted brightness from
 * GetColorBrightness. Named-color matches found through reflection are kept in a static dictionary
 * shared by all callers.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;

namespace LORDATIX
{
	public static class ColorUtils
	{
		#region Constants and Fields

		private static readonly Dictionary<int, Color> ColorCache = new Dictionary<int, Color>();

		#endregion

		#region Methods (5) 

		// Public Methods (3) 

		public static Color GetKnownColor(int aiRGB)
		{
			Color result;
			// aiRGB is compared against ToArgb, so it includes alpha: opaque red is 0xFFFF0000 as
			// an int. Only matches are cached; an unmatched value falls back to Color.FromArgb on
			// every call.
			if(!ColorCache.TryGetValue(aiRGB, out result))
			{
				foreach(PropertyInfo value in typeof(Color).GetProperties(BindingFlags.Static | BindingFlags.Public))
				{
					Color loColor = Color.FromName(value.Name);
					if(loColor.ToArgb() == aiRGB)
					{
						result = loColor;
						ColorCache.Add(aiRGB, result);
						break;
					}
				}
				// When the key is absent, TryGetValue leaves result as the default Color, which is
				// Empty, so this detects that no name matched.
				if(result.IsEmpty)
				{
					result = Color.FromArgb(aiRGB);
				}
			}
			return result;
		}

		public static Color FindBestContrastColor(Color aiColor)
		{
			int liRed = aiColor.R;
			int liGreen = aiColor.G;
			int liBlue = aiColor.B;
			double lfBrightness = GetColorBrightness(aiColor);
			ColorInfo loInfo = null;
			// Visits all 16,777,216 RGB triples, starting from black. A candidate replaces the
			// current best only when both its brightness difference and its channel difference are
			// strictly larger.
			for(int i = 0; i <= 255; i++)
			{
				for(int j = 0; j <= 255; j++)
				{
					for(int k = 0; k <= 255; k++)
					{
						int liColorDifference = Math.Abs((i - liRed)) + Math.Abs((j - liGreen)) + Math.Abs((k - liBlue));
						double lfBrightnessDifference = Math.Abs(GetColorBrightness(i, j, k) - lfBrightness);
						if(loInfo == null)
						{
							loInfo = new ColorInfo(Color.FromArgb(i, j, k), lfBrightnessDifference, liColorDifference);
						}
						else if(lfBrightnessDifference > loInfo.BrightnessDifference && liColorDifference > loInfo.ColorDifference)
						{
							loInfo = new ColorInfo(Color.FromArgb(i, j, k), lfBrightnessDifference, liColorDifference);
						}
					}
				}
			}
			if(loInfo == null)
			{
				return Color.Black;
			}
			return loInfo.Color;
		}

		public static bool IsGoodContrast(Color aoColor1, Color aoColor2)
		{
			bool lbRGB = false;
			bool lbBrightness = false;
			// Both tests must pass: channel differences must sum to over 500 of a possible 765,
			// and brightness must differ by more than 125. Black and yellow pass with 510 and
			// about 226.
			if(Math.Abs(Convert.ToInt32(aoColor1.R) - Convert.ToInt32(aoColor2.R)) + Math.Abs(Convert.ToInt32(aoColor1.G) - Convert.ToInt32(aoColor2.G)) + Math.Abs(Convert.ToInt32(aoColor1.B) - Convert.ToInt32(aoColor2.B)) > 500)
			{
				lbRGB = true;
			}
			if(Math.Abs(GetColorBrightness(aoColor1) - GetColorBrightness(aoColor2)) > 125)
			{
				lbBrightness = true;
			}
			if(lbRGB && lbBrightness)
			{
				return true;
			}
			return false;
		}

		// Private Methods (2) 

		private static double GetColorBrightness(Color aiColor)
		{
			// The weights 0.299, 0.587 and 0.114 give a brightness from 0 for black to 255 for
			// white.
			return 0.001 * (aiColor.R * 299 + aiColor.G * 587 + aiColor.B * 114);
		}

		private static double GetColorBrightness(int aiRed, int aiGreen, int aiBlue)
		{
			return 0.001 * (aiRed * 299 + aiGreen * 587 + aiBlue * 114);
		}

		#endregion

		#region Nested Types

		private sealed class ColorInfo
		{
			#region Properties (3)

			internal Color Color
			{
				get;
			}

			internal double BrightnessDifference
			{
				get;
			}

			internal int ColorDifference
			{
				get;
			}

			#endregion

			internal ColorInfo(Color aiColor, double afBrightnessDifference, int aiColorDifference)
			{
				Color = aiColor;
				BrightnessDifference = afBrightnessDifference;
				ColorDifference = aiColorDifference;
			}
		} //~ Class ColorInfo

		#endregion
	}//~ Class ColorUtils
}
