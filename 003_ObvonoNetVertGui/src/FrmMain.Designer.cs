namespace Obvono.NetVert.Gui
{
    partial class FrmMain
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.TabMain = new System.Windows.Forms.TabControl();
            this.TabVb = new System.Windows.Forms.TabPage();
            this.TxtFromVb = new System.Windows.Forms.TextBox();
            this.TabCS = new System.Windows.Forms.TabPage();
            this.TxtFromCS = new System.Windows.Forms.TextBox();
            this.TabMain.SuspendLayout();
            this.TabVb.SuspendLayout();
            this.TabCS.SuspendLayout();
            this.SuspendLayout();
            //
            // TabMain
            //
            this.TabMain.Controls.Add(this.TabVb);
            this.TabMain.Controls.Add(this.TabCS);
            this.TabMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TabMain.Name = "TabMain";
            this.TabMain.SelectedIndex = 0;
            this.TabMain.TabIndex = 0;
            //
            // TabVb
            //
            this.TabVb.Controls.Add(this.TxtFromVb);
            this.TabVb.Name = "TabVb";
            this.TabVb.Text = "VB.NET";
            //
            // TxtFromVb
            //
            this.TxtFromVb.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TxtFromVb.Multiline = true;
            this.TxtFromVb.Name = "TxtFromVb";
            this.TxtFromVb.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.TxtFromVb.WordWrap = false;
            //
            // TabCS
            //
            this.TabCS.Controls.Add(this.TxtFromCS);
            this.TabCS.Name = "TabCS";
            this.TabCS.Text = "C#";
            //
            // TxtFromCS
            //
            this.TxtFromCS.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TxtFromCS.Multiline = true;
            this.TxtFromCS.Name = "TxtFromCS";
            this.TxtFromCS.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.TxtFromCS.WordWrap = false;
            //
            // FrmMain
            //
            this.ClientSize = new System.Drawing.Size(640, 480);
            this.Controls.Add(this.TabMain);
            this.Name = "FrmMain";
            this.Text = "Obvono NetVert";
            this.TabMain.ResumeLayout(false);
            this.TabVb.ResumeLayout(false);
            this.TabVb.PerformLayout();
            this.TabCS.ResumeLayout(false);
            this.TabCS.PerformLayout();
            this.ResumeLayout(false);
        }

        internal System.Windows.Forms.TabControl TabMain;
        private System.Windows.Forms.TabPage TabVb;
        internal System.Windows.Forms.TextBox TxtFromVb;
        private System.Windows.Forms.TabPage TabCS;
        internal System.Windows.Forms.TextBox TxtFromCS;
    }
}
