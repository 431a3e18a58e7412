/*
 * Records a directory path and when it was opened. The constructor takes both values, and there is
 * no parameterless constructor.
 */
using System;

namespace ZaldaTix.Clarity.Model
{
    public class RecentPath
    {
        public string Path { get; set; }
        public DateTimeOffset LastOpened { get; set; }

        public RecentPath(
            string path,
            DateTimeOffset lastOpened)
        {
            Path = path;
            LastOpened = lastOpened;
        }
    }

}
