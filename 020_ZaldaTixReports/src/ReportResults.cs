using System.Collections.ObjectModel;
using System.Collections.Generic;

namespace ZaldaTix.Reports
{
    /// <summary>
    /// Maintains information about a particular report/analysis run, such
    /// as the result of the run, and which files were created. 
    /// </summary>
    /// <remarks>Many analyses will simply create a single file, so
    /// you will need to do presentation work of informing the user.</remarks>
    public class ReportResults
    {
        private Collection<string> moFiles;

        /// <summary>
        /// The overall result of a generating a report
        /// </summary>
        public eReportStatus Result { get; set; }

        /// <summary>
        /// A list of files in a report
        /// </summary>
        /// <value>Never null. Typically a list is created on the first access</value>
        public IList<string> Files
        {
            get
            {
                // Created on first access, so Files never returns null.
                if (moFiles == null)
                {
                    moFiles = new Collection<string>();
                }
                return moFiles;
            }
        }
    }
}
