/*
 * Holds an eSurfaceType value and turns it into localized display text. The instance ToString
 * calls the static ToString on the stored field. SetValue replaces the field with no event and no
 * check.
 */
namespace LORDATIX.Profiles
{
    public sealed class SurfaceType
    {
        private eSurfaceType _value;

        //-------------------------------------------
        public SurfaceType(eSurfaceType value) { _value = value; }
        //-------------------------------------------
        public eSurfaceType GetValue()
        {
            return this._value;
        }
        //-------------------------------------------
        public void SetValue(eSurfaceType Value) { _value = Value; }
        //-------------------------------------------
        public override string ToString()
        {
            return SurfaceType.ToString(this._value);
        }
        //-------------------------------------------
        public static string ToString(eSurfaceType value)
        {
            // Undefined uses the shared Undefined resource, the same one ClimateType and
            // ProfilerType use. Only values outside the four members give an empty string.
            switch (value)
            {
                case (eSurfaceType.Asphalt):
                    return Resources.Strings.SurfaceTypeAsphalt;
                case (eSurfaceType.Concrete):
                    return Resources.Strings.SurfaceTypeConcrete;
                case (eSurfaceType.Undefined):
                    return Resources.Strings.Undefined;
                case (eSurfaceType.Unpaved):
                    return Resources.Strings.SurfaceTypeUnpaved;
                default:
                    return "";
            }
        }
    }
}
