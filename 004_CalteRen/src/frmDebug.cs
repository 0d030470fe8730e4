using System;
using System.Windows.Forms;

namespace CalteRen
{
    // Shows the log that frmMain.WriteToDebug writes while the debug flag file is there.
    public partial class frmDebug : Form
    {
        public frmDebug()
        {
            InitializeComponent();
        }

        private void frmDebug_Load(object sender, EventArgs e)
        {
            txtDebug.Text = My.MyProject.Computer.FileSystem.FileExists("DebugDataForDB.brarerix") ? My.MyProject.Computer.FileSystem.ReadAllText("DebugDataForDB.brarerix") : "";
        }
    }
}
