using System.Windows.Forms;

namespace Obvono.NetVert.Gui
{
    /// <summary>
    /// The main window: a VB.NET tab and a C# tab, each holding the code text.
    /// </summary>
    internal partial class FrmMain : Form
    {
        public FrmMain()
        {
            InitializeComponent();
        }
    }
}
