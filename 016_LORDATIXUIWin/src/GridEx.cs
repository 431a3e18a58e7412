using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

namespace LORDATIX.UI.Win
{
	/// <summary>
	/// Replacement for Standard C1FlexGrid
	/// </summary>
	[LicenseProvider( typeof( LicenseProvider ) )]
	public class GridEx : C1FlexGrid
	{
		/// <summary>
		/// The menu and its three items are built once in the constructor and stay attached for the
		/// grid's lifetime.
		/// </summary>
		private readonly ContextMenuStrip mnuContext;
		private readonly ToolStripMenuItem mnuContextCopyWithHeaders;
		private readonly ToolStripMenuItem mnuContextCopyWithoutHeaders;
		private readonly ToolStripMenuItem mnuContextPaste;

		/// <summary>
		/// Instantiates a new grid with a copy and paste context menu
		/// </summary>
		public GridEx()
		{


			mnuContext = new ContextMenuStrip();
			mnuContext.RenderMode = ToolStripRenderMode.System;
			mnuContext.ShowImageMargin = false;

			mnuContextCopyWithHeaders = new ToolStripMenuItem( "Copy table to Clipboard" );
			mnuContext.Items.Add( mnuContextCopyWithHeaders );

			mnuContextCopyWithoutHeaders = new ToolStripMenuItem( "Copy table without column names" );
			mnuContext.Items.Add( mnuContextCopyWithoutHeaders );

			mnuContextPaste = new ToolStripMenuItem( "Paste Clipboard to table" );
			mnuContext.Items.Add( mnuContextPaste );

			//Attach a context pop up menu to Compare Grid control.
			ContextMenuStrip = mnuContext;

			//Set control border type and selection mode to low profile.
			BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D;
			// Sorting stays off, so grid rows stay in data view order, which the DataMap lookup in
			// the DataView export depends on.
			AllowDragging = AllowDraggingEnum.None;
			AllowSorting = AllowSortingEnum.None;

			//Set the selection mode so that a single cell is low profile.
			SelectionMode = SelectionModeEnum.Cell;


			//Set the draw mode to owner draw.
			DrawMode = DrawModeEnum.OwnerDraw;

			//Register for key down events.
			KeyDown += GridEx_KeyDown;

			//Standard event handlers
			OwnerDrawCell += GridEx_OwnerDrawCell;
			// Visibility of the items is decided on each opening, so later changes to AllowCopy
			// and AllowPaste take effect without rebuilding the menu.
			mnuContext.Opening += mnuContext_Opening;
			mnuContextPaste.Click += mnuContextPaste_Click;
			mnuContextCopyWithHeaders.Click += mnuContextCopyWithHeaders_Click;
			mnuContextCopyWithoutHeaders.Click += mnuContextCopyWithoutHeaders_Click;
		}

		/// <summary>
		/// Conveniense
		/// </summary>
		/// <remarks></remarks>
		public int LastCol
		{
			// Returns -1 when the grid has no columns.
			get { return Cols.Count - 1; }
		}

		/// <summary>
		/// Conveniense
		/// </summary>
		/// <remarks></remarks>
		public int LastRow
		{
			get { return Rows.Count - 1; }
		}

		/// <summary>
		/// Height is calculated so that no space is left blank
		/// </summary>
		/// <remarks></remarks>
		public void AutoSizeBoth()
		{
			Size size = ClientSize;
			// One pixel is added to the last row's bottom edge, e.g. a bottom of 199 gives a
			// client height of 200. Width is handled the same way from the last column's right
			// edge.
			size.Height = Rows[LastRow].Bottom + 1;
			size.Width = Cols[LastCol].Right + 1;
			ClientSize = size;
		}


		/// <summary>
		/// Height is calculated so that no space is left blank
		/// </summary>
		/// <remarks></remarks>
		public void AutoSizeHeight()
		{
			// Only the height changes; the current client width is kept.
			Size size = ClientSize;
			size.Height = Rows[LastRow].Bottom + 1;
			ClientSize = size;
		}


		/// <summary>
		/// Width is calculated so that no space is left blank
		/// </summary>
		/// <remarks></remarks>
		public void AutoSizeWidth()
		{
			// Only the width changes; the current client height is kept.
			Size size = ClientSize;
			size.Width = Cols[LastCol].Right + 1;
			ClientSize = size;
		}




