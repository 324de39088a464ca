using System.Windows.Forms;

namespace Obvono.NetVert.Gui
{
    /// <summary>
    /// The About window: the program's product name and version.
    /// </summary>
    internal partial class FrmAbout : Form
    {
        public FrmAbout()
        {
            InitializeComponent();
            LblProduct.Text = Application.ProductName + " " + Application.ProductVersion;
        }

        private void BtnOk_Click(object sender, System.EventArgs e)
        {
            Close();
        }
    }
}
