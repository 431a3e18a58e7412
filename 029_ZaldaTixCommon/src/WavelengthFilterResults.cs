using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common
{
    /// <summary>
    /// Holds one filter run's output as registered properties, so both arrays and both indices
    /// travel together with their units.
    /// </summary>
    public sealed class WavelengthFilterResults : TGClass
    {
        /// <summary>
        /// The numeric values are the property IDs passed to each property's constructor, so they
        /// must stay stable and unique.
        /// </summary>
        private enum eProperty
        {
            CroppedValues = 1,
            UncroppedValues,
            UncroppedStartIndex,
            UncroppedStopIndex
        }

        /// <summary>
        /// The Fortran filter returns both a cropped and an uncropped result.
        /// This is a shorthand to check if the filtered results were successful.
        /// </summary>
        public bool Success { get; set; }

        /// <summary>
        /// The middle section of the input data.
        /// </summary>
        public TGSingleArray CroppedValues { get; }

        /// <summary>
        /// The input data with artifacts removed.
        /// </summary>
        public TGSingleArray UncroppedValues { get; }

        /// <summary>
        /// The first index of the uncropped data containing valid filtered values.
        /// </summary>
        public TGInt32 UncroppedStartIndex{ get; }

        /// <summary>
        /// The last index of the uncropped data containing valid filtered values.
        /// </summary>
        public TGInt32 UncroppedStopIndex { get; }

        /// <summary>
        /// The first index of the unfiltered profile that should be updated.
        /// </summary>
        public int AbsoluteStartIndex { get; set; } = -1;

        /// <summary>
        /// The last index of the unfiltered profile that should be updated.
        /// </summary>
        public int AbsoluteStopIndex { get; set; } = -1;

        /// <summary>
        /// Both arrays start in metres, the unit callers filter in; RunFilter may relabel the cropped array as millimetre
        /// per metre for IRI output.
        /// </summary>
        public WavelengthFilterResults()
        {
            CroppedValues = new TGSingleArray((int)eProperty.CroppedValues);
            CroppedValues.InitializeUnits(eUnit.Meters);
            Properties.Add(CroppedValues);

            UncroppedValues = new TGSingleArray((int)eProperty.UncroppedValues);
            UncroppedValues.InitializeUnits(eUnit.Meters);
            Properties.Add(UncroppedValues);

            // The start and stop indices refer to positions in UncroppedValues, not in the cropped
            // array.
            UncroppedStartIndex = new TGInt32((int)eProperty.UncroppedStartIndex);
            Properties.Add(UncroppedStartIndex);

            UncroppedStopIndex = new TGInt32((int)eProperty.UncroppedStopIndex);
            Properties.Add(UncroppedStopIndex);
        }
    }
}
