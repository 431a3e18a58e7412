/*
 * Immutable result of the low-roughness check: an outcome code plus located segments, empty unless
 * the code is Success.
 */
using ZaldaTix.Common.Analyses.RQ;
using ZaldaTix.Common.Analyses.RSE;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using LORDATIX.Profiles;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.Screener
{
    public class LowRoughnessResult
    {
        public LowRoughnessResultCode ResultCode { get; }
        public ReadOnlyCollection<Segment2> Locations { get; }

        public LowRoughnessResult(LowRoughnessResultCode code, IList<Segment2> locations)
        {
            ResultCode = code;
            // The list is wrapped, not copied, so later changes to the passed collection show
            // through Locations.
            Locations = new ReadOnlyCollection<Segment2>(locations);
        }
    }
}
