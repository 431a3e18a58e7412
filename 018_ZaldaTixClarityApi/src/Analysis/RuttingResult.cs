namespace ZaldaTix.Clarity.Api.Analysis
{
    /// <summary>Rut depths of one transverse profile, in its elevation unit; NaN where not measured.</summary>
    public readonly struct RuttingResult
    {
        public RuttingResult(float innerRutDepth, float outerRutDepth, float centerRutDepth)
        {
            InnerRutDepth = innerRutDepth;
            OuterRutDepth = outerRutDepth;
            CenterRutDepth = centerRutDepth;
        }

        public float InnerRutDepth { get; }
        public float OuterRutDepth { get; }
        public float CenterRutDepth { get; }
    }
}
