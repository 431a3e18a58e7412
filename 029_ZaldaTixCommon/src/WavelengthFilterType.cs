/*
 * Stores an eWavelengthFilterType as the integer value of a TGInt32 property and adds a typed
 * GetValue and SetValue. SetValue raises OnValueChanged after storing the new value. ToString
 * gives the localized name from Languages.Strings, while ToShortString gives a fixed abbreviation.
 */
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common
{
    public sealed class WavelengthFilterType : TGInt32
    {
        /// <summary>
        /// Sets the identity and data type directly and pushes true onto moReady; the value itself
        /// keeps the base class default.
        /// </summary>
        public WavelengthFilterType(int aiID, string asName)
        {
            ID = aiID;
            Name = asName;
            DataType = eDataType.DTInheritedInt32;
            moReady.Push(true);
        }

        public eWavelengthFilterType GetValue()
        {
            // The cast does not check the range, so an integer with no matching member comes back
            // unchanged, and both text methods then return an empty string.
            return (eWavelengthFilterType)miValue;
        }

        public void SetValue(eWavelengthFilterType Value)
        {
            miValue = (int)Value;
            OnValueChanged();
        }

        public override string ToString()
        {
            return ToString(GetValue());
        }

        public string ToShortString()
        {
            // None, AntiSmoothing, Detrend and any unlisted value all return an empty string, so
            // an empty abbreviation does not identify the type.
            switch (GetValue())
            {
                case eWavelengthFilterType.Butterworth4Bandpass:
                    return "BWBP";
                case eWavelengthFilterType.Butterworth3Highpass:
                    return "BWHP";
                case eWavelengthFilterType.Butterworth3Lowpass:
                    return "BWLP";
                case eWavelengthFilterType.IRI:
                    return "IRI";
                case eWavelengthFilterType.MovingAverageBandpass:
                    return "MABP";
                case eWavelengthFilterType.MovingAverageHighpass:
                    return "MAHP";
                case eWavelengthFilterType.MovingAverageLowpass:
                    return "MALP";
                case eWavelengthFilterType.None:
                    return "";
                case eWavelengthFilterType.PTRN:
                    return "PTRN";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Static, so a name can be shown for a bare enum value without a property instance; only
        /// values outside the listed members return an empty string.
        /// </summary>
        public static string ToString(eWavelengthFilterType aiFilterType)
        {
            switch (aiFilterType)
            {
                case eWavelengthFilterType.AntiSmoothing:
                    return Languages.Strings.FilterAS;
                case eWavelengthFilterType.Butterworth4Bandpass:
                    return Languages.Strings.FilterBWBP;
                case eWavelengthFilterType.Butterworth3Highpass:
                    return Languages.Strings.FilterBWHP;
                case eWavelengthFilterType.Butterworth3Lowpass:
                    return Languages.Strings.FilterBWLP;
                case eWavelengthFilterType.Detrend:
                    return Languages.Strings.FilterDetrend;
                case eWavelengthFilterType.IRI:
                    return Languages.Strings.FilterIRI;
                case eWavelengthFilterType.MovingAverageBandpass:
                    return Languages.Strings.FilterMABP;
                case eWavelengthFilterType.MovingAverageHighpass:
                    return Languages.Strings.FilterMAHP;
                case eWavelengthFilterType.MovingAverageLowpass:
                    return Languages.Strings.FilterMALP;
                case eWavelengthFilterType.None:
                    return Languages.Strings.FilterNone;
                case eWavelengthFilterType.PTRN:
                    return Languages.Strings.FilterPTRN;
                default:
                    return "";
            }
        }
    }
}
