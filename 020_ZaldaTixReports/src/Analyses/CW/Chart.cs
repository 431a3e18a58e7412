/*
 * Static helpers that fill a ChartEx for three report charts: elevations against locations, a bar
 * chart of Psg by location, and a Psg versus ride-quality scatter with a trend line. Each method
 * follows the same order: suspend painting, initialize the chart from the template, load axis
 * titles and data only when the input is not null, then arrange elements, format both axis
 * annotations and resume painting. A null input therefore still produces an initialized chart with
 * no series. The profile chart copies arrays into its series, while the other two bind a data
 * source and name the fields each series reads.
 */
using System;
using System.Drawing;
using C1.Win.C1Chart;
using LORDATIX.UI.Win;

namespace ZaldaTix.Reports.Analyses.CW
{
    public static class Chart
    {
        public static void DrawProfile(ChartEx chart, ChartTemplate template, ProfileChartVM viewModel)
        {
            chart.SuspendPainting();
            chart.Initialize(true, template);
            if (viewModel != null)
            {
                chart.ChartArea.AxisX.Text = viewModel.XAxisTitle;
                chart.ChartArea.AxisY.Text = viewModel.YAxisTitle;

                ChartDataSeries series = chart.AddSeriesWithStyle();
                // X and Y are filled from two separate arrays, so Locations and Elevations must
                // pair up index by index to give matching points.
                series.X.CopyDataIn(viewModel.Locations);
                series.Y.CopyDataIn(viewModel.Elevations);
                // The styled series is added to group 0 explicitly, whereas the pseudo-gradient
                // chart creates its series directly through AddNewSeries on the list.
                chart.ChartGroups.Group0.ChartData.SeriesList.Add(series);
            }
            chart.ArrangeElements();
            chart.FormatAxisAnnotation(AxisIdEnum.X);
            chart.FormatAxisAnnotation(AxisIdEnum.Y);
            chart.ResumePainting();
        }

        public static void DrawPseudoGradient(ChartEx chart, ChartTemplate template, Psg results)
        {
            chart.SuspendPainting();
            chart.Initialize(true, template);
            if (results != null)
            {
                // Binding Items lets the series below read values by property name, so the strings
                // "Location" and "Psg" must match properties on the item type.
                chart.DataSource = results.Items;
                chart.ChartArea.AxisX.Text = results.LocationTitle;
                chart.ChartArea.AxisY.Text = results.PsgTitle;
                chart.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Bar;

                var series = chart.ChartGroups.Group0.ChartData.SeriesList.AddNewSeries();
                series.X.DataField = "Location";
                series.Y.DataField = "Psg";
            }

            chart.ArrangeElements();
            chart.FormatAxisAnnotation(AxisIdEnum.X);
            chart.FormatAxisAnnotation(AxisIdEnum.Y);
            chart.ResumePainting();
        }

        public static void DrawRideQuality(ChartEx chart, ChartTemplate template, RideQuality results)
        {
            chart.SuspendPainting();
            chart.Initialize(true, template);
            if (results != null)
            {
                chart.ChartArea.AxisX.Text = results.PsgTitle;
                // Pins the y axis to start at zero instead of following the smallest ride-quality
                // value.
                chart.ChartArea.AxisY.Min = 0;
                chart.ChartArea.AxisY.Text = results.RideQualityTitle;

                chart.DataSource = results.Items;
                chart.Legend.Visible = true;

                var series = chart.AddSeriesWithStyle();
                // The points stay out of the legend, so the legend made visible above carries only
                // the trend line entry.
                series.LegendEntry = false;
                // No connecting line, only dots, so the series draws as a scatter plot.
                series.LineStyle.Pattern = LinePatternEnum.None;
                series.SymbolStyle.OutlineColor = Color.DarkBlue;
                series.SymbolStyle.OutlineWidth = 1;
                series.SymbolStyle.Color = Color.LightSkyBlue;
                series.SymbolStyle.Shape = SymbolShapeEnum.Dot;
                series.SymbolStyle.Size = 8;
                series.X.DataField = "Psg";
                series.Y.DataField = "RideQuality";
                chart.ChartGroups.Group0.ChartData.SeriesList.Add(series);

                TrendLine trend = new TrendLine();
                // The trend is fitted to the series at index 0 of group 0's list.
                trend.SeriesIndex = 0;
                trend.LineStyle.Color = Color.Red;
                trend.LineStyle.Thickness = 2;
                chart.ChartGroups.Group0.ChartData.TrendsList.Add(trend);

                // Without regression statistics the trend is left out of the legend; otherwise its
                // entry shows R² with three decimals, e.g. an Rsq of 0.87654 gives "R² = 0.877".
                if (trend.RegressionStatistics == null)
                {
                    trend.LegendEntry = false;
                }
                else
                {
                    trend.LegendEntry = true;
                    trend.Text = String.Format("R² = {0:n3}", trend.RegressionStatistics.Rsq);
                }
            }
            chart.ArrangeElements();
            chart.FormatAxisAnnotation(AxisIdEnum.X);
            chart.FormatAxisAnnotation(AxisIdEnum.Y);
            chart.ResumePainting();
        }
    }
}
