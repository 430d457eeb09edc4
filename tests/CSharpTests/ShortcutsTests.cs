using System;
using System.Linq;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using ManageMetaXShortcuts;
using Microsoft.Win32;
using Xunit;

namespace CSharpTests
{
    public class ShortcutsTests
    {
        // Mono keeps ClassesRoot under MONO_REGISTRY_PATH and app data under XDG_CONFIG_HOME: both go to a
        // folder of the tests' own. The runner's company names the app-data folder, so the config folder
        // bears the name where the tool cuts that path to find SendTo.
        static readonly string Dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        static readonly string Lnk = Path.Combine(Dir, "Microsoft/Windows/SendTo/MetaX for Windows.lnk");
        const string Assoc = @"SystemFileAssociations\", Verb = @"\shell\Open with Metax";

        static ShortcutsTests()
        {
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Dir, "registry"));
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "ManageMetaXShortcuts"));
            AppDomain.CurrentDomain.DomainUnload += (s, e) => Directory.Delete(Dir, true);
        }

        static T Get<T>(mainForm form, string name) =>
            (T)typeof(mainForm).GetProperty(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);

        static mainForm Open()
        {
            var form = new mainForm();
            form.Show();
            Application.DoEvents();
            return form;
        }

        static void Run(mainForm form) =>
            typeof(mainForm).GetMethod("btnCreate_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, EventArgs.Empty });

        static object Command(string ext) => Registry.ClassesRoot.OpenSubKey(Assoc + ext + Verb + @"\command")?.GetValue("");

        // Run creates the entries of the ticked types, removes an unticked one, repairs a wrong command;
        // a new window ticks the types that have an entry.
        [Fact]
        public void RunCreatesRemovesAndRepairsEntries()
        {
            const string cmd = "\"c:\\program files (x86)\\metax\\metax.exe\" \"%1\"";
            try
            {
                using (var form = Open())
                {
                    var types = Get<CheckedListBox>(form, "clbTypes");
                    types.SetItemChecked(0, true);
                    types.SetItemChecked(1, true);
                    Run(form);
                    Assert.Equal(new object[] { cmd, cmd, null }, new[] { Command(".AVI"), Command(".MKV"), Command(".MP4") });
                    Assert.True(Directory.Exists(Path.Combine(Dir, "registry", "ClassesRoot")));
                    Registry.ClassesRoot.OpenSubKey(Assoc + ".MKV" + Verb + @"\command", true).SetValue("", "other.exe");
                    types.SetItemChecked(0, false);
                    Run(form);
                    Assert.Null(Registry.ClassesRoot.OpenSubKey(Assoc + ".AVI" + Verb));
                    Assert.Equal(cmd, Command(".MKV"));
                    Assert.Contains("Open with MetaX key existed, but data was incorrect.  It was fixed.", Get<ListBox>(form, "lbStatus").Items.Cast<string>());
                }
                using (var form = Open())
                    Assert.Equal(new[] { "MKV" }, Get<CheckedListBox>(form, "clbTypes").CheckedItems.Cast<string>());
            }
            finally
            {
                Registry.ClassesRoot.DeleteSubKeyTree("SystemFileAssociations", false);
            }
        }

        // The SendTo shortcut is made through WScript.Shell (the stand-in beside the tool) and removed again.
        [Fact]
        public void RunCreatesAndRemovesSendToShortcut()
        {
            using (var form = Open())
            {
                Get<CheckBox>(form, "cbSendTo").Checked = true;
                Run(form);
                Assert.Contains(@"metax.exe", File.ReadAllText(Lnk));
            }
            using (var form = Open())
            {
                var sendTo = Get<CheckBox>(form, "cbSendTo");
                Assert.True(sendTo.Checked);
                sendTo.Checked = false;
                Run(form);
                Assert.False(File.Exists(Lnk));
            }
        }
    }
}
