/*
 * Base for types that keep their values in a PropertyCollection and switch all of them between
 * unit systems with a single call.
 */
using LORDATIX.Properties;

namespace ZaldaTix.Common
{
    public abstract class TGClass
    {
        #region Properties

        protected PropertyCollection Properties { get; } = new();

        #endregion Properties

        #region Public Members

        public virtual void SetUnitSystem( bool abMetric )
        {
            this.Properties.SetUnitSystem( abMetric );
        }

        #endregion Public Members
    }
}
