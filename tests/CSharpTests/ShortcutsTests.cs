using System;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace CSharpTests
{
    public class ShortcutsTests
    {
        // The shortcuts program starts: its window is created from its resources and loads the
        // state of the file types from the registry.
        [Fact]
        public void MainFormOpens()
        {
            using (var form = new ManageMetaXShortcuts.mainForm())
            {
                form.Show();
                Application.DoEvents();
                var types = (CheckedListBox)typeof(ManageMetaXShortcuts.mainForm)
                    .GetProperty("clbTypes", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                Assert.Equal(5, types.Items.Count);
                Assert.NotNull(form.Icon);
                form.Close();
            }
        }
    }
}
