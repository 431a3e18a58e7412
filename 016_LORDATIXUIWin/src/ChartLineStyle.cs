/*
 * A serializable record of one chart line's colour, dash pattern and thickness.
 */
using System;
using System.Drawing;

namespace LORDATIX.UI.Win
{
   [Serializable]
   public sealed class ChartLineStyle
   {
      public int Thickness { get; set; }

      public Color Color { get; set; }

      public eChartLinePattern Pattern { get; set; }
   }
}
