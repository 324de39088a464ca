/*
 * Tests the program's entry point, ModuleMain.Main, by running it with given arguments and
 * checking the first window it shows. RunMain hooks Application.Idle, picks up the new visible
 * form, passes it to the test's check and then closes it so Main returns. NewFile makes temporary
 * code files whose text the tests compare. The tests share the process-wide open-form list and
 * idle event, so parallel runs are disabled.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Obvono.NetVert.Gui;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace NetVertGui.Tests
{
    public class ModuleMainTests
    {
        /// <summary>
        /// Runs ModuleMain.Main as the program does; when the program idles, inspect sees its open
        /// window and that window is closed (a message box by its OK button).
        /// </summary>
        private static void RunMain(string[] arguments, Action<Form> inspect)
        {
            Form seen = null;
            Exception failure = null;
            // Forms already open are excluded so only the window Main opens is inspected.
            Form[] before = Application.OpenForms.Cast<Form>().ToArray();
            EventHandler onIdle = (sender, e) =>
            {
                Form open = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && !before.Contains(f));
                // Idle fires many times, and the seen check runs the inspection once per window,
                // even while that window is still closing.
                if (open == null || open == seen) return;
                seen = open;
                try
                {
                    inspect(open);
                }
                catch (Exception ex)
                {
                    // An exception thrown inside the message loop is kept here and rethrown after
                    // Main returns.
                    failure = ex;
                }
                Button ok = open.Controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "OK");
                // Closing the window ends Main's message loop, and a message box is closed through
                // its OK button.
                if (open.GetType().Name == "MessageBoxForm") ok.PerformClick(); else open.Close();
            };
            Application.Idle += onIdle;
            try
            {
                ModuleMain.Main(arguments);
            }
            finally
            {
                Application.Idle -= onIdle;
            }
            // Fails when Main returned without ever showing a window.
            Assert.NotNull(seen);
            if (failure != null) throw failure;
        }

        /// <summary>The text of a message box, which Mono keeps in a field of its form.</summary>
        private static string MessageBoxText(Form box)
        {
            // Every private string field is joined with '|', so Contains finds the message
            // whichever field holds it.
            return string.Join("|", box.GetType().GetFields(BindingFlags.NonPublic | BindingFlags.Instance)
                .Where(f => f.FieldType == typeof(string)).Select(f => (string)f.GetValue(box)));
        }

        private static string NewFile(string extension)
        {
            // A GUID in 'N' format gives a unique name on each call. For ".vb" the content is
            // "code of .vb", which N3 expects in the VB text box.
            string fileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + extension);
            File.WriteAllText(fileName, "code of " + extension);
            return fileName;
        }

        [Fact]
        public void N1_NoArgumentOpensTheMainWindowWithBothTabs()
        {
            RunMain(new string[0], form =>
            {
                FrmMain main = Assert.IsType<FrmMain>(form);
                Assert.Same(main.TabMain.TabPages[0], main.TxtFromVb.Parent);
                Assert.Same(main.TabMain.TabPages[1], main.TxtFromCS.Parent);
            });
        }

        [Fact]
        public void N2_QuestionMarkOpensTheAboutWindow()
        {
            RunMain(new[] { "/?" }, form => Assert.IsType<FrmAbout>(form));
        }

        [Fact]
        public void N3_AVbFileOpensOnTheVbTab()
        {
            RunMain(new[] { NewFile(".vb") }, form =>
            {
                FrmMain main = Assert.IsType<FrmMain>(form);
                // Index 0 is the VB.NET tab and 1 the C# tab.
                Assert.Equal(0, main.TabMain.SelectedIndex);
                Assert.Equal("code of .vb", main.TxtFromVb.Text);
            });
        }

        [Fact]
        public void N4_ACsFileOpensOnTheCsTab()
        {
            RunMain(new[] { NewFile(".cs") }, form =>
            {
                FrmMain main = Assert.IsType<FrmMain>(form);
                Assert.Equal(1, main.TabMain.SelectedIndex);
                Assert.Equal("code of .cs", main.TxtFromCS.Text);
            });
        }

        [Fact]
        public void N5_AnotherFileIsNotSupported()
        {
            string fileName = NewFile(".txt");
            RunMain(new[] { fileName }, box => Assert.Contains("Not supported codefile '" + fileName + "'", MessageBoxText(box)));
        }

        [Fact]
        public void N6_AMissingFileIsNamed()
        {
            RunMain(new[] { "/no/such/file.vb" }, box => Assert.Contains("Argument '/no/such/file.vb' is not an existing file.", MessageBoxText(box)));
        }
    }
}
