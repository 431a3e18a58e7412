using System;
using LORDATIX.Properties;

namespace ZaldaTix.Common{
    public sealed class RQIndexType : TGInt32
    {
        public RQIndexType(int aiID)
        {
            //Used to uniquely identify the Property.
            ID = aiID;
            DataType = eDataType.DTInheritedInt32;

            //Ready to use after construction.
            moReady.Push(true);
        }

        /// <summary>
        /// Gets this instance's value.
        /// </summary>
        public RideQualityIndex GetValue()
        {
            return (RideQualityIndex)miValue;
        }

        /// <summary>
        /// Sets this instance's value.
        /// </summary>
        public void SetValue(RideQualityIndex Value)
        {
            int liValue = (int)Value;
            if (this.miValue != liValue)
            {
                this.miValue = liValue;
                OnValueChanged();
            }
        }

        /// <summary>
        /// This property overrides the base object's ToString() which converts the instance to string.
        /// This ToString() method displays the instance's value after converting it to the appropriate 
        /// user friendly display string
        /// </summary>
        public override string ToString()
        {
            return ToString(GetValue());
        }

        /// <summary>
        /// Static method made available to display enumeration values correctly.  This is useful
        /// so that an instance isn't required to view the string equivalent of the enumerated value.
        /// </summary>
        public static string ToString(RideQualityIndex Value)
        {
            // These labels are fixed and not localized; unknown values give an empty string.
            switch (Value)
            {
                case RideQualityIndex.HRI:
                    return "HRI";
                case RideQualityIndex.HRIandIRI:
                    return "HRI and IRI";
                case RideQualityIndex.IRI:
                    return "IRI";
                case RideQualityIndex.MRI:
                    return "MRI";
                case RideQualityIndex.MRIandIRI:
                    return "MRI and IRI";
                case RideQualityIndex.RN:
                case RideQualityIndex.TwoProfileRN:
                    return "RN";
                case RideQualityIndex.WIM:
                    return "WIM";
                default:
                    return "";
            }
        }
    }
}
