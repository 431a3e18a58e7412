/*
 * Wraps one eClimateType value and turns it into display text from the resource strings. The
 * instance ToString calls the static ToString on the stored field, so both give the same text for
 * the same value. GetValue and SetValue only read and replace the field, with no check and no
 * change event.
 */
namespace LORDATIX.Profiles
{
    public class ClimateType
    {
        //-------------------------------------------
        private eClimateType _value;
        /// <summary>
        /// Any value is accepted, including an integer cast to eClimateType that matches no member;
        /// such a value later displays as an empty string.
        /// </summary>
        public ClimateType(eClimateType type)
        {
            _value = type;
        }
        //-------------------------------------------
        public eClimateType GetValue()
        {
            return this._value;
        }
        //-------------------------------------------
        public void SetValue(eClimateType value)
        {
            _value = value;
        }
        //-------------------------------------------
        public override string ToString()
        {
            return ClimateType.ToString(this._value);
        }
        //-------------------------------------------
        public static string ToString(eClimateType value)
        {
            // Undefined gets the shared Undefined resource text, not an empty string. Only values
            // outside the nine enum members reach the default and return an empty string.
            switch (value)
            {
                case (eClimateType.HazeOrFog):
                    return Resources.Strings.ClimateTypeHazy;
                case (eClimateType.HeavyRain):
                    return Resources.Strings.ClimateTypeHeavyRain;
                case (eClimateType.LightRainOrSnow):
                    return Resources.Strings.ClimateTypeLightRain;
                case (eClimateType.ModerateRain):
                    return Resources.Strings.ClimateTypeModerateRain;
                case (eClimateType.MostlyCloudy):
                    return Resources.Strings.ClimateTypeMostlyCloudy;
                case (eClimateType.Overcast):
                    return Resources.Strings.ClimateTypeOvercast;
                case (eClimateType.PartlyCloudy):
                    return Resources.Strings.ClimateTypePartlyCloudy;
                case (eClimateType.Sunny):
                    return Resources.Strings.ClimateTypeSunny;
                case (eClimateType.Undefined):
                    return Resources.Strings.Undefined;
                default:
                    return "";
            }
        }
        //-------------------------------------------
    }
}
