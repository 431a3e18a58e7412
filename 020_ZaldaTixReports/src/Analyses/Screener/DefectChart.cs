/*
 * Draws a screener defect chart from a DefectChartVM onto a ChartEx. The elevation profile becomes
 * a line series, and each defect becomes a sandy brown rectangular alarm zone spanning the
 * elevation range. An optional horizontal threshold line is added, along with a series holding no
 * data that gives the zones a legend entry. DrawChart calls the other methods between
 * SuspendPainting and ResumePainting, then arranges the chart and formats the axis annotation.
 */
using System.Globalization;
using C1.Win.C1Chart;
using LORDATIX.Profiles;
using ZaldaTix.Common;
using LORDATIX.Units;
using ZaldaTix.Languages;
using System.Collections.Generic;
using LORDATIX.UI.Win;

namespace ZaldaTix.Reports.Analyses.Screener
{
    public class DefectChart
    {
        public static void DrawChart(ChartEx chart, DefectChartVM viewModel, ChartTemplate template)
        {
            chart.SuspendPainting();
            chart.Initialize(true, template);
            chart.Legend.Visible = true;

            if (viewModel != null)
            {
                #region Horizontal Axis

                chart.ChartArea.AxisX.Text = viewModel.XTitle;
                #endregion

                #region Vertical Axis
                chart.ChartArea.AxisY.Text = viewModel.YTitle;
                #endregion

                #region Secondary Vertical Axis
                // The secondary axis is fixed to 0 to 1 and hidden. A label attached at Y 1.0 in
                // the second chart group, as ShowEventMarkers does, therefore sits at the top of
                // the plot.
                chart.ChartArea.AxisY2.Max = 1.0;
                chart.ChartArea.AxisY2.Min = 0.0;
                chart.ChartArea.AxisY2.Visible = false;
                #endregion

                // The profile, zones, threshold and legend entry are drawn only when there is at
                // least one defect. With none, the chart keeps only its axis titles and legend.
                if (viewModel.Defects.Count > 0)
                {
                    DrawProfile(chart, viewModel.Locations, viewModel.Elevations, viewModel.ProfileTitle);
                    DrawDefects(chart.ChartArea.PlotArea.AlarmZones, viewModel.YMin, viewModel.YMax, viewModel.Defects);

                    if (viewModel.HasThreshold)
                    {
                        DrawThreshold(chart.ChartGroups.Group0.ChartData.SeriesList, viewModel.XMin, viewModel.XMax, viewModel.Threshold);
                    }
                    AddDefectsLegend(chart.ChartGroups.Group0.ChartData.SeriesList, viewModel.DefectTitle);
                }
            }
            // Layout and axis formatting run after all series are added, whether or not anything
            // was drawn.
            chart.ArrangeElements();

            chart.FormatAxisAnnotation(AxisIdEnum.X);
            chart.FormatAxisAnnotation(AxisIdEnum.Y);
            chart.ResumePainting();
        }

        static void DrawProfile(ChartEx chart, double[] locations, double[] elevations, string title)
        {
            ChartDataSeries series = chart.AddSeriesWithStyle();
            series.Label = title;

            series.X.CopyDataIn(locations);
            series.Y.CopyDataIn(elevations);
        }

        /// <summary>
        /// Adds the new defects to the alarm zone collection (alarmZones)
        /// </summary>
        /// <param name="alarmZones">The instance to add new zones to</param>
        /// <param name="yMin">The lower-bound for the y of each zone.</param>
        /// <param name="yMax">The upper-bound for the y of each zone.</param>
        /// <param name="defects">The defects to draw as zones.</param>
        public static void DrawDefects(AlarmZonesCollection alarmZones, double yMin, double yMax, IEnumerable<DefectItem> defects)
        {
            // Clearing first makes each call replace the zones instead of adding to those from an
            // earlier chart.
            alarmZones.Clear();

            foreach (var item in defects)
            {
                // Each zone spans the defect's start to stop location on x, and yMin to yMax on y,
                // which is the whole elevation range passed in.
                AddDefectLocation(alarmZones, item.StartLocation, yMin, item.StopLocation, yMax);
            }
        }

        private static void AddDefectLocation(AlarmZonesCollection aZones, double aMinX, double aMinY, double aMaxX, double aMaxY)
        {
            var newZone = new AlarmZone();
            // The name is the count before adding, so zones are named 0, 1, 2 in the order they
            // are added.
            newZone.Name = aZones.Count.ToString(CultureInfo.InvariantCulture);
            newZone.BackColor = System.Drawing.Color.SandyBrown;
            newZone.ForeColor = System.Drawing.Color.SandyBrown;
            newZone.Shape = AlarmZoneShapeEnum.Rectangle;
            newZone.NearExtent = aMinX;
            newZone.FarExtent = aMaxX;
            newZone.LowerExtent = aMinY;
            newZone.UpperExtent = aMaxY;
            newZone.Visible = true;
            aZones.Add(newZone);
        }

        private static void AddDefectsLegend(ChartDataSeriesCollection series, string name)
        {
            // This series gets no data, so it draws no line. Its sandy brown style only supplies a
            // legend entry matching the zones' colour.
            var newSeries = series.AddNewSeries();
            newSeries.Label = name;
            newSeries.LegendEntry = true;
            newSeries.LineStyle.Color = System.Drawing.Color.SandyBrown;
            newSeries.LineStyle.Thickness = 2;
            newSeries.SymbolStyle.Shape = SymbolShapeEnum.None;
        }

        public static void DrawThreshold(ChartDataSeriesCollection seriesCollection, double minX, double maxX, double threshold)
        {
            var chartDataSeries = new ChartDataSeries();
            chartDataSeries.SymbolStyle.Shape = SymbolShapeEnum.None;
            chartDataSeries.LineStyle.Thickness = 2;
            chartDataSeries.LineStyle.Color = System.Drawing.Color.Red;
            chartDataSeries.Label = "Threshold";

            // Two points make a horizontal line across the x range. For example, minX 0, maxX 2.5
            // and threshold 0.3 give the points (0, 0.3) and (2.5, 0.3).
            chartDataSeries.X.CopyDataIn(new double[] { minX, maxX });
            chartDataSeries.Y.CopyDataIn(new double[] { threshold, threshold });

            seriesCollection.Add(chartDataSeries);
        }
    }
}
