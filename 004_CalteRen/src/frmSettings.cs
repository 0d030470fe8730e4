/*
 * Lets the user view and edit the database connection settings held by the owning main form, and
 * saves them as one ASCII file per setting in the current directory. Load copies each field of the
 * owner's ConnectionDetails into a text box. Save trims every box and writes it to its file,
 * overwriting what was there. The appclosed flag then decides whether FormClosing asks before
 * discarding edits. The form must be shown with a frmMain as its Owner, since Load casts Owner to
 * that type.
 */
using System;
using System.Text;
using System.Windows.Forms;

namespace CalteRen
{
    public partial class frmSettings : Form
    {
        // Only Save and Clear set this, so closing any other way goes through the unsaved-settings prompt.
        private bool appclosed = false;

        public frmSettings()
        {
            InitializeComponent();
        }

        private void frmSettings_Load(object sender, EventArgs e)
        {
            // With no Owner, reading TheConnection throws NullReferenceException; an Owner of
            // another form type throws InvalidCastException.
            frmMain.ConnectionDetails TheConnection = ((frmMain)Owner).TheConnection;
            txtIpAddress.Text = TheConnection.IPAddress;
            txtPort.Text = TheConnection.Port.ToString();
            txtdbName.Text = TheConnection.dbName;
            txtusername.Text = TheConnection.UserName;
            txtpassword.Text = TheConnection.password;
            txtTableName.Text = TheConnection.tablename;
            txtRoutine.Text = TheConnection.routinenumber.ToString();
            txtQuerySpeed.Text = TheConnection.queryspeed.ToString();
            // Reset on each load, so every showing starts out prompting on close, even if the same
            // instance was earlier closed by Save or Clear.
            appclosed = false;
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            // The false argument overwrites rather than appends, so each file holds only the
            // latest value. Port, routine and query speed are written as typed, with no numeric
            // check here.
            My.MyProject.Computer.FileSystem.WriteAllText("w_db_IPAddress.brarerix", txtIpAddress.Text.Trim(), false, Encoding.ASCII);
            My.MyProject.Computer.FileSystem.WriteAllText("w_db_Port.brarerix", txtPort.Text.Trim(), false, Encoding.ASCII);
            My.MyProject.Computer.FileSystem.WriteAllText("w_db_dbName.brarerix", txtdbName.Text.Trim(), false, Encoding.ASCII);
            My.MyProject.Computer.FileSystem.WriteAllText("w_db_UserName.brarerix", txtusername.Text.Trim(), false, Encoding.ASCII);
            My.MyProject.Computer.FileSystem.WriteAllText("w_db_Password.brarerix", txtpassword.Text.Trim(), false, Encoding.ASCII);
            My.MyProject.Computer.FileSystem.WriteAllText("w_db_TableName.brarerix", txtTableName.Text.Trim(), false, Encoding.ASCII);
            My.MyProject.Computer.FileSystem.WriteAllText("w_db_Routine.brarerix", txtRoutine.Text.Trim(), false, Encoding.ASCII);
            My.MyProject.Computer.FileSystem.WriteAllText("w_db_QuerySpeed.brarerix", txtQuerySpeed.Text.Trim(), false, Encoding.ASCII);
            // Set before Close so that FormClosing lets the form go without the prompt.
            appclosed = true;
            Close();
        }

        // Clear closes the form without writing anything and without the prompt.
        private void btnClear_Click(object sender, EventArgs e)
        {
            appclosed = true;
            Close();
        }

        private void frmSettings_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Yes lets the close go ahead with nothing written, and No cancels it so the form
            // stays open with the edits. The short-circuit means the box is shown only when
            // appclosed is false.
            if (!appclosed && MessageBox.Show("You have not saved your settings. \r\nAre you sure you want to exit without saving?", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                e.Cancel = true;
        }
    }
}
