/*
 * Pairs an alarm source with an offset stored in feet and reports that offset in feet or converted
 * to meters. The source is fixed at construction, while the offset can be replaced.
 */
using System;
using System.Collections.Generic;
using UnitsLib;

namespace FenveDor
{
    [Serializable]
    public class ProfileAlarm
    {
        private KeyValuePair<ProfileAlarmSource, double> _item;

        public ProfileAlarm(ProfileAlarmSource type, double offsetFeet)
        {
            _item = new KeyValuePair<ProfileAlarmSource, double>(type, offsetFeet);
        }

        public ProfileAlarmSource Source
        {
            get
            {
                return _item.Key;
            }
        }

        public double OffsetFeet
        {
            get
            {
                return _item.Value;
            }
            set
            {
                // KeyValuePair is immutable, so setting the offset builds a new pair that carries
                // over the original source.
                _item = new KeyValuePair<ProfileAlarmSource, double>(_item.Key, value);
            }
        }

        public double OffsetMeter
        {
            get
            {
                // Converted on every read from the stored feet value; nothing in meters is stored.
                return _item.Value * Conversions.FEET_TO_METERS;
            }
        }
    }
}
