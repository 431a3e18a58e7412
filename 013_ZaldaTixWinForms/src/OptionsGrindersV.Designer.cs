namespace ZaldaTix.WinForms
{
    partial class OptionsGrindersV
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.btnCopy = new System.Windows.Forms.Button();
            this.tvGrinders = new System.Windows.Forms.TreeView();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.ucGrinderV = new ZaldaTix.WinForms.GrinderV();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnAdd
            // 
            this.btnAdd.Location = new System.Drawing.Point(3, 483);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(75, 23);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "btnAdd";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnRemove
            // 
            this.btnRemove.Location = new System.Drawing.Point(165, 483);
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Size = new System.Drawing.Size(75, 23);
            this.btnRemove.TabIndex = 3;
            this.btnRemove.Text = "btnRemove";
            this.btnRemove.UseVisualStyleBackColor = true;
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // btnCopy
            // 
            this.btnCopy.Location = new System.Drawing.Point(84, 483);
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.Size = new System.Drawing.Size(75, 23);
            this.btnCopy.TabIndex = 2;
            this.btnCopy.Text = "btnCopy";
            this.btnCopy.UseVisualStyleBackColor = true;
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // tvGrinders
            // 
            this.tvGrinders.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.tableLayoutPanel1.SetColumnSpan(this.tvGrinders, 3);
            this.tvGrinders.HideSelection = false;
            this.tvGrinders.LabelEdit = true;
            this.tvGrinders.Location = new System.Drawing.Point(0, 0);
            this.tvGrinders.Margin = new System.Windows.Forms.Padding(0);
            this.tvGrinders.Name = "tvGrinders";
            this.tvGrinders.ShowLines = false;
            this.tvGrinders.ShowPlusMinus = false;
            this.tvGrinders.ShowRootLines = false;
            this.tvGrinders.Size = new System.Drawing.Size(247, 480);
            this.tvGrinders.TabIndex = 0;
            this.tvGrinders.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.tvGrinders_AfterLabelEdit);
            this.tvGrinders.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvGrinders_AfterSelect);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.Controls.Add(this.btnAdd, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.btnCopy, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.tvGrinders, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.btnRemove, 2, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(247, 509);
            this.tableLayoutPanel1.TabIndex = 2;
            // 
            // ucGrinderV
            // 
            this.ucGrinderV.DataSource = null;
            this.ucGrinderV.Location = new System.Drawing.Point(256, 3);
            this.ucGrinderV.Name = "ucGrinderV";
            this.ucGrinderV.Size = new System.Drawing.Size(251, 101);
            this.ucGrinderV.TabIndex = 3;
            // 
            // OptionsGrindersV
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.ucGrinderV);
            this.Name = "OptionsGrindersV";
            this.Size = new System.Drawing.Size(653, 509);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private GrinderV ucGrinderV;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnRemove;
        private System.Windows.Forms.Button btnCopy;
        private System.Windows.Forms.TreeView tvGrinders;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
    }
}
