/*
 * A grid control with a right-click menu that copies its table to the clipboard as tab-separated
 * text or asks the host to paste. When the data source changes, the control attaches to the first
 * view, colours read-only cells and shows its own menu when the view's popup is about to open. The
 * copy items first raise CopyToClipboardRequested and fall back to CopyToClipboard unless a
 * handler marks the request handled. Paste is only raised as an event. CopyToClipboard applies the
 * view's sort to a DataView and writes the visible columns in table order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.LookAndFeel;
using DevExpress.Skins;
using DevExpress.Utils;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;

namespace ZaldaTix.WinForms
{
    /// <summary>
    /// A CopyToClipboardRequested handler can take over a copy by setting Handled, which stops the
    /// built-in copy. IncludeColumnHeaders tells the handler which menu item was chosen.
    /// </summary>
    public class CopyToClipboardEventArgs : HandledEventArgs
    {
        public bool IncludeColumnHeaders { get; }

        public CopyToClipboardEventArgs(bool includeColumnHeaders) : base()
        {
            IncludeColumnHeaders = includeColumnHeaders;
        }
    }

    public sealed class DXGridEx : GridControl
    {
        private readonly ContextMenuStrip mnuContext;
        private readonly ToolStripMenuItem mnuContextCopyWithHeaders;
        private readonly ToolStripMenuItem mnuContextCopyWithoutHeaders;
        private readonly ToolStripMenuItem mnuContextPaste;
        /// <summary>
        /// This is the view whose events are hooked. It is set by DXGridEx_DataSourceChanged and is
        /// null when there are no views. CopyToClipboard, FitToContents and UpdateColumnFormats all
        /// read it, so a data source must be assigned first.
        /// </summary>
        private GridView moView;

        public event EventHandler PasteRequested;
        public event EventHandler<CopyToClipboardEventArgs> CopyToClipboardRequested;

        #region Properties
        /// <summary>
        /// Both flags start false, so the menu stays hidden until the host turns one on.
        /// </summary>
        public bool AllowCopy { get; set; }
        public bool AllowPaste { get; set; }
        /// <summary>
        /// This colour is read once in the constructor from the default skin's Control colour, so
        /// later skin changes do not update it.
        /// </summary>
        public Color ReadOnlyColor { get; }
        #endregion

        public DXGridEx() : base()
        {
            mnuContext = new ContextMenuStrip
            {
                RenderMode = ToolStripRenderMode.System,
                ShowImageMargin = false
            };
            mnuContextCopyWithHeaders = new ToolStripMenuItem("Copy table to Clipboard");
            mnuContext.Items.Add(mnuContextCopyWithHeaders);
            mnuContextCopyWithoutHeaders = new ToolStripMenuItem("Copy table without column names");
            mnuContext.Items.Add(mnuContextCopyWithoutHeaders);
            mnuContextPaste = new ToolStripMenuItem("Paste Clipboard to table");
            mnuContext.Items.Add(mnuContextPaste);

            Skin oskin = CommonSkins.GetSkin(UserLookAndFeel.Default);
            ReadOnlyColor = oskin.Colors[CommonColors.Control];

            // Only the control-level and menu handlers are wired here. The view-level handlers are
            // attached when a data source arrives.
            DataSourceChanged += new EventHandler(DXGridEx_DataSourceChanged);
            mnuContextPaste.Click += new EventHandler(mnuContextPaste_Click);
            mnuContextCopyWithHeaders.Click += new EventHandler(mnuContextCopyWithHeaders_Click);
            mnuContextCopyWithoutHeaders.Click += new EventHandler(mnuContextCopyWithoutHeaders_Click);
        }

        /// <summary>
        /// Handlers see IncludeColumnHeaders set to true and can mark the request Handled to
        /// replace the built-in copy. Nothing happens unless AllowCopy is set.
        /// </summary>
        void mnuContextCopyWithHeaders_Click(object sender, EventArgs e)
        {
            if (AllowCopy)
            {
                CopyToClipboardEventArgs ce = new CopyToClipboardEventArgs(true);
                CopyToClipboardRequested?.Invoke(this, ce);

                if (!ce.Handled)
                {
                    CopyToClipboard(ce.IncludeColumnHeaders);
                }
            }
        }

        /// <summary>
        /// This follows the same flow as the header variant, but with IncludeColumnHeaders set to
        /// false.
        /// </summary>
        void mnuContextCopyWithoutHeaders_Click(object sender, EventArgs e)
        {
            if (AllowCopy)
            {
                CopyToClipboardEventArgs ce = new CopyToClipboardEventArgs(false);
                CopyToClipboardRequested?.Invoke(this, ce);

                if (!ce.Handled)
                {
                    CopyToClipboard(ce.IncludeColumnHeaders);
                }
            }
        }

        /// <summary>
        /// The grid does no pasting itself, so a PasteRequested handler must read the clipboard and
        /// fill in the data.
        /// </summary>
        void mnuContextPaste_Click(object sender, EventArgs e)
        {
            if (AllowPaste)
            {
                PasteRequested?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Each item is shown only when its own flag is set, so with AllowCopy alone the paste item
        /// is hidden. The menu opens at the point the view reports.
        /// </summary>
        void moView_PopupMenuShowing(object sender, PopupMenuShowingEventArgs e)
        {
            // The menu is shown only when copy or paste is allowed.
            if (AllowCopy || AllowPaste)
            {
                mnuContextCopyWithHeaders.Visible = AllowCopy;
                mnuContextCopyWithoutHeaders.Visible = AllowCopy;
                mnuContextPaste.Visible = AllowPaste;

                mnuContext.Show(this, e.Point);
            }
        }

        /// <summary>
        /// A cell gets the read-only colour when the view is not editable, when the view is
        /// read-only, or when its column is read-only.
        /// </summary>
        void moView_RowCellStyle(object sender, RowCellStyleEventArgs e)
        {
            if (!moView.Editable || moView.OptionsBehavior.ReadOnly || e.Column.ReadOnly)
            {
                e.Appearance.BackColor = ReadOnlyColor;
            }
        }

        /// <summary>
        /// This runs on every data source change. Handlers are removed from the previous view
        /// before the new one is hooked, so a view kept across changes is not subscribed twice.
        /// Removing with a new delegate works because delegates with the same target and method
        /// compare equal.
        /// </summary>
        void DXGridEx_DataSourceChanged(object sender, EventArgs e)
        {
            if (Views.Count == 0)
            {
                moView = null;
            }
            else
            {
                if (moView is not null)
                {
                    moView.PopupMenuShowing -= new PopupMenuShowingEventHandler(moView_PopupMenuShowing);
                    moView.RowCellStyle -= new RowCellStyleEventHandler(moView_RowCellStyle);
                }

                // Only the first view is used, and it must be a GridView or the cast throws.
                moView = (GridView)Views[0];
                // The empty area below the last row also takes the read-only colour.
                moView.Appearance.Empty.BackColor = ReadOnlyColor;
                moView.PopupMenuShowing += new PopupMenuShowingEventHandler(moView_PopupMenuShowing);
                moView.RowCellStyle += new RowCellStyleEventHandler(moView_RowCellStyle);
            }
        }

        /// <summary>
        /// DataSource must be a DataTable. When the view has no sort, the table's DefaultView is
        /// used as it is, keeping its own Sort and RowFilter.
        /// </summary>
        public void CopyToClipboard(bool abWriteCaptions)
        {
            DataView loView = null;
            try
            {
                var loTable = (DataTable)DataSource;
                if (moView.SortInfo.Count == 0)
                {
                    loView = loTable.DefaultView;
                }
                else
                {
                    // The view's sort columns are turned into a DataView sort string in priority
                    // order, so Name ascending then Age descending gives "Name ASC,Age DESC".
                    // Columns with no sort order are skipped.
                    loView = new DataView(loTable);
                    List<string> loOrder = new List<string>(loTable.Columns.Count);
                    foreach (GridColumnSortInfo loCol in moView.SortInfo)
                    {
                        if (loCol.SortOrder == ColumnSortOrder.Ascending)
                        {
                            loOrder.Add(loCol.Column.FieldName + " ASC");
                        }
                        else if (loCol.SortOrder == ColumnSortOrder.Descending)
                        {
                            loOrder.Add(loCol.Column.FieldName + " DESC");
                        }
                    }
                    loView.Sort = String.Join(",", loOrder);
                }

                using (var loWriter = new StringWriter(CultureInfo.CurrentCulture))
                {
                    SaveDataTableToStream(loView, loWriter, abWriteCaptions);
                    string lsOut = loWriter.ToString();
                    // An empty result, such as no rows written and no headers, clears the
                    // clipboard instead of setting empty text.
                    if (String.IsNullOrEmpty(lsOut))
                    {
                        Clipboard.Clear();
                    }
                    else
                    {
                        Clipboard.SetText(lsOut, TextDataFormat.UnicodeText); // Excel likes this format
                    }
                }
            }
            catch
            {
            }
            finally
            {
                // Only the DataView created for a sort is disposed, because the DefaultView
                // belongs to the table. This check repeats the one that chose the view, so the
                // sort count must not change in between.
                if (moView.SortInfo.Count > 0)
                {
                    loView?.Dispose();
                }
            }
        }

        public void FitToContents()
        {
            var loVi = (GridViewInfo)moView.GetViewInfo();

            // we put a huge 32767x32767 but they only used part of that calculated by CalcRealViewHeight to set the actual height of their Height
            // not sure why it isn't just: Top(0) + RowCount(Number Of Rows) * RowRect.Height + Footer.Height + Border.Height;
            // was from a forum where they were complaining about how slow it was: http://www.devexpress.com/Support/Center/p/A1021.aspx
            var liHeight = loVi.CalcRealViewHeight(new Rectangle(0, 0, 32767, 32767));
            moView.GridControl.Height = liHeight;

            Size loViewCaptionSize;
            if (moView.OptionsView.ShowViewCaption)
            {
                // The caption's width counts only when the view shows its caption.
                loViewCaptionSize = TextRenderer.MeasureText(moView.ViewCaption, moView.Appearance.ViewCaption.Font);
            }
            else
            {
                loViewCaptionSize = Size.Empty;
            }

            // Columns totalling 300 pixels with a 20-pixel indicator give a width of 324, but a
            // caption 400 pixels wide makes it 400.
            var liNewWidth = Math.Max(loVi.ViewRects.ColumnTotalWidth + loVi.ViewRects.IndicatorWidth + 4, loViewCaptionSize.Width);
            moView.GridControl.Width = liNewWidth;
        }

        /// <summary>
        /// Visible columns are written as tab-separated text with \r\n between rows and no trailing
        /// newline. Headers use the column captions, with their line breaks turned into spaces.
        /// Grid columns are looked up by table column index, so the view's columns must follow the
        /// table's order. For example, visible A and B with rows (1, null) and (2, 3), including
        /// headers, give A\tB\r\n1\t\r\n2\t3.
        /// </summary>
        private void SaveDataTableToStream(DataView aoView, StringWriter aoTextWriter, bool abWriteCaptions)
        {
            bool writingFirstVal = true;
            bool writingFirstRow = true;

            if (abWriteCaptions)
            {// copy column headings to clipboard
                for (int i = 0; i < aoView.Table.Columns.Count; i++)
                {
                    if (moView.Columns[i].Visible)
                    {
                        if (writingFirstVal)
                        {
                            writingFirstVal = false;
                        }
                        else
                        {
                            aoTextWriter.Write('\t');
                        }
                        aoTextWriter.Write(aoView.Table.Columns[i].Caption.Replace("\r\n", " "));
                    }
                }
                // Marking the first line as used makes the first data row start with a line break
                // after the headers.
                writingFirstRow = false;
            }

            foreach (DataRowView row in aoView)
            {
                writingFirstVal = true;

                for (int i = 0; i < aoView.Table.Columns.Count; i++)
                {
                    if (moView.Columns[i].Visible)
                    {
                        if (writingFirstVal)
                        {
                            writingFirstVal = false;
                            // The line break is written before a row's first visible value, so
                            // none follows the last row.
                            if (writingFirstRow)
                            {
                                writingFirstRow = false;
                            }
                            else
                            {
                                aoTextWriter.Write("\r\n");
                            }
                        }
                        else
                        {
                            aoTextWriter.Write("\t");
                        }

                        // A null cell adds nothing between its tabs, so every line keeps the same
                        // number of fields.
                        if (row.Row.IsNull(i))
                        {
                            aoTextWriter.Write("");
                        }
                        else
                        {
                            aoTextWriter.Write(row[i].ToString());
                        }
                    }
                }
            }
        }

        /// <summary>
        /// This copies the table's column captions to the grid. When a column's extended properties
        /// hold a NumberFormatInfo, the column shows the "n" format with that info. For example,
        /// 1234.5 with one decimal digit and a comma group separator shows as 1,234.5. Sources that
        /// are not a DataTable are ignored.
        /// </summary>
        public void UpdateColumnFormats()
        {
            var loTable = DataSource as DataTable;
            if (loTable != null)
            {
                for (int i = 0; i < loTable.Columns.Count; i++)
                {
                    moView.Columns[i].Caption = loTable.Columns[i].Caption;
                    // Count only shows the collection is non-empty, because the lookup below is by
                    // the integer key 0 and may still find nothing.
                    if (loTable.Columns[i].ExtendedProperties.Count > 0)
                    {
                        var loFormat = loTable.Columns[i].ExtendedProperties[0] as NumberFormatInfo;
                        if (loFormat != null)
                        {
                            moView.Columns[i].DisplayFormat.Format = loFormat;
                            moView.Columns[i].DisplayFormat.FormatString = "n";
                            moView.Columns[i].DisplayFormat.FormatType = FormatType.Custom;
                        }
                    }
                }
            }
        }
    }
}
