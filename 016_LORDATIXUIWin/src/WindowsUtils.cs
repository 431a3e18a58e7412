using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Controls;
using System.Windows.Forms;
using LORDATIX.UI.Win;
using Control = System.Windows.Forms.Control;
using MessageBox = System.Windows.MessageBox;

namespace LORDATIX.UI.Win
{
	/// <summary>
	/// Various global utilities to encapsulate various system and framework interfaces
	/// </summary>
	public static class WindowsUtils
	{

		private enum eRecentDocsFlag
		{
			SHARD_PIDL = 0x00000001,
			SHARD_PATHA = 0x00000002,
		}

		[DllImport( "Shell32.dll", CharSet = CharSet.Ansi, BestFitMapping = false, ThrowOnUnmappableChar = true )]
		private static extern void SHAddToRecentDocs( eRecentDocsFlag aiFlags,
		 [MarshalAs( UnmanagedType.LPStr )] string asFile );

		/// <summary>
		/// Adds a document to the shell's list of recent documents
		/// </summary>
		/// <param name="asFile"></param>
		/// <remarks></remarks>
		public static void AddToRecentDocs( string asFile )
		{
			// ANSI marshalling with ThrowOnUnmappableChar makes paths containing characters with
			// no ANSI mapping throw instead of being best-fit replaced.
			try
			{
				SHAddToRecentDocs( eRecentDocsFlag.SHARD_PATHA, asFile );
			}
			catch( Exception ex ) when( ex is DllNotFoundException || ex is EntryPointNotFoundException )
			{
				// Without the shell (Mono) there is no list of recent documents.
			}
		}

		/// <summary>
		/// Copies a control to a bitmap
		/// </summary>
		/// <param name="aoControl"></param>
		/// <param name="aoBitmap"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public static bool ControlToBitmap( Control aoControl, Bitmap aoBitmap )
		{
			//http://msdn.microsoft.com/en-us/library/e0w9f63b.aspx

			IntPtr formHandle;
			IntPtr bitmapHandle;
			var lbReturn = false;

			if( aoControl == null )
			{
				throw new ArgumentNullException( "aoControl" );
			}
			if( aoBitmap == null )
			{
				throw new ArgumentNullException( "aoBitmap" );
			}

			// Get a thread-safe hDC for the control's window
			try
			{
				// Copies from the window DC origin, which includes the non-client area, for the
				// bitmap's width and height. Returns true only when BitBlt returns nonzero.
				using( Graphics destGraphics = Graphics.FromImage( aoBitmap ) )
				{
					formHandle = GetWindowDC( aoControl.Handle );
					bitmapHandle = destGraphics.GetHdc();
					if( BitBlt( bitmapHandle, 0, 0, aoBitmap.Width, aoBitmap.Height, formHandle, 0, 0, SRCCOPY ) != 0 )
					{
						lbReturn = true;
					}
					ReleaseDC( aoControl.Handle, formHandle );
					destGraphics.ReleaseHdc( bitmapHandle );
				}
			}
			catch( Exception ex ) when( ex is DllNotFoundException || ex is EntryPointNotFoundException )
			{
				// Without the Win32 calls (Mono) the control paints itself into the bitmap.
				aoControl.DrawToBitmap( aoBitmap, new Rectangle( Point.Empty, aoBitmap.Size ) );
				lbReturn = true;
			}
			catch
			{
				// When the application is not run in full trust, the current hDC of the form cannot be accessed
			}

			// Any exception during the copy leaves the result false.
			return lbReturn;
		}

		/// <summary>
		/// Removes and disposes all controls from a collection
		/// </summary>
		/// <param name="controls"></param>
		/// <remarks></remarks>
		public static void ClearControls( Control.ControlCollection controls )
		{
			try
			{
				// Disposing a child removes it from its parent's collection, so the loop runs
				// backwards to keep the remaining indexes valid.
				for( var i = controls.Count - 1; i >= 0; i-- )
				{
					controls[i]?.Dispose();
				}
			}
			catch
			{
			}
			controls.Clear();
		}

