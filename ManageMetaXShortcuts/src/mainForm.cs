/*
 * Lets the user add or remove, for each listed video extension, an "open with" verb in the
 * registry and a SendTo shortcut, both pointing at one fixed executable. On load, the checkboxes
 * mirror what already exists: an extension is checked when CheckShortcut finds its verb key, and
 * the SendTo box is checked when the .lnk file is present. Clicking Run makes the registry and the
 * SendTo folder match the boxes. Checked extensions go through CreateShortcut and unchecked ones
 * through DeleteShortcut, and the SendTo shortcut is created or deleted the same way. Each step
 * reports to the status list through LogStatus.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.Devices;
using Microsoft.Win32;

namespace ManageMetaXShortcuts
{
    public partial class mainForm
    {
        private const string q = "\"";
        private const string sendToTarget = "c:\\program files (x86)\\metax\\metax.exe";
        private const string sendToShortcutName = "MetaX for Windows";

        /// <summary>
        /// Both the executable path and the %1 placeholder are quoted, so the shell passes the
        /// chosen file as one argument even when either path contains spaces.
        /// </summary>
        private const string metaXCmdString = "\"c:\\program files (x86)\\metax\\metax.exe\" \"%1\"";
        /// <summary>
        /// Used as the verb subkey name under shell, so CheckShortcut, CreateShortcut and
        /// DeleteShortcut all address the same key.
        /// </summary>
        private const string shortCutString = "Open with Metax";
        private const string shellString = "shell";
        private const string commandString = "command";

        public mainForm()
        {
            // The handler is attached before InitializeComponent, but it runs only when the form
            // is first shown, after the controls exist.
            Load += mainForm_Load;
            InitializeComponent();
        }

        private void mainForm_Load(object sender, EventArgs e)
        {
            // Items hold the extension without its dot, so the item "AVI" is looked up as ".AVI".
            for (int i = 0; i <= clbTypes.Items.Count - 1; i++)
            {
                if (CheckShortcut("." + clbTypes.Items[i].ToString()))
                {
                    clbTypes.SetItemChecked(i, true);
                }
            }
            if (SendToShortCutExists(GetSendToDirectory(), sendToShortcutName))
            {
                cbSendTo.Checked = true;
            }
        }

        private void btnCreate_Click(object sender, EventArgs e)
        {
            for (int i = 0; i <= clbTypes.Items.Count - 1; i++)
            {
                // Any state other than Unchecked, including Indeterminate, counts as wanted and
                // leads to CreateShortcut.
                if (clbTypes.GetItemCheckState(i) != CheckState.Unchecked)
                {
                    CreateShortcut("." + clbTypes.Items[i]);
                }
                else
                {
                    DeleteShortcut("." + clbTypes.Items[i]);
                }
            }
            // When GetSendToDirectory returns an empty string, both SendTo calls do nothing
            // because they guard against an empty path.
            if (cbSendTo.Checked)
            {
                CreateSendToShortCut(sendToTarget, GetSendToDirectory(), sendToShortcutName);
            }
            else
            {
                DeleteSendToShortCut(GetSendToDirectory(), sendToShortcutName);
            }
        }

        /// <summary>
        /// Works on HKCR\SystemFileAssociations\&lt;ext&gt;, opened writable. It returns null when
        /// the key is absent and creation was not asked for, or when creation failed; every caller
        /// treats null as nothing to do.
        /// </summary>
        private RegistryKey GetExtensionKey(string ext, bool createIfNotThere)
        {
            // Open the extension
            RegistryKey extKey = Registry.ClassesRoot.OpenSubKey("SystemFileAssociations\\" + ext, true);

            if (extKey == null)
            {
                if (createIfNotThere)
                {
                    extKey = Registry.ClassesRoot.CreateSubKey("SystemFileAssociations\\" + ext, RegistryKeyPermissionCheck.ReadWriteSubTree);
                    if (extKey == null)
                    {
                        LogStatus("Could not create HKCR\\SystemFileAssociations\\" + ext);
                    }
                }
            }
            return extKey;
        }

        /// <summary>
        /// Returns true only when the chain ext\shell\&lt;verb&gt; exists. The command subkey is
        /// not checked, so a verb without a command still counts as present. Each parent key is
        /// closed as soon as its child has been opened.
        /// </summary>
        private bool CheckShortcut(string ext)
        {
            RegistryKey extKey = GetExtensionKey(ext, false);
            if (extKey == null)
            {
                return false;
            }

            RegistryKey shellKey = extKey.OpenSubKey(shellString);
            extKey.Close();

            if (shellKey == null)
            {
                return false;
            }

            RegistryKey shortCutKey = shellKey.OpenSubKey(shortCutString, true);
            shellKey.Close();
            if (shortCutKey == null)
            {
                return false;
            }

            shortCutKey.Close();

            return true;
        }

        private void CreateShortcut(string ext)
        {
            RegistryKey commandKey;
            string commandStringFromRegistry;

            // Each missing level of ext\shell\<verb>\command is created, so a second run over a
            // correct entry changes nothing and logs nothing.
            RegistryKey extKey = GetExtensionKey(ext, true);
            if (extKey == null)
            {
                return;
            }

            RegistryKey shellKey = extKey.OpenSubKey(shellString, true);
            if (shellKey == null)
            {
                shellKey = extKey.CreateSubKey(shellString, RegistryKeyPermissionCheck.ReadWriteSubTree);
            }

            RegistryKey shortCutKey = shellKey.OpenSubKey(shortCutString, true);
            if (shortCutKey == null)
            {
                // A newly made verb always gets a fresh command key with its default value set.
                shortCutKey = shellKey.CreateSubKey(shortCutString, RegistryKeyPermissionCheck.ReadWriteSubTree);

                commandKey = shortCutKey.CreateSubKey(commandString, RegistryKeyPermissionCheck.ReadWriteSubTree);
                commandKey.SetValue("", metaXCmdString);
                LogStatus("Entry for " + ext + " created.");
            }
            else
            {
                // The verb already exists, so only its command is checked: it is created if
                // absent, and otherwise it is compared and rewritten when it differs.
                commandKey = shortCutKey.OpenSubKey(commandString, true);
                if (commandKey == null)
                {
                    commandKey = shortCutKey.CreateSubKey(commandString, RegistryKeyPermissionCheck.ReadWriteSubTree);
                    commandKey.SetValue("", metaXCmdString);
                }
                else
                {
                    // Convert.ToString turns a missing default value (null) into an empty string,
                    // which fails the comparison, so the value is then written.
                    commandStringFromRegistry = Convert.ToString(commandKey.GetValue(""));

                    // The comparison ignores case, so a stored value that differs only in letter
                    // case is left as it is.
                    if (string.Compare(commandStringFromRegistry, metaXCmdString, true) != 0)
                    {
                        commandKey.SetValue("", metaXCmdString);
                        LogStatus("Open with MetaX key existed, but data was incorrect.  It was fixed.");
                    }
                }
            }

            shortCutKey.Close();
            commandKey.Close();
        }

        /// <summary>
        /// Removes only the verb and its command subtree. ext\shell and the extension key stay in
        /// place, even when they are left empty.
        /// </summary>
        private void DeleteShortcut(string ext)
        {
            RegistryKey extKey = GetExtensionKey(ext, false);

            if (extKey == null)
            {
                return;
            }

            RegistryKey shellKey = extKey.OpenSubKey(shellString, true);
            extKey.Close();
            if (shellKey == null)
            {
                return;
            }

            RegistryKey shortCutKey = shellKey.OpenSubKey(shortCutString, true);
            if (shortCutKey == null)
            {
                return;
            }
            // The verb key is opened only to confirm that it exists, and it is closed before
            // DeleteSubKeyTree removes it along with its command child.
            shortCutKey.Close();

            shellKey.DeleteSubKeyTree(shortCutString);
            shellKey.Close();
            LogStatus("Short cut for ." + ext + " deleted.");
        }

        private string GetSendToDirectory()
        {
            int iPos;

            string sDir = new Computer().FileSystem.SpecialDirectories.CurrentUserApplicationData;
            // Subtracting one drops the backslash in front of the folder name. If the name is
            // absent, IndexOf gives -1 and iPos becomes -2; if the name is at the start, iPos
            // becomes -1. Both cases fail the check.
            iPos = sDir.IndexOf("ManageMetaXShortcuts") - 1;

            if (iPos < 0)
            {
                LogStatus("Couldn't find Appication data.");
                return "";
            }
            // The result is the path up to the first folder named "ManageMetaXShortcuts" (the
            // company folder, which the build names so), plus the SendTo folder. For a path like
            // "...\Roaming\ManageMetaXShortcuts\ManageMetaXShortcuts\1.0" this yields
            // "...\Roaming\Microsoft\Windows\SendTo".
            sDir = sDir.Substring(0, iPos) + "\\Microsoft\\Windows\\SendTo";
            return sDir;
        }

        /// <summary>
        /// WScript.Shell is reached through late binding with dynamic. Its CreateShortcut returns a
        /// shortcut object for the given .lnk path, and nothing is written to disk until Save is
        /// called.
        /// </summary>
        private void CreateSendToShortCut(string TargetName, string ShortCutPath, string ShortCutName)
        {
            if (!string.IsNullOrEmpty(TargetName) && !string.IsNullOrEmpty(ShortCutPath) && !string.IsNullOrEmpty(ShortCutName))
            {
                try
                {
                    dynamic oWShell = Interaction.CreateObject("WScript.Shell");
                    dynamic oShellLink = oWShell.CreateShortcut(ShortCutPath + "\\" + ShortCutName + ".lnk");

                    oShellLink.TargetPath = TargetName;
                    oShellLink.WindowStyle = 1;

                    oShellLink.Save();

                    LogStatus("Send to target for " + ShortCutName + " created.");
                }
                catch (Exception ex)
                {
                    // Any failure, including the COM object not being available, is shown in the
                    // status list instead of being thrown.
                    LogStatus("Failed creating SendTo shortcut, " + ex.Message);
                }
            }
        }

        private void DeleteSendToShortCut(string ShortCutPath, string ShortCutName)
        {
            // Only the path is guarded. If the file does not exist, nothing is deleted and nothing
            // is logged.
            if (!string.IsNullOrEmpty(ShortCutPath))
            {
                try
                {
                    if (System.IO.File.Exists(ShortCutPath + "\\" + ShortCutName + ".lnk"))
                    {
                        System.IO.File.Delete(ShortCutPath + "\\" + ShortCutName + ".lnk");
                        LogStatus("Send to short cut for ." + ShortCutName + " deleted.");
                    }
                }
                catch (Exception ex)
                {
                    LogStatus("Could not delete " + ShortCutPath + "\\" + ShortCutName + ".lnk.  " + ex.Message);
                }
            }
        }

        private bool SendToShortCutExists(string ShortCutPath, string ShortCutName)
        {
            // An empty path gives false, so when the SendTo folder cannot be resolved, the
            // checkbox stays unchecked on load.
            if (!string.IsNullOrEmpty(ShortCutPath))
            {
                if (System.IO.File.Exists(ShortCutPath + "\\" + ShortCutName + ".lnk"))
                {
                    return true;
                }
            }

            return false;
        }

        private void LogStatus(string s)
        {
            // Messages are only ever appended, so the output of several runs builds up in the
            // list.
            lbStatus.Items.Add(s);
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            Help helpForm = new Help();
            helpForm.rtfHelp.Rtf = My.Resources.Resources.HelpText;
            helpForm.rtfHelp.SelectionStart = 0;
            // The whole text is selected so that the 10-pixel left and right indents apply to all
            // of it. The selection is then collapsed to zero length before the dialog is shown
            // modally.
            helpForm.rtfHelp.SelectionLength = helpForm.rtfHelp.Text.Length;
            helpForm.rtfHelp.SelectionIndent = 10;
            helpForm.rtfHelp.SelectionRightIndent = 10;
            helpForm.rtfHelp.SelectionLength = 0;
            helpForm.ShowDialog();
        }
    }
}
