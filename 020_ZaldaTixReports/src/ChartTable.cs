using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace ZaldaTix.Reports
{
    /// <summary>
    /// This class represents the table that will be written to
    /// a chart's data file.
    /// </summary>
    /// <remarks>This class is very simple, yet useful. At the very least,
    /// you should consider it to be a giant virtual array.</remarks>
    public sealed class ChartTable
    {
        /// <summary>
        /// A collection of titles, one per column of data
        /// </summary>
        public System.Collections.ObjectModel.Collection<string> Titles { get; private set; }

        /// <summary>
        /// A collection of columns of data
        /// </summary>
        public System.Collections.ObjectModel.Collection<System.Array> Values { get; private set; }

        /// <summary>
        /// Whatever row (of data in the columns) has a non-zero value in
        /// this list (at the same index), will be removed from the output.
        /// </summary>
        /// <remarks>This will not work if LeaveOutStatus.Count is less than values[].Length</remarks>
        public IReadOnlyList<int> LeaveOutStatus { get; set; }

        /// <summary>
        /// Constructs and initializes a new instance of this class
        /// </summary>
        public ChartTable()
        {
            this.Titles = new System.Collections.ObjectModel.Collection<string>();
            this.Values = new System.Collections.ObjectModel.Collection<System.Array>();
        }

        /// <summary>
        /// Writes all the data stored in this object to the specified TextWriter
        /// </summary>
        /// <param name="aoTextWriter">The instance to write to, not null.</param>
        public void ToTextWriter(System.IO.TextWriter aoTextWriter)
        {

            // Holds the highest upper bound, not the length, so the row loops below run with <= to
            // reach the last element. With three columns of lengths 4, 7 and 2 this is 6 and seven
            // data rows are written.
            int liMaxLength = 0;
            for (int i = 0; i < this.Values.Count; i++)
            {
                liMaxLength = System.Math.Max(liMaxLength, this.Values[i].GetUpperBound(0));
            }

            // The header row is always written, even when there are no columns or rows.
            for (int i = 0; i < this.Titles.Count; i++)
            {
                if (i != 0)
                {
                    aoTextWriter.Write('\t');
                }
                aoTextWriter.Write(this.Titles[i]);
            }
            aoTextWriter.WriteLine();
            if (this.LeaveOutStatus == null)
            {
                for (int i = 0; i <= liMaxLength; i++)
                {
                    // Rows are walked by Titles.Count, so Values must hold at least as many
                    // columns as Titles or the index below throws.
                    for (int ix = 0; ix < this.Titles.Count; ix++)
                    {
                        // A column shorter than the longest one leaves its value empty, so the
                        // row keeps the same width as the header.
                        if (i < this.Values[ix].Length)
                        {
                            aoTextWriter.Write(this.Values[ix].GetValue(i));
                        }
                        if (ix < this.Titles.Count - 1)
                        {
                            aoTextWriter.Write('\t');
                        }
                        else
                        {
                            aoTextWriter.WriteLine();
                        }
                    }
                }
            }
            else
            {
                for (int i = 0; i <= liMaxLength; i++)
                {
                    // LeaveOutStatus is indexed by row number, so it needs at least as many
                    // entries as the longest column; any non-zero entry drops the row.
                    if (this.LeaveOutStatus[i] == 0)
                    {
                        for (int ix = 0; ix < this.Titles.Count; ix++)
                        {
                            if (i < this.Values[ix].Length)
                            {
                                aoTextWriter.Write(this.Values[ix].GetValue(i));
                            }
                            if (ix < this.Titles.Count - 1)
                            {
                                aoTextWriter.Write('\t');
                            }
                            else
                            {
                                aoTextWriter.WriteLine();
                            }
                        }
                    }
                }
            }
        }
    }
}
