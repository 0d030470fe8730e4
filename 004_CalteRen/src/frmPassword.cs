using System;
using System.Windows.Forms;

namespace CalteRen
{
    public partial class frmPassword : Form
    {
        // The text typed, set when OK (or Enter) closes the dialog; empty when it was closed any other way.
        public string PasswordEntered = "";

        public frmPassword()
        {
            InitializeComponent();
        }

        private void frmPassword_Load(object sender, EventArgs e)
        {
            PasswordEntered = "";
            txtPassword.Text = "";
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            PasswordEntered = txtPassword.Text;
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