		/// <summary>
		/// Find a child control, including offspring, within a control collection
		/// </summary>
		/// <param name="controls"></param>
		/// <param name="ctrlName"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public static Control FindControl( Control.ControlCollection controls, string ctrlName )
		{
			Control iReturn = null;

			if( controls == null )
			{
				throw new ArgumentNullException( "controls" );
			}

			// Depth-first search where the first match in collection order wins. Names are
			// compared case-sensitively, and null is returned when nothing matches.
			foreach( Control ctrl in controls )
			{
				if( ctrl.Name == ctrlName )
				{
					iReturn = ctrl;
				}
				else
				{
					var lctrlCheck = FindControl( ctrl.Controls, ctrlName );
					if( lctrlCheck != null )
					{
						iReturn = lctrlCheck;
					}
				}
				if( iReturn != null )
				{
					break;
				}
			}

			return iReturn;
		}

		/// <summary>
		/// Gets or sets actual width of a control based on the dpi of the device
		/// </summary>
		/// <param name="aoControl"></param>
		/// <param name="afWidthInches"></param>
		/// <param name="afHeightInches"></param>
		/// <remarks></remarks>
		public static void SetSize( Control aoControl, float afWidthInches, float afHeightInches )
		{
			if( aoControl == null )
			{
				throw new ArgumentNullException( "aoControl" );
			}
			using( Graphics graphics = aoControl.CreateGraphics() )
			{
				// Truncates each axis, e.g. 2 by 1 inch at 96 DPI gives 192 by 96 pixels.
				aoControl.Size = new Size( ( int )( afWidthInches * graphics.DpiX ), ( int )( afHeightInches * graphics.DpiY ) );
			}
		}

		/// <summary>
		/// Show a message box with the same wait for keypress as in .Net message box
		/// </summary>
		/// <param name="owner"></param>
		/// <param name="text"></param>
		/// <param name="caption"></param>
		/// <param name="buttons"></param>
		/// <param name="icon"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public static DialogResult ShowMessageBox( IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon )
		{
			// The default button is always the first one. Right-to-left owners also get
			// right-aligned, right-to-left reading text.
			if( IsRightToLeft( owner ) )
			{
				return System.Windows.Forms.MessageBox.Show( owner, text, caption, buttons, icon, MessageBoxDefaultButton.Button1, MessageBoxOptions.RightAlign | MessageBoxOptions.RtlReading );
			}
			else
			{
				return System.Windows.Forms.MessageBox.Show( owner, text, caption, buttons, icon, MessageBoxDefaultButton.Button1, 0 );
			}
		}

		private static bool IsRightToLeft( IWin32Window owner )
		{
			// Owners that are not WinForms controls fall back to the current UI culture.
			var winforms = owner as Control;
			if ( winforms != null )
			{
				return winforms.RightToLeft == RightToLeft.Yes;
			}
			else
			{
				return System.Globalization.CultureInfo.CurrentUICulture.TextInfo.IsRightToLeft;
			}
		}

		/// <summary>
		/// Find the containing parent form
		/// </summary>
		/// <param name="aoChild"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public static Form FindParentForm( System.Windows.Controls.Control aoChild )
		{
			//http://msdn.microsoft.com/en-us/library/ms742615.aspx
			//http://msdn.microsoft.com/en-us/library/system.windows.forms.integration.elementhost.topleveldescendant.aspx

			//get the windows forms element host associated with this element
			var hwndSrc = ( System.Windows.Interop.HwndSource )System.Windows.PresentationSource.FromDependencyObject( aoChild );
			// The casts require the element to be hosted in an ElementHost whose top-level control
			// is a Form; otherwise they throw.
			var hwnd = hwndSrc.Handle;

			var elementHost = ( System.Windows.Forms.Integration.ElementHost )Control.FromChildHandle( hwnd );

			//get the root window that contains the element
			return ( Form )elementHost.TopLevelControl;
		}





		[DllImport( "gdi32.dll" )]
		private static extern int BitBlt( IntPtr hDestDC, int x, int y, int nWidth, int nHeight, IntPtr hSrcDC, int xSrc, int ySrc, int dwRop );

		[DllImport( "user32" )]
		private static extern int ReleaseDC( IntPtr hWnd, IntPtr hDC );


		[DllImport( "user32.dll" )]
		private static extern IntPtr GetWindowDC( IntPtr hwnd );

		const int SRCCOPY = 0x00CC0020;
	}
}
