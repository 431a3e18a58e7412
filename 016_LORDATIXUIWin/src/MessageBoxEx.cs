using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace LORDATIX.UI.Win
{
	/// <summary>
	/// Represents a Form class that you can use to notify the user about system condition.
	/// </summary>
	public class MessageBoxEx : Form
	{
		#region Fields

		private IContainer components;
		private PictureBox picIcon;
		private Label lblMessage;
		private TableLayoutPanel tblButtons;


		#endregion


		#region Properties

		/// <summary>
		/// Gets or sets the icon type of the message box.
		/// </summary>
		public MessageBoxIcon IconType { get; set; }

		public string Message
		{
			get { return lblMessage.Text; }
			set { lblMessage.Text = value; }
		}
		#endregion

		/// <summary>
		/// Represents a Form class that you can use to notify the user about system condition.
		/// </summary>
		public MessageBoxEx()
		{
			InitializeComponent();

			// Applied after the designer layout, so the minimum of 450 by 300 overrides the
			// smaller designer client size.
			MinimumSize = new Size( 450, 300 );
			Font = SystemFonts.MessageBoxFont;

			FormBorderStyle = FormBorderStyle.FixedDialog;

			picIcon.Paint += PicIcon_Paint;
			Resize += MessageBoxEx_Resize;
		}



		readonly List<Button> moButtons = new List<Button>();

		#region Methods




		/// <summary>
		/// Paints an icon based on IconType property
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void PicIcon_Paint( object sender, PaintEventArgs e )
		{
			// Error and Stop share Hand's value, Information shares Asterisk's, and Warning shares
			// Exclamation's, so those names draw the same icons.
			switch( IconType )
			{
				case MessageBoxIcon.Hand:
					e.Graphics.DrawIcon( SystemIcons.Error, 0, 0 );
					break;

				case MessageBoxIcon.Asterisk:
					e.Graphics.DrawIcon( SystemIcons.Information, 0, 0 );
					break;

				case MessageBoxIcon.None:
					// None paints the box in the form's back colour.
					e.Graphics.Clear( BackColor );
					break;

				case MessageBoxIcon.Question:
					e.Graphics.DrawIcon( SystemIcons.Question, 0, 0 );
					break;

				case MessageBoxIcon.Exclamation:
					e.Graphics.DrawIcon( SystemIcons.Warning, 0, 0 );
					break;
			}
		}

		/// <summary>
		/// Creates and adds a button to the message box form.
		/// </summary>
		/// <param name="asText">Text that will be displayed on the new button.</param>
		/// <param name="aiDialogResult">Dialog-box result that is returned, when the button is clicked.</param>
		/// <remarks></remarks>
		public void AddButton( string asText, DialogResult aiDialogResult )
		{
			var lButton = new Button { Text = asText, DialogResult = aiDialogResult, AutoSize = true };
			moButtons.Add( lButton );

			// The designer starts with one column, and the second button adds one. Later buttons
			// get columns through GrowStyle.AddColumns.
			if( moButtons.Count == 2 )
			{
				tblButtons.ColumnCount++;
			}


			tblButtons.Controls.Add( lButton );

			lButton.Click += ButtonClick;
			// Recomputed after every button: the panel's right edge plus 72, e.g. left 72 and
			// width 160 give 304. MinimumSize still applies.
			Width = tblButtons.Left + tblButtons.Width + 72;
		}

		/// <summary>
		/// Closes the form whenever any button is clicked.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void ButtonClick( object sender, EventArgs e )
		{
			// Handlers are detached and the list cleared on the first click, so the button count
			// starts from zero if buttons are added again.
			foreach( var button in moButtons )
			{
				button.Click -= ButtonClick;
			}

			moButtons.Clear();
			DialogResult = ( ( Button )sender ).DialogResult;

			Close();
		}

		/// <summary>
		/// Centers buttons below message box whenever form is resized.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// <remarks></remarks>
		private void MessageBoxEx_Resize( object sender, EventArgs e )
		{
			// Centres the button panel, e.g. a form width of 450 and a panel width of 200 give a
			// left of 125.
			tblButtons.Left = ( Width - tblButtons.Width ) / 2;
		}

		#endregion

		#region Designer Method

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose( bool disposing )
		{
			if( disposing && ( components != null ) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#endregion
		#region Designer Code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			picIcon = new PictureBox();
			lblMessage = new Label();
			tblButtons = new TableLayoutPanel();
			( ( System.ComponentModel.ISupportInitialize )( picIcon ) ).BeginInit();
			SuspendLayout();
			//
			//picIcon
			//
			picIcon.Location = new Point( 18, 12 );
			picIcon.Name = "picIcon";
			picIcon.Size = new Size( 32, 32 );
			picIcon.TabIndex = 0;
			picIcon.TabStop = false;
			//
			//lblMessage
			//
			lblMessage.Anchor = ( ( AnchorStyles )( ( ( AnchorStyles.Top | AnchorStyles.Left ) | AnchorStyles.Right ) ) );
			lblMessage.Location = new Point( 79, 12 );
			lblMessage.Name = "lblMessage";
			lblMessage.Size = new Size( 215, 89 );
			lblMessage.TabIndex = 0;
			//
			//tblButtons
			//
			tblButtons.Anchor = ( ( AnchorStyles )( ( ( AnchorStyles.Bottom | AnchorStyles.Left ) | AnchorStyles.Right ) ) );
			tblButtons.AutoSize = true;
			tblButtons.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			tblButtons.ColumnCount = 1;
			tblButtons.ColumnStyles.Add( new ColumnStyle() );
			tblButtons.ColumnStyles.Add( new ColumnStyle() );
			tblButtons.GrowStyle = TableLayoutPanelGrowStyle.AddColumns;
			tblButtons.Location = new Point( 72, 139 );
			tblButtons.Name = "tblButtons";
			tblButtons.RowCount = 1;
			tblButtons.RowStyles.Add( new RowStyle( SizeType.Percent, 100.0F ) );
			tblButtons.Size = new Size( 0, 0 );
			tblButtons.TabIndex = 1;
			//
			//MessageBoxEx
			//
			AutoScaleDimensions = new SizeF( 6.0F, 13.0F );
			AutoScaleMode = AutoScaleMode.Font;
			ClientSize = new Size( 306, 155 );
			Controls.Add( tblButtons );
			Controls.Add( lblMessage );
			Controls.Add( picIcon );
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "MessageBoxEx";
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = "MessageBoxEx";
			( ( System.ComponentModel.ISupportInitialize )( picIcon ) ).EndInit();
			ResumeLayout( false );
			PerformLayout();

		}
		#endregion
	}
}
