/*
 * Rebuilds each profile's joint list from three parallel metadata arrays: profile index, location
 * index and joint type. The dictionary overload looks up those arrays by metadata tag and passes
 * them to the array overload. That overload clears every profile's joints, then adds one joint for
 * each array entry whose location fits its profile.
 */
using System.Collections.Generic;

using LORDATIX.Properties;

namespace LORDATIX.Profiles.IO
{
    public static class JointHelper
    {
        public static void Create(DataFile file, IReadOnlyDictionary<int, IProperty> properties)
        {
            TGInt32Array profileIndexes = null;
            // A missing tag leaves the array null. A property of another type makes the cast
            // throw.
            if (properties.TryGetValue((int)eMetadata.JointProfileIndex, out IProperty prop))
            {
                profileIndexes = (TGInt32Array)prop;
            }

            TGDoubleArray locationIndexes = null;
            if (properties.TryGetValue((int)eMetadata.JointLocationIndex, out prop))
            {
                locationIndexes = (TGDoubleArray)prop;
            }

            TGInt32Array description = null;
            if (properties.TryGetValue((int)eMetadata.JointType, out prop))
            {
                description = (TGInt32Array)prop;
            }

            Create(file.Profiles, profileIndexes, locationIndexes, description);
        }

        public static void Create(ProfileCollection profiles,
            TGInt32Array profileIndexes,
            TGDoubleArray locationIndexes,
            TGInt32Array description)
        {
            foreach (Profile profile in profiles)
            {
                // Clearing happens before validation, so null, empty or mismatched arrays leave
                // every profile with no joints.
                profile.Joints.Clear();
            }

            if (profileIndexes == null
                || locationIndexes == null
                || description == null
                || profileIndexes.Length <= 0
                || profileIndexes.Length != locationIndexes.Length
                || profileIndexes.Length != description.Length)
            {
                return;
            }

            for (int x = 0; x < profileIndexes.Length; x++)
            {
                // The stored value picks the parent profile by its position in the collection.
                Profile parent = profiles[profileIndexes.GetValue(x)];

                double locIndex = locationIndexes.GetValue(x);
                // Locations outside 0 to the elevation's UpperBound are skipped. For example, with
                // UpperBound 99, the value 99 is kept and 99.5 is dropped.
                if (locIndex < 0
                    || locIndex > parent.Elevation.UpperBound)
                {
                    continue;
                }

                Joint joint = new Joint();
                joint.JointNote.SetValue(description.GetValue(x));
                joint.LocationIndex.SetValue(locIndex);
                parent.Joints.Add(joint);
            }
        }
    }
}
