/*
 * Holds an eProfilerType value and gives its localized display text. The instance ToString calls
 * the static one on the stored value. It is a plain holder: SetValue replaces the field without
 * raising any event.
 */
namespace LORDATIX.Profiles
{
    public class ProfilerType
    {
        //-------------------------------------------
        private eProfilerType _value;
        /// <summary>
        /// No check is made on the value passed in.
        /// </summary>
        public ProfilerType(eProfilerType type)
        {
            _value = type;
        }
        //-------------------------------------------
        public eProfilerType GetValue()
        {
            return this._value;
        }
        //-------------------------------------------
        public void SetValue(eProfilerType value)
        {
            _value = value;
        }
        //-------------------------------------------
        public override string ToString()
        {
            return ProfilerType.ToString(this._value);
        }
        //-------------------------------------------
        public static string ToString(eProfilerType value)
        {
            // Undefined maps to the shared Undefined resource text. Only values outside the five
            // members reach the default and return an empty string.
            switch (value)
            {
                case (eProfilerType.HighSpeed):
                    return Resources.Strings.ProfilerTypeHighSpeed;
                case (eProfilerType.LightWeight):
                    return Resources.Strings.ProfilerTypeLightWeight;
                case (eProfilerType.Manual):
                    return Resources.Strings.ProfilerTypeManual;
                case (eProfilerType.Undefined):
                    return Resources.Strings.Undefined;
                case (eProfilerType.RealTime):
                    return Resources.Strings.ProfilerTypeRealTime;
                default:
                    return "";
            }
        }
    }
}
