namespace ManageMetaXShortcuts
{
    using Microsoft.VisualBasic.CompilerServices;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;
    using Microsoft.VisualBasic;
    using Microsoft.Win32;

    [DesignerGenerated()]
    public partial class mainForm : Form
    {
        //Form overrides dispose to clean up the component list.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(mainForm));
            this.cbSendTo = new CheckBox();
            this.lbStatus = new ListBox();
            this.btnCreate = new Button();
            this.clbTypes = new CheckedListBox();
            this.btnHelp = new Button();
            this.SuspendLayout();
            //
            //cbSendTo
            //
            this.cbSendTo.Anchor = AnchorStyles.Top;
            this.cbSendTo.AutoSize = true;
            this.cbSendTo.Location = new Point(247, 12);
            this.cbSendTo.Name = "cbSendTo";
            this.cbSendTo.Size = new Size(187, 22);
            this.cbSendTo.TabIndex = 11;
            this.cbSendTo.Text = "Create SendTo Shortcut";
            this.cbSendTo.UseVisualStyleBackColor = true;
            //
            //lbStatus
            //
            this.lbStatus.Anchor = ((AnchorStyles)(AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right));
            this.lbStatus.FormattingEnabled = true;
            this.lbStatus.ItemHeight = 18;
            this.lbStatus.Location = new Point(40, 69);
            this.lbStatus.Name = "lbStatus";
            this.lbStatus.Size = new Size(611, 166);
            this.lbStatus.TabIndex = 10;
            //
            //btnCreate
            //
            this.btnCreate.Anchor = AnchorStyles.Bottom;
            this.btnCreate.Location = new Point(138, 241);
            this.btnCreate.Name = "btnCreate";
            this.btnCreate.Size = new Size(92, 31);
            this.btnCreate.TabIndex = 9;
            this.btnCreate.Text = "Run";
            this.btnCreate.UseVisualStyleBackColor = true;
            //
            //clbTypes
            //
            this.clbTypes.Anchor = AnchorStyles.Top;
            this.clbTypes.CheckOnClick = true;
            this.clbTypes.FormattingEnabled = true;
            this.clbTypes.Items.AddRange(new object[] { "AVI", "MKV", "MP4", "M4V", "WMV" });
            this.clbTypes.Location = new Point(40, 40);
            this.clbTypes.MultiColumn = true;
            this.clbTypes.Name = "clbTypes";
            this.clbTypes.Size = new Size(611, 23);
            this.clbTypes.TabIndex = 8;
            //
            //btnHelp
            //
            this.btnHelp.Anchor = AnchorStyles.Bottom;
            this.btnHelp.Location = new Point(476, 241);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new Size(92, 31);
            this.btnHelp.TabIndex = 12;
            this.btnHelp.Text = "Help";
            this.btnHelp.UseVisualStyleBackColor = true;
            //
            //mainForm
            //
            this.AutoScaleDimensions = new SizeF(9f, 18f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(690, 281);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.cbSendTo);
            this.Controls.Add(this.lbStatus);
            this.Controls.Add(this.btnCreate);
            this.Controls.Add(this.clbTypes);
            this.Font = new Font("Microsoft Sans Serif", 11.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.Margin = new Padding(4);
            this.Name = "mainForm";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Manage Shortcuts";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private CheckBox _cbSendTo;

        internal virtual CheckBox cbSendTo
        {
            get { return _cbSendTo; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _cbSendTo = value;
            }
        }

        private ListBox _lbStatus;

        internal virtual ListBox lbStatus
        {
            get { return _lbStatus; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _lbStatus = value;
            }
        }

        private Button _btnCreate;

        internal virtual Button btnCreate
        {
            get { return _btnCreate; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_btnCreate != null)
                {
                    _btnCreate.Click -= btnCreate_Click;
                }

                _btnCreate = value;
                if (_btnCreate != null)
                {
                    _btnCreate.Click += btnCreate_Click;
                }
            }
        }

        private CheckedListBox _clbTypes;

        internal virtual CheckedListBox clbTypes
        {
            get { return _clbTypes; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _clbTypes = value;
            }
        }

        private Button _btnHelp;

        internal virtual Button btnHelp
        {
            get { return _btnHelp; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_btnHelp != null)
                {
                    _btnHelp.Click -= btnHelp_Click;
                }

                _btnHelp = value;
                if (_btnHelp != null)
                {
                    _btnHelp.Click += btnHelp_Click;
                }
            }
        }
    }
}
