using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Collections.ObjectModel;

namespace ZaldaTix.Reports
{
    /// <summary>
    /// This class represents the table that will be written to
    /// a chart's data file.
    /// </summary>
    /// <remarks>This class is very simple, yet useful. At the very least,
    /// you should consider it to be a giant virtual array.</remarks>
    public sealed class ChartTable2
    {
        /// <summary>
        /// A collection of titles, one per column of data
        /// </summary>
        public Collection<string> Titles { get; private set; }

        /// <summary>
        /// A collection of columns of data
        /// </summary>
        public Collection<Array> Values { get; private set; }

        /// <summary>
        /// Whatever row (of data in the columns) has a non-zero value in
        /// this list (at the same index), will be removed from the output.
        /// </summary>
        /// <remarks>This will not work if LeaveOutStatus.Count is less than values[].Length</remarks>
        public IReadOnlyList<bool> LeaveOutStatus { get; set; }

        /// <summary>
        /// Constructs and initializes a new instance of this class
        /// </summary>
        public ChartTable2()
        {
            this.Titles = new Collection<string>();
            this.Values = new Collection<Array>();
        }

        /// <summary>
        /// Writes all the data stored in this object to the specified TextWriter
        /// </summary>
        /// <param name="aoTextWriter">The instance to write to, not null.</param>
        public void ToTextWriter(System.IO.TextWriter aoTextWriter)
        {
            // Upper bound rather than length, hence the <= in the row loops. Lengths 4 and 7 give
            // 6, so seven rows are written.
            int liMaxLength = 0;
            for (int i = 0; i < this.Values.Count; i++)
            {
                liMaxLength = System.Math.Max(liMaxLength, this.Values[i].GetUpperBound(0));
            }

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
                    // Titles.Count drives the column loop, so Values needs at least that many
                    // columns.
                    for (int ix = 0; ix < this.Titles.Count; ix++)
                    {
                        // A missing value in a shorter column is left empty.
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
                    // A true entry drops the row, and the list must cover every row index up to
                    // the longest column.
                    if (!this.LeaveOutStatus[i])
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
