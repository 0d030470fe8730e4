namespace CalteRen
{
    partial class frmSuper
    {
        // Required by the Windows Form Designer
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.chkDontLookForNewTable = new System.Windows.Forms.CheckBox();
            this.chkIncludeTableName = new System.Windows.Forms.CheckBox();
            this.chkUseDebug = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // chkDontLookForNewTable
            // 
            this.chkDontLookForNewTable.AutoSize = true;
            this.chkDontLookForNewTable.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F);
            this.chkDontLookForNewTable.Location = new System.Drawing.Point(12, 12);
            this.chkDontLookForNewTable.Name = "chkDontLookForNewTable";
            this.chkDontLookForNewTable.Size = new System.Drawing.Size(300, 24);
            this.chkDontLookForNewTable.TabIndex = 0;
            this.chkDontLookForNewTable.Text = "Do not look for a new table";
            this.chkDontLookForNewTable.CheckedChanged += new System.EventHandler(this.chkDontLookForNewTable_CheckedChanged);
            // 
            // chkIncludeTableName
            // 
            this.chkIncludeTableName.AutoSize = true;
            this.chkIncludeTableName.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F);
            this.chkIncludeTableName.Location = new System.Drawing.Point(12, 42);
            this.chkIncludeTableName.Name = "chkIncludeTableName";
            this.chkIncludeTableName.Size = new System.Drawing.Size(300, 24);
            this.chkIncludeTableName.TabIndex = 1;
            this.chkIncludeTableName.Text = "Only tables of this database";
            this.chkIncludeTableName.CheckedChanged += new System.EventHandler(this.chkIncludeTableName_CheckedChanged);
            // 
            // chkUseDebug
            // 
            this.chkUseDebug.AutoSize = true;
            this.chkUseDebug.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F);
            this.chkUseDebug.Location = new System.Drawing.Point(12, 72);
            this.chkUseDebug.Name = "chkUseDebug";
            this.chkUseDebug.Size = new System.Drawing.Size(300, 24);
            this.chkUseDebug.TabIndex = 2;
            this.chkUseDebug.Text = "Debug log";
            this.chkUseDebug.CheckedChanged += new System.EventHandler(this.chkUseDebug_CheckedChanged);
            // 
            // frmSuper
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(330, 110);
            this.Controls.Add(this.chkUseDebug);
            this.Controls.Add(this.chkIncludeTableName);
            this.Controls.Add(this.chkDontLookForNewTable);
            this.Name = "frmSuper";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Super";
            this.Load += new System.EventHandler(this.frmSuper_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        internal System.Windows.Forms.CheckBox chkDontLookForNewTable;
        internal System.Windows.Forms.CheckBox chkIncludeTableName;
        internal System.Windows.Forms.CheckBox chkUseDebug;
    }
}
