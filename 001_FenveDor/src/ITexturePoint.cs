namespace FenveDor
{
    /// <summary>
    /// A single texture reading, with its raw value and converted values.
    /// </summary>
    public interface ITexturePoint
    {
        TextureTypes ConversionMethod { get; }

        bool IsAlarm { get; }

        bool IsEncoder { get; }

        ushort RawValue { get; }

        /// <summary>
        /// Converted value to USC or Metric
        /// </summary>
        double ValueInch { get; }

        /// <summary>
        /// Converted value to USC or Metric
        /// </summary>
        double ValueMillimeters { get; }
    }
}