		/// <summary>
		/// Copies the entire grid to the clipboard
		/// </summary>
		/// <param name="writeCaptions">True to copy column headers</param>
		/// <remarks></remarks>
		public void CopyToClipboard( bool writeCaptions )
		{
			// If the datasource is a data table then copy its default view
			var dataTable = base.DataSource as DataTable;
			// A DataTable source is exported through its DefaultView, so the view's current sort
			// and filter decide which rows are copied and in what order.
			if( dataTable != null )
			{
				CopyToClipboard( writeCaptions, dataTable.DefaultView );
			}
			else
			{
				// Any other source is exported from the grid cells, including fixed columns.
				using( var sw = new StringWriter( CultureInfo.CurrentCulture ) )
				{
					SaveDataTableToStream( sw, writeCaptions );
					CopyToClipboard( sw );

				}
			}
		}

		/// <summary>
		/// Copies the data view to the clipboard
		/// </summary>
		/// <param name="abWriteCaptions">True to copy column headers</param>
		/// <param name="aoView">Source for data</param>
		/// <remarks></remarks>
		public void CopyToClipboard( bool abWriteCaptions, DataView aoView )
		{
			if( aoView == null )
			{
				throw new ArgumentNullException( nameof( aoView ) );
			}
			using( var sw = new StringWriter( CultureInfo.CurrentCulture ) )
			{
				SaveDataTableToStream( aoView, sw, abWriteCaptions );

				CopyToClipboard( sw );
			}
		}

		/// <summary>
		/// Empty output clears the clipboard, because Clipboard.SetText throws on a null or empty
		/// string.
		/// </summary>
		private static void CopyToClipboard( StringWriter writer )
		{
			var text = writer.ToString();
			if( string.IsNullOrEmpty( text ) )
			{
				Clipboard.Clear();
			}
			else
			{
				// Put the data in the clipboard memory
				Clipboard.SetText( text );
			}
		}


		/// <summary>
		/// A stack lets nested SuspendRedraw and ResumeRedraw pairs restore the outermost state. A
		/// ResumeRedraw without a matching SuspendRedraw throws InvalidOperationException from Pop.
		/// </summary>
		readonly Stack<bool> moRedraw = new Stack<bool>();
		/// <summary>
		/// Returns the Redraw property to it's previous state
		/// </summary>
		/// <remarks></remarks>
		public void ResumeRedraw()
		{
			Redraw = moRedraw.Pop();
		}

