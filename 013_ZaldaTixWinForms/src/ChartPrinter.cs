/*
 * Prints a chart across a grid of pages by moving the chart's axis window over the data, one
 * page-sized slice at a time. The constructor resets the axes to the starting bounds and hooks the
 * print document's events. BeginPrint reads the page size and per-page data spans, and each
 * PrintPage call shifts both axes to the next slice and draws it. EndPrint puts the starting
 * bounds back. Pages run left to right along a row, then move down to the next row.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using LORDATIX.UI.Win;
using ZaldaTix.Wpf;
using ZaldaTix.Wpf.Charts;
using C1.Win.C1Chart;

namespace ZaldaTix.WinForms
{
    /// <summary>
    /// Disposing the printer also disposes the chart passed to the constructor, so the chart must
    /// not be used after that.
    /// </summary>
    public class ChartPrinter : IDisposable
    {
        private readonly ChartEx _chart;
        private readonly PrintDocument _document;
        private readonly ZoomLevel _initialAxisBounds;
        private readonly PrintStrategyModel _strategy;

        /// <summary>
        /// The per-page data span and the origin for each axis are filled in by DocumentBeginPrint
        /// and read by every DocumentPrintPage call.
        /// </summary>
        private double _xIncrement = 0.0;
        private double _xStart;
        private double _yIncrement = 0.0;
        private double _yStart;
        /// <summary>
        /// These hold the 1-based column and row, in the page grid, of the page being printed.
        /// </summary>
        private int _currentHorizontalPage;
        private int _currentVerticalPage;
        private bool _disposedValue;

        public bool IsPrinting { get; private set; } = false;

        public ChartPrinter(PrintDocument document, ChartEx chart, ZoomLevel axisBounds, PrintStrategyModel strategy)
        {
            _chart = chart;
            _document = document;
            _initialAxisBounds = axisBounds;
            _strategy = strategy;

            // Because the window starts at the given bounds, the AxisX.Min and AxisY.Min values
            // read in DocumentBeginPrint are those bounds' minimums.
            _chart.ChartArea.AxisX.SetMinMax(_initialAxisBounds.MinX, _initialAxisBounds.MaxX);
            _chart.ChartArea.AxisY.SetMinMax(_initialAxisBounds.MinY, _initialAxisBounds.MaxY);

            // PrintDocument.Print raises BeginPrint once, then PrintPage once per page until
            // HasMorePages stays false, then EndPrint once.
            _document.BeginPrint += new PrintEventHandler(DocumentBeginPrint);
            _document.PrintPage += new PrintPageEventHandler(DocumentPrintPage);
            _document.EndPrint += new PrintEventHandler(DocumentEndPrint);
        }

        private void DocumentBeginPrint(object sender, PrintEventArgs e)
        {
            IsPrinting = true;

            // PrintableArea is measured in hundredths of an inch, and the page size is given to
            // the strategy before the per-page spans are read from it.
            _strategy.PageHeight = _document.DefaultPageSettings.PrintableArea.Height;
            _strategy.PageWidth = _document.DefaultPageSettings.PrintableArea.Width;

            _xIncrement = _strategy.DataWidthPerPage;
            _xStart = _chart.ChartArea.AxisX.Min;
            _yIncrement = _strategy.DataHeightPerPage;
            // The origins come from the current axis minimums, which both the constructor and the
            // previous EndPrint set to the starting bounds.
            _yStart = _chart.ChartArea.AxisY.Min;

            _currentHorizontalPage = 1;
            _currentVerticalPage = 1;
        }

        private void DocumentPrintPage(object sender, PrintPageEventArgs e)
        {
            // Update the axis boundaries.
            double minimumX = _xStart + _xIncrement * (_currentHorizontalPage - 1);
            // Page n starts n-1 spans past the origin, so with origin 0 and span 10, horizontal
            // page 3 shows X from 20 to 30. The Y axis is sliced the same way by row.
            _chart.ChartArea.AxisX.SetMinMax(minimumX, minimumX + _xIncrement);

            double minimumY = _yStart + _yIncrement * (_currentVerticalPage - 1);
            _chart.ChartArea.AxisY.SetMinMax(minimumY, minimumY + _yIncrement);

            // Sizing and annotation formatting happen only on the first page of a job, and later
            // pages reuse them.
            if (_currentHorizontalPage == 1 && _currentVerticalPage == 1)
            {
                // Integer division turns the margin bounds, which are in hundredths of an inch,
                // into whole inches, so a width of 650 gives 6.
                _chart.SetSize(e.MarginBounds.Width / 100, e.MarginBounds.Height / 100);
                _chart.UpdateImage();

                if (_chart.ChartArea.AxisX.AnnoFormat != FormatEnum.NumericGeneral)
                {
                    _chart.FormatAxisAnnotation(AxisIdEnum.X);
                }

                if (_chart.ChartArea.AxisY.AnnoFormat != FormatEnum.NumericGeneral)
                {
                    _chart.FormatAxisAnnotation(AxisIdEnum.Y);
                }
            }

            // Draw the chart upon the page.
            _chart.Draw(e.Graphics, e.MarginBounds);

            // Determine whether there are additional pages.
            if (_currentHorizontalPage < _strategy.HorizontalPageCount)
            {
                // The code finishes a row before moving down, so with 3 columns and 2 rows the
                // order is (1,1), (2,1), (3,1), (1,2), (2,2), (3,2). After the last page
                // HasMorePages keeps its default false, which ends the job.
                e.HasMorePages = true;
                _currentHorizontalPage++;
            }
            else if (_currentVerticalPage < _strategy.VerticalPageCount)
            {
                e.HasMorePages = true;
                _currentVerticalPage++;
                _currentHorizontalPage = 1;
            }
        }

        private void DocumentEndPrint(object sender, PrintEventArgs e)
        {
            IsPrinting = false;

            // Restore the starting bounds so that the next print job reads the same origin.
            _chart.ChartArea.AxisX.SetMinMax(_initialAxisBounds.MinX, _initialAxisBounds.MaxX);
            _chart.ChartArea.AxisY.SetMinMax(_initialAxisBounds.MinY, _initialAxisBounds.MaxY);
        }

        protected virtual void Dispose(bool disposing)
        {
            // The flag makes repeated Dispose calls harmless, and the chart is disposed only on
            // the explicit path, not from a finalizer.
            if (!_disposedValue)
            {
                if (disposing)
                {
                    // dispose managed state (managed objects)
                    _chart?.Dispose();
                }

                _disposedValue = true;
            }
        }

        public void Dispose()
        {
            // do not change this code. Put cleanup code in 'Dispose(bool disposing)' method
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
}
