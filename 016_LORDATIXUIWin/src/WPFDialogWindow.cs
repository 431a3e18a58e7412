/*
 * A WPF window base that behaves like a dialog over either a Windows Forms form or a WPF window.
 * Show(parent) records the owner only while the dialog is hidden. While the dialog is visible its
 * owner stays disabled, minimizing the dialog minimizes the owner, and closing re-enables and
 * activates the owner, then forgets it. When both owners are set, the Forms owner wins because
 * every handler checks it first.
 */
using System;
using System.ComponentModel;
using System.Windows;

namespace LORDATIX.UI.Win
{
	/// <summary>
	/// Base class for WPF dialogs
	/// </summary>
	public abstract class WPFDialogWindow : Window
	{
		#region PROPERTIES
		private System.Windows.Forms.Form WinFormsOwner { get; set; }
		private Window WpfOwner { get; set; }
		private System.Windows.Interop.WindowInteropHelper WindowHelper { get; set; }
		/// <summary>
		/// 
		/// </summary>
		/// <remarks></remarks>
		public WPFDialogWindow()
		{
			IsVisibleChanged += WPFDialogWindow_IsVisibleChanged;
			StateChanged += WPFDialogWindow_StateChanged;
			Closing += WPFDialogWindow_Closing;
		}

		#endregion
		#region EVENTS
		private void WPFDialogWindow_Closing( object sender, CancelEventArgs e )
		{
			if( WinFormsOwner != null )
			{
				WinFormsOwner.Enabled = true;
				WinFormsOwner.Activate();
				WinFormsOwner = null;
			}
			else if( WpfOwner != null )
			{
				WpfOwner.IsEnabled = true;
				WpfOwner.Activate();
				WpfOwner = null;
			}
		}

		private void WPFDialogWindow_IsVisibleChanged( object sender, DependencyPropertyChangedEventArgs e )
		{
			if( WinFormsOwner != null )
			{
				WinFormsOwner.Enabled = Visibility != Visibility.Visible;
			}
			else if( WpfOwner != null )
			{
				WpfOwner.IsEnabled = Visibility != Visibility.Visible;
			}
		}

		private void WPFDialogWindow_StateChanged( object sender, EventArgs e )
		{
			if( WinFormsOwner != null )
			{
				// Any state other than Minimized, Maximized included, restores the owner to
				// Normal.
				WinFormsOwner.WindowState = WindowState == WindowState.Minimized ? System.Windows.Forms.FormWindowState.Minimized : System.Windows.Forms.FormWindowState.Normal;
			}
			else if( WpfOwner != null )
			{
				WpfOwner.WindowState = WindowState == WindowState.Minimized ? WindowState.Minimized : WindowState.Normal;
			}
		}

		#endregion
		#region METHODS

		/// <summary>
		/// </summary>
		/// <param name="aoParent">Optional parent to ensure dialog is centered</param>
		/// <remarks></remarks>
		public void Show( System.Windows.Forms.Form aoParent )
		{
			if( WindowHelper == null )
			{
				// Created once, on the first Forms show, so that keyboard input reaches this
				// window while a Windows Forms message loop runs.
				WindowHelper = new System.Windows.Interop.WindowInteropHelper( this );
				System.Windows.Forms.Integration.ElementHost.EnableModelessKeyboardInterop( this );
			}
			// The owner is replaced only while hidden, so calling Show again on a visible dialog
			// keeps the first owner.
			if( Visibility != Visibility.Visible )
			{
				WinFormsOwner = aoParent;
				if( aoParent != null )
				{
					WindowHelper.Owner = aoParent.Handle;
				}
			}
			Show();
		}

		/// <summary>
		/// </summary>
		/// <param name="aoParent">Optional parent to ensure dialog is centered</param>
		/// <remarks></remarks>
		public void Show( Window aoParent )
		{
			if( Visibility != Visibility.Visible )
			{
				// This overload sets no interop owner handle; it only ties enabling and window
				// state to the parent.
				WpfOwner = aoParent;
			}
			Show();
		}
		#endregion

	}
}
