/*
 * Plain settings for one file source; every string starts empty rather than null.
 */
namespace LORDATIX
{
    public class FileSourceSettings
    {
        public string ID { get; set; } = "";

        public string FullPath { get; set; } = "";

        public string FriendlyFileName { get; set; } = "";

        public bool IsDirect { get; set; }

        public string Password
        {
            get;
            set;
        } = "";
    }
}
