/*
 * Starts the Windows Forms UI according to the first command-line argument: none opens an empty
 * main form, "/?" opens the about form, and an existing .vb or .cs file is read into the matching
 * main-form text box first. Anything else shows a warning box and exits without opening a form.
 */
using System;
using System.Windows.Forms;

namespace Obvono.NetVert.Gui
{
    internal static class ModuleMain
    {
        /// <summary>
        /// Windows Forms needs a single-threaded apartment on its UI thread.
        /// </summary>
        [STAThread]
        public static void Main(string[] argumentList)
        {
            // Only the first argument is examined; any further arguments are ignored.
            if (argumentList.Length == 0)
            {
                // By default open the application with no predefined codefiles
                Application.Run(new FrmMain());
            }
            else if (String.Compare(argumentList[0], "/?", true) == 0)
            {
                Application.Run(new FrmAbout());
            }
            else if (System.IO.File.Exists(argumentList[0]))
            {
                // The extension check is case-sensitive, so "X.VB" gets the unsupported-codefile
                // message.
                if (argumentList[0].EndsWith(".vb"))
                {
                    FrmMain frmMain = new FrmMain();
                    frmMain.TabMain.SelectedIndex = 0;
                    System.IO.StreamReader strReader = new System.IO.StreamReader(System.IO.File.OpenRead(argumentList[0]));
                    frmMain.TxtFromVb.Text = strReader.ReadToEnd();
                    strReader.Close();
                    Application.Run(frmMain);
                }
                else if (argumentList[0].EndsWith(".cs"))
                {
                    FrmMain frmMain = new FrmMain();
                    frmMain.TabMain.SelectedIndex = 1;
                    System.IO.StreamReader strReader = new System.IO.StreamReader(System.IO.File.OpenRead(argumentList[0]));
                    frmMain.TxtFromCS.Text = strReader.ReadToEnd();
                    strReader.Close();
                    Application.Run(frmMain);
                }
                else
                {
                    Microsoft.VisualBasic.Interaction.MsgBox("Not supported codefile '" + argumentList[0] + "'", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, null);
                }
            }
            else
            {
                Microsoft.VisualBasic.Interaction.MsgBox("Argument '" + argumentList[0] + "' is not an existing file.", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, null);
            }
        }
    }
}
