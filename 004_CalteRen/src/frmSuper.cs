/*
 * Shows three check boxes that mirror whether three flag files exist in the current directory.
 * Load sets each box from File.Exists, and each CheckedChanged handler passes the new state to
 * SetFlagFile. Setting Checked in Load raises CheckedChanged when the value changes, so loading a
 * ticked box re-creates its file empty.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace CalteRen
{
    // Each option is on when its flag file exists; ticking creates the file, unticking deletes it.
    public partial class frmSuper : Form
    {
        public frmSuper()
        {
            InitializeComponent();
        }

        private void frmSuper_Load(object sender, EventArgs e)
        {
            chkDontLookForNewTable.Checked = File.Exists("w_DontLookForNewTable.brarerix");
            chkIncludeTableName.Checked = File.Exists("w_includetablename.brarerix");
            chkUseDebug.Checked = File.Exists("usedebug.brarerix");
        }

        /// <summary>
        /// File.Create truncates an existing file to zero length, and Close releases the handle at
        /// once so the file is not left open. Only existence carries the option, never content.
        /// </summary>
        private static void SetFlagFile(string FileName, bool Present)
        {
            if (Present)
                File.Create(FileName).Close();
            else if (File.Exists(FileName))
                File.Delete(FileName);
        }

        private void chkDontLookForNewTable_CheckedChanged(object sender, EventArgs e)
        {
            SetFlagFile("w_DontLookForNewTable.brarerix", chkDontLookForNewTable.Checked);
        }

        private void chkIncludeTableName_CheckedChanged(object sender, EventArgs e)
        {
            SetFlagFile("w_includetablename.brarerix", chkIncludeTableName.Checked);
        }

        private void chkUseDebug_CheckedChanged(object sender, EventArgs e)
        {
            SetFlagFile("usedebug.brarerix", chkUseDebug.Checked);
        }
    }
}
