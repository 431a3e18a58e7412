/*
 * Keeps joints keyed by their Key strings and computes the distance between consecutive joints
 * along the profile.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace LORDATIX.Profiles
{
    public class JointCollection : System.Collections.ObjectModel.KeyedCollection<string, Joint>
    {
        /// <summary>
        /// KeyedCollection stores one item per key, so adding a second joint with an existing Key
        /// throws.
        /// </summary>
        protected override string GetKeyForItem(Joint item)
        {
            return item.Key;
        }

        public ReadOnlyDictionary<string, double> GetJointSpacings()
        {
            return this.GetJointSpacings(1.0);
        }

        public ReadOnlyDictionary<string, double> GetJointSpacings(double interval)
        {
            // Only eJointNote.Joint entries count; cracks and exclusion notes are skipped. The
            // joints are sorted by LocationIndex. Each spacing is (location − previous location) ×
            // interval, and the first joint gets NaN. Example: locations 10, 35 and 60 with
            // interval 0.25 give NaN, 6.25 and 6.25.
            var joints = this.Where(joint => joint.JointNote.GetValue() == eJointNote.Joint).OrderBy(joint => joint.LocationIndex.GetValue());
            double lastLocation = double.NaN;
            var result = new Dictionary<string, double>(this.Count);

            foreach (var joint in joints)
            {
                double spacing = double.NaN;
                double location = joint.LocationIndex.GetValue();

                if (!double.IsNaN(lastLocation))
                {
                    spacing = (location - lastLocation) * interval;
                }

                lastLocation = location;
                result.Add(joint.Key, spacing);
            }

            return new ReadOnlyDictionary<string, double>(result);
        }

        public void SetUnitSystem(bool isMetric)
        {
            foreach (Joint joint in this)
            {
                joint.SetUnitSystem(isMetric);
            }
        }
    }
}
