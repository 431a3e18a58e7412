/*
 * One row of a profile selector. It describes either a whole file or one profile in it, with
 * display and option fields.
 */
using LORDATIX.Profiles;
using static ZaldaTix.Common.Workspace;

namespace ZaldaTix.WinForms
{
    public class ProfileSelectorRecord
    {
        public string Key
        {
            get
            {
                // An empty ProfileKey marks a file-level row keyed by FileKey alone. Otherwise
                // FileKey "F1" and ProfileKey "P2" give "F1|P2".
                if (ProfileKey.Length == 0)
                {
                    return FileKey;
                }
                return FileKey + "|" + ProfileKey;
            }
        }

        public string AvailableLocations { get; set; } = "";
        public string Run { get; set; } = "";
        public string FileName { get; set; } = "";
        public string Filter { get; set; } = "";
        public string ProfileKey { get; set; } = "";
        public string FileKey { get; set; } = "";
        public string ProfileName { get; set; } = "";

        public bool Apply250Filter { get; set; }
        public bool Basis { get; set; }
        public bool ProfileSelected { get; set; }

        public float Interval { get; set; }
        public Section Section { get; set; }
    }
}
