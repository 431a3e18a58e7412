namespace ZaldaTix.Wpf.Charts
{
    /// <summary>
    /// Base of all print strategy model classes
    /// </summary>
    public abstract class PrintStrategyModel
    {
        /// <summary>
        /// Provides access to the horizontal page count
        /// </summary>
        public virtual int HorizontalPageCount { get; set; }

        /// <summary>
        /// Provides access to the vertical page count
        /// </summary>
        public virtual int VerticalPageCount { get; set; }

        /// <summary>
        /// Provides access to the data height
        /// </summary>
        public virtual double DataHeight { get; set; }

        /// <summary>
        /// Provides access to the data width
        /// </summary>
        public virtual double DataWidth { get; set; }

        /// <summary>
        /// Provides access to the height of the output page
        /// </summary>
        public double PageHeight { get; set; }

        /// <summary>
        /// Provides access to the width of the output page
        /// </summary>
        public double PageWidth { get; set; }
        
        /// <summary>
        /// Provides access to the data height per page
        /// </summary>
        public virtual double DataHeightPerPage { get; set; }

        /// <summary>
        /// Provides access to the data width per page
        /// </summary>
        public virtual double DataWidthPerPage { get; set; }
    }
}
