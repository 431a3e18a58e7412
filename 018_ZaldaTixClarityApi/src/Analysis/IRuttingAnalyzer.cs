namespace ZaldaTix.Clarity.Api.Analysis
{
    public interface IRuttingAnalyzer
    {
        /// <summary>The lane's inside edge, in metres from the row's first sample.</summary>
        double InnerEdgeDistance { get; set; }

        /// <summary>The lane's outside edge, in metres from the row's first sample.</summary>
        double OuterEdgeDistance { get; set; }

        RuttingResult CalculateRutDepth(float[] row);
    }
}
