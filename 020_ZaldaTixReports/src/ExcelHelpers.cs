/*
 * Writes report data into EPPlus worksheets, whose cell indices start at 1. ChartTable columns go
 * under a title row in row 1, with data from row 2. DataTables are appended to the right of any
 * content already on the sheet. It also maps exceptions raised while saving to eReportStatus
 * values, logging only those that end up Failed.
 */
using System;
using System.Linq;
using OfficeOpenXml;
using System.IO;
using LORDATIX.UI.Win;
using LORDATIX;
using System.Data;
using ZaldaTix.Common;

namespace ZaldaTix.Reports
{
	public static class ExcelHelpers
	{
		#region ChartTableToExcel

		/// <summary>
		/// Values needs an entry for each title, since the title loop also reads Values[i] to find
		/// the longest column. Columns are auto-fitted before any data is written, so their widths
		/// follow the titles alone.
		/// </summary>
		public static void ChartTableToExcel(ChartTable aoTable, ExcelWorksheet aoSheet)
		{
			int max = 0;
			ExcelRange range = aoSheet.Cells;
			for (int i = 0; i < aoTable.Titles.Count; i++)
			{
				range[1, 1 + i].Value = aoTable.Titles[i];
				max = System.Math.Max(max, aoTable.Values[i].Length);
			}
			aoSheet.Cells.AutoFitColumns();

			// Data rows are written as they are when LeaveOutStatus is null; otherwise only the
			// kept rows are written, with no gaps.
			if (aoTable.LeaveOutStatus == null)
			{
				var values = aoTable.Values;
				for (int i = 0; i < max; i++)
				{
					for (int j = 0; j < aoTable.Titles.Count; j++)
					{
						if (i < values[j].Length)
						{
							range[2 + i, 1 + j].Value = values[j].GetValue(i);
						}
					}
				}
			}
			else
			{
				var values = aoTable.Values;
				// row starts at 1 and rises before each kept row is written, so kept rows pack
				// from row 2 with no gaps. For example, LeaveOutStatus {0, 1, 0} puts source rows
				// 0 and 2 on sheet rows 2 and 3.
				int row = 1;
				for (int i = 0; i < max; i++)
				{
					if (aoTable.LeaveOutStatus[i] == 0)
					{
						row++;
						for (int j = 0; j < aoTable.Titles.Count; j++)
						{
							if (i < values[j].Length)
							{
								range[row, 1 + j].Value = values[j].GetValue(i);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Rows run to the length of the longest column; a shorter column leaves its cells
		/// empty. Values must not be empty.
		/// </summary>
		public static void ChartTableToExcel2(ChartTable aoTable, ExcelWorksheet aoSheet)
		{
			ExcelRange range = aoSheet.Cells;
			for (int i = 0; i < aoTable.Titles.Count; i++)
			{
				range[1, 1 + i].Value = aoTable.Titles[i];
			}
			aoSheet.Cells.AutoFitColumns();

			var values = aoTable.Values;
			int max = values.Max(v => v.Length);
			if (aoTable.LeaveOutStatus == null)
			{
				int j = 1;
				for (int i = 0; i < max; i++)
				{
					j++;
					// Every column in Values is written, including any beyond the number of
					// titles.
					for (int k = 0; k < values.Count; k++)
					{
						if (i < values[k].Length)
						{
							range[j, 1 + k].Value = values[k].GetValue(i);
						}
					}
				}
			}
			else
			{
				int j = 1;
				for (int i = 0; i < max; i++)
				{
					// LeaveOutStatus needs at least as many entries as the longest column has rows.
					if (aoTable.LeaveOutStatus[i] == 0)
					{
						j++;
						for (int k = 0; k < values.Count; k++)
						{
							if (i < values[k].Length)
							{
								range[j, 1 + k].Value = values[k].GetValue(i);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Writes column by column. A left-out row is skipped in every column but keeps its sheet
		/// row, so it appears as a blank line instead of being closed up.
		/// </summary>
		public static void ChartTableToExcel3(ChartTable2 aoTable, ExcelWorksheet aoSheet)
		{
			ExcelRange range = aoSheet.Cells;
			for (int i = 0; i < aoTable.Titles.Count; i++)
			{
				range[1, 1 + i].Value = aoTable.Titles[i];
			}
			aoSheet.Cells.AutoFitColumns();

			var values = aoTable.Values;
			if (aoTable.LeaveOutStatus == null)
			{
				int j = 1;
				foreach (var item in values)
				{
					for (int i = 0; i < item.Length; i++)
					{
						range[2 + i, j].Value = item.GetValue(i);
					}
					j++;
				}
			}
			else
			{
				int j = 1;
				foreach (var item in values)
				{
					for (int i = 0; i < item.Length; i++)
					{
						// LeaveOutStatus is indexed by row position within each column, so it
						// needs as many entries as the longest column.
						if (!(aoTable.LeaveOutStatus[i]))
						{
							range[2 + i, j].Value = item.GetValue(i);
						}
					}
					j++;
				}
			}
		}
		#endregion ChartTableToExcel

		#region DataTable

		public static void SaveDataTableToExcel(DataTable aoTable, ExcelWorksheet aoSheet)
		{
			int colZero, rowZero;
			ExcelRange range = aoSheet.Cells;

			rowZero = 1;
			// EPPlus requires using index 1 as base, so add 1 to the index.
			if (aoSheet.Dimension == null)
			{
				colZero = 1; // 0 -> 1
			}
			else
			{
				// For example, existing content ending in column C (3) places the new table's
				// first column at D (4), beside the old data.
				colZero = aoSheet.Dimension.End.Column + 1;
			}
			// A non-empty table name takes row 1 and pushes the captions down to row 2. Otherwise
			// the captions start in row 1.
			if (aoTable.TableName.Length > 0)
			{
				range[1, colZero].Value = aoTable.TableName;
				rowZero++;
			}
			for (int i = 0; i < aoTable.Columns.Count; i++)
			{
				range[rowZero, colZero + i].Value = aoTable.Columns[i].Caption;
			}
			rowZero++;

			for (int i = 0; i < aoTable.Rows.Count; i++)
			{
				for (int j = 0; j < aoTable.Columns.Count; j++)
				{
					// DBNull fields are written as an empty string instead of the DBNull value.
					if (aoTable.Rows[i].IsNull(j))
					{
						range[rowZero + i, colZero + j].Value = "";
					}
					else
					{
						range[rowZero + i, colZero + j].Value = aoTable.Rows[i][j];
					}
				}
			}
			aoSheet.Cells.AutoFitColumns();
		}

		#endregion DataTable

        /// <summary>
        /// Only Failed exceptions are logged. An InvalidOperationException that wraps another
        /// exception has its inner exception logged instead. The status is returned in every case.
        /// </summary>
        public static eReportStatus HandleException(Exception exception)
        {
            var status = CreateReportStatus(exception);
            if (status == eReportStatus.Failed)
            {
                // this could also be handled by the caller, but it is simpler
                // then the caller has to catch this (type of) exception, too
                // I'm sacrificing purity (separation of concerns) for simplicity
                if (exception is InvalidOperationException && exception.InnerException != null)
                {
                    Instrumentation.AddException(exception.InnerException, typeof(ExcelHelpers));
                    return status;
                }
                else
                {
                    Instrumentation.AddException(exception, typeof(ExcelHelpers));
                }
            }
            return status;
        }

        /// <summary>
        /// The checks run in this order and the first match wins: exception types reported by
        /// ErrorHelpers, then HResult codes, then the exact message text, then an IOException two
        /// inner levels down. Anything else is Failed.
        /// </summary>
        public static eReportStatus CreateReportStatus(Exception exception)
        {
            eReportStatus status;

            if (LORDATIX.ErrorHelpers.ContainsExceptionType(exception, typeof(DirectoryNotFoundException)))
            {
                status = eReportStatus.DirectoryNotFound;
            }
            else if (LORDATIX.ErrorHelpers.ContainsExceptionType(exception, typeof(PathTooLongException)))
            {
                status = eReportStatus.PathTooLong;
            }
            else if (LORDATIX.ErrorHelpers.ContainsExceptionType(exception, typeof(UnauthorizedAccessException)))
            {
                status = eReportStatus.AccessDenied;
            }
            // see: http://ixtrieve.fh-koeln.de/birds/litie/documents/papers/shared-folders.php
            // this was before I found above code sections
            else if (LORDATIX.ErrorHelpers.ContainsHResult(exception, unchecked((int)0x80070035L)))
            {
                status = eReportStatus.DirectoryNotFound;
            }
            else if (LORDATIX.ErrorHelpers.ContainsHResult(exception, unchecked((int)0x80070020L)))
            {
                status = eReportStatus.ExcelFileLocked;
            }
            else if (LORDATIX.ErrorHelpers.ContainsHResult(exception, unchecked((int)0x80070021L)))
            {
                status = eReportStatus.ExcelFileLocked;
            }
            else if (LORDATIX.ErrorHelpers.ContainsHResult(exception, unchecked((int)0x80070057L)))
            {
                status = eReportStatus.UnknownSaveError;
            }
            else if (exception.Message == "Row out of range")
            {
                status = eReportStatus.ExcelRowLimitExceeded;
            }
            // this might be robust enough -- at the time of development this is all that we needed
            else if (exception.InnerException?.InnerException is IOException)
            {
                status = eReportStatus.ExcelFileLocked;
            }
            else
            {
                status = eReportStatus.Failed;
            }

            return status;
        }
    }
}
