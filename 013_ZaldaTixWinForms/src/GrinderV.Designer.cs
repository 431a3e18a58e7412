namespace ZaldaTix.WinForms;

partial class GrinderV
{
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing)
    {
        if (disposing && (components != null))
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    #region Component Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
        this.txtHeadPosition = new System.Windows.Forms.TextBox();
        this.lblHeadPosition = new System.Windows.Forms.Label();
        this.lblWheelbase = new System.Windows.Forms.Label();
        this.txtWheelbase = new System.Windows.Forms.TextBox();
        this.lblTandemSpread = new System.Windows.Forms.Label();
        this.txtTandemSpread = new System.Windows.Forms.TextBox();
        this.lblShortCutoffWavelength = new System.Windows.Forms.Label();
        this.txtShortCutoffWavelength = new System.Windows.Forms.TextBox();
        this.panel1 = new System.Windows.Forms.Panel();
        this.panel1.SuspendLayout();
        this.SuspendLayout();
        // 
        // txtHeadPosition
        // 
        this.txtHeadPosition.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
        this.txtHeadPosition.Location = new System.Drawing.Point(220, 0);
        this.txtHeadPosition.Name = "txtHeadPosition";
        this.txtHeadPosition.Size = new System.Drawing.Size(80, 20);
        this.txtHeadPosition.TabIndex = 1;
        this.txtHeadPosition.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // lblHeadPosition
        // 
        this.lblHeadPosition.AutoSize = true;
        this.lblHeadPosition.Location = new System.Drawing.Point(3, 3);
        this.lblHeadPosition.Name = "lblHeadPosition";
        this.lblHeadPosition.Size = new System.Drawing.Size(80, 13);
        this.lblHeadPosition.TabIndex = 0;
        this.lblHeadPosition.Text = "lblHeadPosition";
        // 
        // lblWheelbase
        // 
        this.lblWheelbase.AutoSize = true;
        this.lblWheelbase.Location = new System.Drawing.Point(3, 29);
        this.lblWheelbase.Name = "lblWheelbase";
        this.lblWheelbase.Size = new System.Drawing.Size(71, 13);
        this.lblWheelbase.TabIndex = 2;
        this.lblWheelbase.Text = "lblWheelbase";
        // 
        // txtWheelbase
        // 
        this.txtWheelbase.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
        this.txtWheelbase.Location = new System.Drawing.Point(220, 26);
        this.txtWheelbase.Name = "txtWheelbase";
        this.txtWheelbase.Size = new System.Drawing.Size(80, 20);
        this.txtWheelbase.TabIndex = 3;
        this.txtWheelbase.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // lblTandemSpread
        // 
        this.lblTandemSpread.AutoSize = true;
        this.lblTandemSpread.Location = new System.Drawing.Point(3, 55);
        this.lblTandemSpread.Name = "lblTandemSpread";
        this.lblTandemSpread.Size = new System.Drawing.Size(90, 13);
        this.lblTandemSpread.TabIndex = 4;
        this.lblTandemSpread.Text = "lblTandemSpread";
        // 
        // txtTandemSpread
        // 
        this.txtTandemSpread.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
        this.txtTandemSpread.Location = new System.Drawing.Point(220, 52);
        this.txtTandemSpread.Name = "txtTandemSpread";
        this.txtTandemSpread.Size = new System.Drawing.Size(80, 20);
        this.txtTandemSpread.TabIndex = 5;
        this.txtTandemSpread.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // lblShortCutoffWavelength
        // 
        this.lblShortCutoffWavelength.AutoSize = true;
        this.lblShortCutoffWavelength.Location = new System.Drawing.Point(3, 81);
        this.lblShortCutoffWavelength.Name = "lblShortCutoffWavelength";
        this.lblShortCutoffWavelength.Size = new System.Drawing.Size(128, 13);
        this.lblShortCutoffWavelength.TabIndex = 6;
        this.lblShortCutoffWavelength.Text = "lblShortCutoffWavelength";
        // 
        // txtShortCutoffWavelength
        // 
        this.txtShortCutoffWavelength.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
        this.txtShortCutoffWavelength.Location = new System.Drawing.Point(220, 78);
        this.txtShortCutoffWavelength.Name = "txtShortCutoffWavelength";
        this.txtShortCutoffWavelength.Size = new System.Drawing.Size(80, 20);
        this.txtShortCutoffWavelength.TabIndex = 7;
        this.txtShortCutoffWavelength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // panel1
        // 
        this.panel1.Controls.Add(this.txtHeadPosition);
        this.panel1.Controls.Add(this.lblShortCutoffWavelength);
        this.panel1.Controls.Add(this.txtWheelbase);
        this.panel1.Controls.Add(this.lblTandemSpread);
        this.panel1.Controls.Add(this.txtShortCutoffWavelength);
        this.panel1.Controls.Add(this.lblWheelbase);
        this.panel1.Controls.Add(this.txtTandemSpread);
        this.panel1.Controls.Add(this.lblHeadPosition);
        this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
        this.panel1.Location = new System.Drawing.Point(0, 0);
        this.panel1.Name = "panel1";
        this.panel1.Size = new System.Drawing.Size(300, 100);
        this.panel1.TabIndex = 8;
        // 
        // GrinderV
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.Controls.Add(this.panel1);
        this.Name = "GrinderV";
        this.Size = new System.Drawing.Size(300, 100);
        this.panel1.ResumeLayout(false);
        this.panel1.PerformLayout();
        this.ResumeLayout(false);
    }

    #endregion

    private System.Windows.Forms.TextBox txtHeadPosition;
    private System.Windows.Forms.Label lblHeadPosition;
    private System.Windows.Forms.Label lblWheelbase;
    private System.Windows.Forms.TextBox txtWheelbase;
    private System.Windows.Forms.Label lblTandemSpread;
    private System.Windows.Forms.TextBox txtTandemSpread;
    private System.Windows.Forms.Label lblShortCutoffWavelength;
    private System.Windows.Forms.TextBox txtShortCutoffWavelength;
    private System.Windows.Forms.Panel panel1;
}
