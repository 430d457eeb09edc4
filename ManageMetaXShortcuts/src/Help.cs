/*
 * Shows read-only help text in a dialog that closes when its Close button is clicked.
 */
using System;
using System.Windows.Forms;

namespace ManageMetaXShortcuts
{
    public partial class Help : Form
    {
        public Help()
        {
            InitializeComponent();
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
