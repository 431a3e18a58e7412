/*
 * Holds one read-only X/Y pair of doubles for a chart.
 */
namespace ZaldaTix.Reports
{
   public class ChartDataPoint
   {
      public double X { get;}
      public double Y { get;}

      /// <summary>
      /// X and Y stay zero here and cannot be set later.
      /// </summary>
      public ChartDataPoint()
      {
      }

      public ChartDataPoint(double x, double y)
      {
         X = x;
         Y = y;
      }
   }
}
