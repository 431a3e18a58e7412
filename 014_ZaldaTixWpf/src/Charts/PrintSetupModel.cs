namespace ZaldaTix.Wpf.Charts
{
    /// <summary>
    /// Holds one model per strategy so each keeps its own entries while the user switches between
    /// them.
    /// </summary>
    public class PrintSetupModel
    {
        /// <summary>
        /// Scale the image to print on the number of pages specified in 
        /// the page count
        /// </summary>
        public bool ScaleByPageCount { get; set; }

        /// <summary>
        /// Scale the image to take up pages of specific sizes
        /// </summary>
        public bool ScaleByPageSize { get; set; }

        /// <summary>
        /// Model used when printing by page count
        /// </summary>
        public PrintByPageCountModel PrintByPageCountModel { get; set; }

        /// <summary>
        /// Model used when printing by page size
        /// </summary>
        public PrintByPageSizeModel PrintByPageSizeModel { get; set; }

        /// <summary>
        /// The selected print strategy 
        /// </summary>
        public PrintStrategyModel SelectedStrategy
        {
            get
            {
                // Page count wins when both flags are set; with neither set there is no strategy
                // and null is returned.
                if (ScaleByPageCount)
                {
                    return PrintByPageCountModel;
                }
                else if (ScaleByPageSize)
                {
                    return PrintByPageSizeModel;
                }

                return null;
            }
        }

        /// <summary>
        /// Default constructor to set up a default state.
        /// </summary>
        public PrintSetupModel()
        {
            PrintByPageCountModel = new PrintByPageCountModel();
            PrintByPageSizeModel = new PrintByPageSizeModel();
            // Starting on page count means SelectedStrategy is never null for a newly made model.
            ScaleByPageCount = true;
        }
    }
}
