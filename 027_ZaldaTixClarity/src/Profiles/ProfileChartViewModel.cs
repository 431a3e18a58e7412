/*
 * Holds one profile chart's data points and titles, which are fixed at creation, plus an
 * observable zoom factor that the view changes in whole steps.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using System.Collections.Generic;
using System.Windows;

namespace ZaldaTix.Clarity.Profiles
{
    public class ProfileChartViewModel : ObservableObject
    {
        public IReadOnlyCollection<ChartDataPoint>? DataPoints { get; init; } 

        public string Title { get; init; } = "";

        public string XAxisTitle { get; init; } = "";

        public string YAxisTitle { get; init; } = "";

        private Size _zoom = new(1, 1);

        public Size Zoom 
        { 
            get => _zoom;

            set => SetProperty(ref _zoom, value);
        }

        public void ZoomIn()
        {
            double w = Zoom.Width + 1;
            double h = Zoom.Height + 1;
            Zoom = new(w, h);
        }

        /// <summary>
        /// Each axis drops by 1 but never below 1. For example, (3, 1) becomes (2, 1) and (1, 1)
        /// stays (1, 1).
        /// </summary>
        public void ZoomOut()
        {
            double w = Math.Max(1, Zoom.Width - 1);
            double h = Math.Max(1, Zoom.Height - 1);
            Zoom = new(w, h);
        }
    }
}
