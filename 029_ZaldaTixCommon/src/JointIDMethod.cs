using System;
using LORDATIX.Properties;

namespace ZaldaTix.Common{
    public sealed class JointIDMethod : TGInt32
    {
        public JointIDMethod(int aiID)
        {
            //Used to uniquely identify the Property.
            ID = aiID;
            // Enum-backed property that keeps its value as an int in miValue.
            DataType = eDataType.DTInheritedInt32;

            //Ready to use after construction.
            moReady.Push(true);
        }

        /// <summary>
        /// Gets this instance's value.
        /// </summary>
        public eJointIDMethod GetValue()
        {
            return (eJointIDMethod)miValue;
        }

        /// <summary>
        /// Sets this instance's value.
        /// </summary>
        public void SetValue(eJointIDMethod Value)
        {
            int liValue = (int)Value;
            // OnValueChanged fires only when the value actually changes.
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
        public static string ToString(eJointIDMethod Value)
        {
            // Unlisted values display as an empty string.
            switch (Value)
            {
                case eJointIDMethod.FLDot:
                    return Languages.Strings.JointIDMethodFL;
                case eJointIDMethod.MSDot:
                    return Languages.Strings.JointIDMethodMS;
                case eJointIDMethod.Pattern:
                    return Languages.Strings.JointIDMethodPattern;
                case eJointIDMethod.SMK:
                    return Languages.Strings.JointIDMethodSMK;
                default:
                    return "";
            }
        }
    }
}
