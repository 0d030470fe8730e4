namespace CalteRen
{
    partial class frmMain
    {
        // Required by the Windows Form Designer
        private System.ComponentModel.IContainer components = null;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.MenuStrip1 = new System.Windows.Forms.MenuStrip();
            this.FileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.PasswordToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.DebugToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.AboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ExitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.SettingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.SuperToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.StatusStrip1 = new System.Windows.Forms.StatusStrip();
            this.tsDranoliaHB = new System.Windows.Forms.ToolStripStatusLabel();
            this.tsRecords = new System.Windows.Forms.ToolStripStatusLabel();
            this.tsLastCollected = new System.Windows.Forms.ToolStripStatusLabel();
            this.tsTable = new System.Windows.Forms.ToolStripStatusLabel();
            this.lblStatus = new System.Windows.Forms.Label();
            this.tmrHB = new System.Windows.Forms.Timer(this.components);
            this.tmrdatacheck = new System.Windows.Forms.Timer(this.components);
            this.MenuStrip1.SuspendLayout();
            this.StatusStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // MenuStrip1
            // 
            this.MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.FileToolStripMenuItem, this.SettingsToolStripMenuItem, this.SuperToolStripMenuItem });
            this.MenuStrip1.Location = new System.Drawing.Point(0, 0);
            this.MenuStrip1.Name = "MenuStrip1";
            this.MenuStrip1.Size = new System.Drawing.Size(480, 24);
            this.MenuStrip1.TabIndex = 0;
            // 
            // FileToolStripMenuItem
            // 
            this.FileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] { this.PasswordToolStripMenuItem, this.DebugToolStripMenuItem, this.AboutToolStripMenuItem, this.ExitToolStripMenuItem });
            this.FileToolStripMenuItem.Name = "FileToolStripMenuItem";
            this.FileToolStripMenuItem.Text = "File";
            // 
            // PasswordToolStripMenuItem
            // 
            this.PasswordToolStripMenuItem.Name = "PasswordToolStripMenuItem";
            this.PasswordToolStripMenuItem.Text = "Password";
            this.PasswordToolStripMenuItem.Click += new System.EventHandler(this.PasswordToolStripMenuItem_Click);
            // 
            // DebugToolStripMenuItem
            // 
            this.DebugToolStripMenuItem.Name = "DebugToolStripMenuItem";
            this.DebugToolStripMenuItem.Text = "Debug";
            this.DebugToolStripMenuItem.Click += new System.EventHandler(this.DebugToolStripMenuItem_Click);
            // 
            // AboutToolStripMenuItem
            // 
            this.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem";
            this.AboutToolStripMenuItem.Text = "About";
            this.AboutToolStripMenuItem.Click += new System.EventHandler(this.AboutToolStripMenuItem_Click);
            // 
            // ExitToolStripMenuItem
            // 
            this.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem";
            this.ExitToolStripMenuItem.Text = "Exit";
            this.ExitToolStripMenuItem.Click += new System.EventHandler(this.ExitToolStripMenuItem_Click);
            // 
            // SettingsToolStripMenuItem
            // 
            this.SettingsToolStripMenuItem.Enabled = false;
            this.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem";
            this.SettingsToolStripMenuItem.Text = "Settings";
            this.SettingsToolStripMenuItem.Click += new System.EventHandler(this.SettingsToolStripMenuItem_Click);
            // 
            // SuperToolStripMenuItem
            // 
            this.SuperToolStripMenuItem.Name = "SuperToolStripMenuItem";
            this.SuperToolStripMenuItem.Text = "Super";
            this.SuperToolStripMenuItem.Visible = false;
            this.SuperToolStripMenuItem.Click += new System.EventHandler(this.SuperToolStripMenuItem_Click);
            // 
            // StatusStrip1
            // 
            this.StatusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { this.tsDranoliaHB, this.tsRecords, this.tsLastCollected, this.tsTable });
            this.StatusStrip1.Location = new System.Drawing.Point(0, 156);
            this.StatusStrip1.Name = "StatusStrip1";
            this.StatusStrip1.Size = new System.Drawing.Size(480, 24);
            this.StatusStrip1.TabIndex = 1;
            // 
            // tsDranoliaHB
            // 
            this.tsDranoliaHB.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
            this.tsDranoliaHB.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken;
            this.tsDranoliaHB.Name = "tsDranoliaHB";
            this.tsDranoliaHB.Text = "statDranoliaCon";
            // 
            // tsRecords
            // 
            this.tsRecords.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
            this.tsRecords.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken;
            this.tsRecords.Name = "tsRecords";
            this.tsRecords.Text = "Records";
            // 
            // tsLastCollected
            // 
            this.tsLastCollected.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
            this.tsLastCollected.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken;
            this.tsLastCollected.Name = "tsLastCollected";
            this.tsLastCollected.Text = "Last";
            // 
            // tsTable
            // 
            this.tsTable.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
            this.tsTable.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken;
            this.tsTable.Name = "tsTable";
            this.tsTable.Text = "Table";
            // 
            // lblStatus
            // 
            this.lblStatus.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblStatus.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F);
            this.lblStatus.Location = new System.Drawing.Point(0, 24);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(480, 132);
            this.lblStatus.TabIndex = 2;
            // 
            // tmrHB
            // 
            this.tmrHB.Interval = 5000;
            this.tmrHB.Tick += new System.EventHandler(this.tmrHB_Tick);
            // 
            // tmrdatacheck
            // 
            this.tmrdatacheck.Interval = 1000;
            this.tmrdatacheck.Tick += new System.EventHandler(this.tmrdatacheck_Tick);
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(480, 180);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.StatusStrip1);
            this.Controls.Add(this.MenuStrip1);
            this.MainMenuStrip = this.MenuStrip1;
            this.Name = "frmMain";
            this.Text = "CalteRen";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmMain_FormClosing);
            this.Load += new System.EventHandler(this.frmMain_Load);
            this.MenuStrip1.ResumeLayout(false);
            this.MenuStrip1.PerformLayout();
            this.StatusStrip1.ResumeLayout(false);
            this.StatusStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.MenuStrip MenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem FileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem PasswordToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem DebugToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem AboutToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem ExitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem SettingsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem SuperToolStripMenuItem;
        private System.Windows.Forms.StatusStrip StatusStrip1;
        private System.Windows.Forms.ToolStripStatusLabel tsDranoliaHB;
        private System.Windows.Forms.ToolStripStatusLabel tsRecords;
        private System.Windows.Forms.ToolStripStatusLabel tsLastCollected;
        private System.Windows.Forms.ToolStripStatusLabel tsTable;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.Timer tmrHB;
        private System.Windows.Forms.Timer tmrdatacheck;
    }
}
