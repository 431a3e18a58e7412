/*
 * Orders profile selector rows by file name, ignoring case. Within one file, the file-level row
 * (empty ProfileKey) comes first, and profiles are ordered by channel type, then location, then
 * name.
 */
using System;
using System.Collections.Generic;
using LORDATIX.Profiles;
using static ZaldaTix.Common.Workspace;

namespace ZaldaTix.WinForms
{
    public class ProfileSelectorRecordComparer : IComparer<ProfileSelectorRecord>
    {
        public int Compare(ProfileSelectorRecord x, ProfileSelectorRecord y)
        {
            //sort by filename alphabetically, if they are the same, then sort by profile type when there are multiple profiles in that file.
            var nameCompare = string.Compare(x.FileName, y.FileName, StringComparison.OrdinalIgnoreCase);
            if (nameCompare != 0)
            {
                return nameCompare;
            }

            // Two file-level rows of the same file compare equal.
            if (x.ProfileKey.Length == 0 && y.ProfileKey.Length == 0)
            {
                return 0;
            }
            if (x.ProfileKey.Length == 0)
            {
                return -1;
            }
            if (y.ProfileKey.Length == 0)
            {
                return 1;
            }

            // The same key within the same file is the same profile, so no lookup is needed.
            if (string.Equals(x.ProfileKey, y.ProfileKey, StringComparison.Ordinal))
            {
                return 0;
            }

            // Both profiles are looked up in the workspace's Project by file key and profile key,
            // so both keys must exist there.
            var xProfile = Project.Files[x.FileKey].Profiles[x.ProfileKey];
            var yProfile = Project.Files[y.FileKey].Profiles[y.ProfileKey];

            var xType = (eChannelType)xProfile.Type.GetValue();
            var yType = (eChannelType)yProfile.Type.GetValue();
            if (xType == yType)
            {
                // With the same channel type, the lower Location comes first, and ties are broken
                // by name ignoring case.
                var value = xProfile.Location.GetValue().CompareTo(yProfile.Location.GetValue());
                if (value == 0)
                {
                    return string.Compare(xProfile.Name.GetValue(), yProfile.Name.GetValue(), StringComparison.OrdinalIgnoreCase);
                }
                return value;
            }

            //left should appear before right, which appears before center
            switch (xType)
            {
                // The types differ here, so the order is Left, then Right, then Center, then any
                // other type. For example, x Right against y Center returns -1.
                case eChannelType.Left:
                    return -1;
                case eChannelType.Right:
                    if (yType == eChannelType.Left)
                    {
                        return 1;
                    }
                    return -1;
                case eChannelType.Center:
                    if (yType == eChannelType.Left || yType == eChannelType.Right)
                    {
                        return 1;
                    }
                    return -1;
                default:
                    return 1;
            }
        }
    }
}
