namespace LORDATIX.UI.Win
{
    /// <summary>
    /// The available line patterns in a chart.
    /// </summary>
    public enum eChartLinePattern
    {
        /// <summary>
        /// Dash pattern.
        /// </summary>
        Dash = 1,
        /// <summary>
        /// Dash-dot pattern.
        /// </summary>
        DashDot = 3,
        /// <summary>
        /// Dash-dot-dot pattern.
        /// </summary>
        DashDotDot = 4,
        /// <summary>
        /// Dotted pattern.
        /// </summary>
        Dot = 2,
        /// <summary>
        /// No line is rendered.
        /// </summary>
        None = 5,
        /// <summary>
        /// Solid line.
        /// </summary>
        Solid = 0
    }
}
