namespace ZaldaTix.WinForms
{
    partial class SamRideQualityInputsV
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.grpInputs = new System.Windows.Forms.GroupBox();
            this.tblLayout = new System.Windows.Forms.TableLayoutPanel();
            this.btnHistogram = new System.Windows.Forms.Button();
            this.lblThreshold = new System.Windows.Forms.Label();
            this.cboRideQuality = new System.Windows.Forms.ComboBox();
            this.txtThreshold = new System.Windows.Forms.TextBox();
            this.lblSegmentLength = new System.Windows.Forms.Label();
            this.txtSegmentLength = new System.Windows.Forms.TextBox();
            this.lblRideQuality = new System.Windows.Forms.Label();
            this.grpInputs.SuspendLayout();
            this.tblLayout.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpInputs
            // 
            this.grpInputs.BackColor = System.Drawing.SystemColors.Control;
            this.grpInputs.Controls.Add(this.tblLayout);
            this.grpInputs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpInputs.Location = new System.Drawing.Point(0, 0);
            this.grpInputs.Name = "grpInputs";
            this.grpInputs.Size = new System.Drawing.Size(421, 320);
            this.grpInputs.TabIndex = 0;
            this.grpInputs.TabStop = false;
            this.grpInputs.Text = "grpInputs";
            // 
            // tblLayout
            // 
            this.tblLayout.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tblLayout.AutoSize = true;
            this.tblLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tblLayout.ColumnCount = 2;
            this.tblLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tblLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tblLayout.Controls.Add(this.btnHistogram, 1, 3);
            this.tblLayout.Controls.Add(this.lblThreshold, 0, 2);
            this.tblLayout.Controls.Add(this.cboRideQuality, 1, 0);
            this.tblLayout.Controls.Add(this.txtThreshold, 1, 2);
            this.tblLayout.Controls.Add(this.lblSegmentLength, 0, 1);
            this.tblLayout.Controls.Add(this.txtSegmentLength, 1, 1);
            this.tblLayout.Controls.Add(this.lblRideQuality, 0, 0);
            this.tblLayout.Location = new System.Drawing.Point(6, 19);
            this.tblLayout.Name = "tblLayout";
            this.tblLayout.RowCount = 4;
            this.tblLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblLayout.Size = new System.Drawing.Size(409, 108);
            this.tblLayout.TabIndex = 1;
            // 
            // btnHistogram
            // 
            this.btnHistogram.Location = new System.Drawing.Point(306, 82);
            this.btnHistogram.Name = "btnHistogram";
            this.btnHistogram.Size = new System.Drawing.Size(100, 23);
            this.btnHistogram.TabIndex = 6;
            this.btnHistogram.Text = "btnHistogram";
            this.btnHistogram.UseVisualStyleBackColor = true;
            this.btnHistogram.Click += new System.EventHandler(this.btnHistogram_Click);
            // 
            // lblThreshold
            // 
            this.lblThreshold.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.lblThreshold.AutoSize = true;
            this.lblThreshold.Location = new System.Drawing.Point(3, 53);
            this.lblThreshold.Name = "lblThreshold";
            this.lblThreshold.Size = new System.Drawing.Size(64, 26);
            this.lblThreshold.TabIndex = 4;
            this.lblThreshold.Text = "lblThreshold";
            this.lblThreshold.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboRideQuality
            // 
            this.cboRideQuality.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cboRideQuality.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboRideQuality.FormattingEnabled = true;
            this.cboRideQuality.Location = new System.Drawing.Point(306, 3);
            this.cboRideQuality.Name = "cboRideQuality";
            this.cboRideQuality.Size = new System.Drawing.Size(100, 21);
            this.cboRideQuality.TabIndex = 1;
            this.cboRideQuality.SelectedIndexChanged += new System.EventHandler(this.cboRideQuality_SelectedIndexChanged);
            // 
            // txtThreshold
            // 
            this.txtThreshold.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtThreshold.Location = new System.Drawing.Point(306, 56);
            this.txtThreshold.Name = "txtThreshold";
            this.txtThreshold.Size = new System.Drawing.Size(100, 20);
            this.txtThreshold.TabIndex = 5;
            this.txtThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.txtThreshold.TextChanged += new System.EventHandler(this.txtThreshold_TextChanged);
            // 
            // lblSegmentLength
            // 
            this.lblSegmentLength.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.lblSegmentLength.AutoSize = true;
            this.lblSegmentLength.Location = new System.Drawing.Point(3, 27);
            this.lblSegmentLength.Name = "lblSegmentLength";
            this.lblSegmentLength.Size = new System.Drawing.Size(92, 26);
            this.lblSegmentLength.TabIndex = 2;
            this.lblSegmentLength.Text = "lblSegmentLength";
            this.lblSegmentLength.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtSegmentLength
            // 
            this.txtSegmentLength.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSegmentLength.Location = new System.Drawing.Point(306, 30);
            this.txtSegmentLength.Name = "txtSegmentLength";
            this.txtSegmentLength.Size = new System.Drawing.Size(100, 20);
            this.txtSegmentLength.TabIndex = 3;
            this.txtSegmentLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.txtSegmentLength.TextChanged += new System.EventHandler(this.txtSegmentLength_TextChanged);
            // 
            // lblRideQuality
            // 
            this.lblRideQuality.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.lblRideQuality.AutoSize = true;
            this.lblRideQuality.Location = new System.Drawing.Point(3, 0);
            this.lblRideQuality.Name = "lblRideQuality";
            this.lblRideQuality.Size = new System.Drawing.Size(71, 27);
            this.lblRideQuality.TabIndex = 0;
            this.lblRideQuality.Text = "lblRideQuality";
            this.lblRideQuality.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // SamRideQualityInputsV
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.PaleGreen;
            this.Controls.Add(this.grpInputs);
            this.Name = "SamRideQualityInputsV";
            this.Size = new System.Drawing.Size(421, 320);
            this.grpInputs.ResumeLayout(false);
            this.grpInputs.PerformLayout();
            this.tblLayout.ResumeLayout(false);
            this.tblLayout.PerformLayout();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.GroupBox grpInputs;
        private System.Windows.Forms.Label lblThreshold;
        private System.Windows.Forms.Label lblSegmentLength;
        private System.Windows.Forms.TextBox txtThreshold;
        private System.Windows.Forms.TextBox txtSegmentLength;
        private System.Windows.Forms.ComboBox cboRideQuality;
        private System.Windows.Forms.Label lblRideQuality;
        private System.Windows.Forms.Button btnHistogram;
        private System.Windows.Forms.TableLayoutPanel tblLayout;
    }
}
