namespace ManageMetaXShortcuts
{
    using System.Drawing;
    using System.Windows.Forms;

    public partial class Help : Form
    {
        private void InitializeComponent()
        {
            this.rtfHelp = new RichTextBox();
            this.btnClose = new Button();
            this.SuspendLayout();
            //
            //rtfHelp
            //
            this.rtfHelp.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.rtfHelp.Location = new Point(12, 12);
            this.rtfHelp.Name = "rtfHelp";
            this.rtfHelp.ReadOnly = true;
            this.rtfHelp.Size = new Size(560, 300);
            this.rtfHelp.TabIndex = 0;
            //
            //btnClose
            //
            this.btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnClose.DialogResult = DialogResult.OK;
            this.btnClose.Location = new Point(472, 322);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new Size(100, 30);
            this.btnClose.TabIndex = 1;
            this.btnClose.Text = "Close";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            //
            //Help
            //
            this.AcceptButton = this.btnClose;
            this.ClientSize = new Size(584, 362);
            this.Controls.Add(this.rtfHelp);
            this.Controls.Add(this.btnClose);
            this.Name = "Help";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Manage Shortcuts Help";
            this.ResumeLayout(false);
        }

        internal RichTextBox rtfHelp;
        internal Button btnClose;
    }
}
