namespace ZaldaTix.Clarity
{
    /// <summary>
    /// A window's state and restored bounds in screen pixels, kept in the view settings as JSON.
    /// </summary>
    public class WindowPlacement
    {
        public int Flags { get; set; }
        public int ShowCmd { get; set; }
        public int MinPositionX { get; set; }
        public int MinPositionY { get; set; }
        public int MaxPositionX { get; set; }
        public int MaxPositionY { get; set; }
        public int NormalLeft { get; set; }
        public int NormalTop { get; set; }
        public int NormalRight { get; set; }
        public int NormalBottom { get; set; }
    }
}