		/// <summary>
		/// Writes tab-separated fields with CRLF between lines and no trailing newline, e.g.
		/// "A\tB\r\n1\t2". Data column i maps to grid column i + Cols.Fixed, and only visible grid
		/// columns are written.
		/// </summary>
		internal void SaveDataTableToStream( DataView aoView, TextWriter aoTextWriter, bool abWriteCaptions )
		{
			var isFirstColumn = true;
			// The CRLF before the first body row is skipped only when no caption line was written.
			var skipNextNewLine = true;

			// Write column captions
			if( abWriteCaptions )
			{
				for( var colIndex = 0; colIndex < aoView.Table.Columns.Count; colIndex++ )
				{
					if( Cols[colIndex + Cols.Fixed].IsVisible )
					{
						if( isFirstColumn )
						{
							isFirstColumn = false;
						}
						else
						{
							aoTextWriter.Write( '\t' );
						}
						// Line breaks inside a caption become spaces so each caption stays on the
						// header line.
						aoTextWriter.Write( aoView.Table.Columns[colIndex].Caption.Replace( "\r\n", " " ) );
					}
				}
				skipNextNewLine = false;
			}

			// Write body
			var rowIndex = 0;

			foreach( DataRowView drView in aoView )
			{
				// Incremented before use, so the first view row reads grid row 1. This assumes
				// exactly one fixed row.
				rowIndex++;
				isFirstColumn = true;
				for( var colIndex = 0; colIndex < aoView.Table.Columns.Count; colIndex++ )
				{
					var gridIndex = colIndex + Cols.Fixed;
					if( Cols[gridIndex].IsVisible )
					{
						if( isFirstColumn )
						{
							isFirstColumn = false;
							if( skipNextNewLine )
							{
								skipNextNewLine = false;
							}
							else
							{
								aoTextWriter.Write( "\r\n" );
							}
						}
						else
						{
							aoTextWriter.Write( '\t' );
						}
						// DBNull values become empty fields.
						if( drView.Row.IsNull( colIndex ) )
						{
							aoTextWriter.Write( "" );
						}
						else
						{
							// Without a DataMap the raw value is written. With one, the grid
							// cell's value is looked up to get the display text; a value the map
							// lacks is written raw.
							if( Cols[gridIndex].DataMap == null )
							{
								aoTextWriter.Write( drView[colIndex].ToString() );
							}
							else
							{
								// Get the DataMap value
								aoTextWriter.Write( ( Cols[gridIndex].DataMap[this[rowIndex, gridIndex]] ?? drView[colIndex] ).ToString() );
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Iterates every column, including fixed ones, while rows start after the fixed rows.
		/// Captions come from the grid columns rather than from a table.
		/// </summary>
		internal void SaveDataTableToStream( TextWriter writer, bool writeCaptions )
		{
			var isFirstColumn = true;
			var skipNextNewLine = true;

			// Write column captions
			if( writeCaptions )
			{
				for( var colIndex = 0; colIndex < Cols.Count; colIndex++ )
				{
					if( Cols[colIndex].IsVisible )
					{
						if( isFirstColumn )
						{
							isFirstColumn = false;
						}
						else
						{
							writer.Write( '\t' );
						}
						writer.Write( Cols[colIndex].Caption.Replace( "\r\n", " " ) );
					}
				}
				skipNextNewLine = false;
			}

			// Write body
			for( var rowIndex = Rows.Fixed; rowIndex < Rows.Count; rowIndex++ )
			{
				isFirstColumn = true;
				for( var colIndex = 0; colIndex < Cols.Count; colIndex++ )
				{
					if( Cols[colIndex].IsVisible )
					{
						if( isFirstColumn )
						{
							isFirstColumn = false;
							if( skipNextNewLine )
							{
								skipNextNewLine = false;
							}
							else
							{
								writer.Write( "\r\n" );
							}
						}
						else
						{
							writer.Write( '\t' );
						}
						// Null cells become empty fields; other values use ToString.
						var value = this[rowIndex, colIndex];
						if( value == null )
						{
							writer.Write( "" );
						}
						else
						{
							writer.Write( value.ToString() );
						}
					}
				}
			}
		}

		/// <summary>
		/// Set the control width based on thhe display resolution
		/// </summary>
		/// <param name="afWidthInches">Screen width in inches</param>
		/// <remarks></remarks>
		public void SetWidth( float afWidthInches )
		{
			using( Graphics graphics = CreateGraphics() )
			{
				// Truncates toward zero, e.g. 2.5 inches at 96 DPI gives 240 pixels.
				Width = ( int )( afWidthInches * graphics.DpiX );
			}
		}

		/// <summary>
		/// Stores the Redraw property state and sets it to False
		/// </summary>
		/// <remarks></remarks>
		public void SuspendRedraw()
		{
			// Must be paired with ResumeRedraw.
			moRedraw.Push( Redraw );
			Redraw = false;
		}

		/// <summary>
		/// Update the number format for grids based on information in the data table extended properties
		/// </summary>
		/// <remarks></remarks>
		public void UpdateColumnFormats()
		{
			var table = base.DataSource as DataTable;
			if( table != null )
			{

				for( var colIndex = 0; colIndex < table.Columns.Count; colIndex++ )
				{
					// The key is the integer 0, not the string "0". A string value is used as the
					// format as it is. A NumberFormatInfo gives "N" plus its decimal digits when
					// it has a group separator, otherwise "F", e.g. "N2" or "F2". Any other value
					// sets an empty format on the column.
					if( table.Columns[colIndex].ExtendedProperties.ContainsKey( 0 ) )
					{
						// Create a standard number format for this column
						var format = "";
						var formatText = table.Columns[colIndex].ExtendedProperties[0] as string;
						if( formatText != null )
						{
							format = formatText;
						}
						else
						{
							if( table.Columns[colIndex].ExtendedProperties[0] is NumberFormatInfo numberFormatInfo )
							{
								if( numberFormatInfo.NumberGroupSeparator.Length == 0 )
								{
									format = "F" + numberFormatInfo.NumberDecimalDigits.ToString( CultureInfo.InvariantCulture );
								}
								else
								{
									format = "N" + numberFormatInfo.NumberDecimalDigits.ToString( CultureInfo.InvariantCulture );
								}
							}
						}

						// Apply the number format for this column
						Cols[Cols.Fixed + colIndex].Format = format;

					}
				}
			}
		}

		/// <summary>
		/// Initialize the styles, by default using message box font as base
		/// </summary>
		[SuppressMessage( "Microsoft.Design", "CA1062:ValidateArgumentsOfPublicMethods" )]
		public void InitializeStyles()
		{
			// Use message box font so that styles are uniform with windows
			InitializeStyles( true );
		}

		/// <summary>
		/// Initialize the styles
		/// </summary>
		/// <param name="useMessageBoxFontAsBase">False to use form font instead of message box font as the base font before initialization</param>
		[SuppressMessage( "Microsoft.Design", "CA1062:ValidateArgumentsOfPublicMethods" )]
		public void InitializeStyles( bool useMessageBoxFontAsBase )
		{
			if( useMessageBoxFontAsBase )
			{
				// Use message box font so that styles are uniform with windows
				Font = SystemFonts.MessageBoxFont;
			}

			//Modify Normal style
			Styles[CellStyleEnum.Normal].Border.Color = Color.FromArgb( 208, 215, 229 );

			//Modify Highlight style
			Styles[CellStyleEnum.Highlight].TextAlign = TextAlignEnum.LeftTop;
		}

		/// <summary>
		/// Make the entire grid read-only, maintaining the same colors as current
		/// </summary>
		[SuppressMessage( "Microsoft.Design", "CA1062:ValidateArgumentsOfPublicMethods" )]
		public void MakeReadOnly()
		{
			AllowEditing = false;
			foreach( Column col in Cols )
			{
				// Only scrollable columns change; fixed columns keep their style.
				if( col.Index >= Cols.Fixed )
				{
					var csColor = col.StyleNew;

					csColor.BackColor = col.StyleDisplay.BackColor;
				}
			}
		}


		#region Events

		/// <summary>
		/// Raised when the paste menu item is clicked
		/// </summary>
		public event EventHandler PasteRequested;

		/// <summary>
		/// Raised when user has pressed a key when table has focus
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// <remarks></remarks>
		private void GridEx_KeyDown( object sender, KeyEventArgs e )
		{
			// Ctrl+C and Ctrl+Insert are handled here only for a single-cell selection; other
			// selections get the grid's default key handling.
			if( Selection.IsSingleCell )
			{
				if( ( e.Control && e.KeyCode == Keys.C ) || ( e.Control && e.KeyCode == Keys.Insert ) )
				{
					base.Copy();
					e.Handled = true;
				}
			}
		}


		/// <summary>
		/// Raised by framework when control needs to be drawn
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// <remarks></remarks>
		private void GridEx_OwnerDrawCell( object sender, OwnerDrawCellEventArgs e )
		{
			// Only the top-left corner cell is drawn here; all other cells are left to the grid.
			if( e.Row == 0 && e.Col == 0 )
			{
				e.DrawCell();
			}
		}


		/// <summary>
		/// When AllowCopy and AllowPaste are both false, the menu is cancelled so it never opens.
		/// </summary>
		private void mnuContext_Opening( object sender, CancelEventArgs e )
		{
			// Show / hide menu items based on properties
			// If nothing is visible then hide and cancel
			if( AllowCopy | AllowPaste )
			{
				mnuContextCopyWithHeaders.Visible = AllowCopy;
				mnuContextCopyWithoutHeaders.Visible = AllowCopy;
				mnuContextPaste.Visible = AllowPaste;
			}
			else
			{
				e.Cancel = true;
			}
		}

		private void mnuContextPaste_Click( object sender, EventArgs e )
		{
			if( AllowPaste )
			{
				// The event args are null, so handlers must not use e.
				PasteRequested?.Invoke( this, null );
			}
		}

		private void mnuContextCopyWithHeaders_Click( object sender, EventArgs e )
		{
			CopyToClipboard( true );
		}

		private void mnuContextCopyWithoutHeaders_Click( object sender, EventArgs e )
		{
			CopyToClipboard( false );
		}

		#endregion


		/// <summary>
		/// Returns the height and width of a control in inches of our physical universe
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		public SizeF SizeInches
		{
			get
			{
				var lSize = default( SizeF );
				using( Graphics graphics = CreateGraphics() )
				{
					// E.g. 192 pixels at 96 DPI gives 2 inches.
					lSize.Height = Height * ( 1f / graphics.DpiY );
					lSize.Width = Width * ( 1f / graphics.DpiX );
				}
				return lSize;
			}
		}

		//--------=========#########======= Interface Properties Below This Poin

		/// <summary>
		/// Sets or returns allow copy usage, if set to false context menu is blocked
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		public bool AllowCopy { get; set; }

		/// <summary>
		/// Sets or return allow paste usage, if set to false context menu is blocked and paste event is never raised
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		public bool AllowPaste { get; set; }
	}
}
