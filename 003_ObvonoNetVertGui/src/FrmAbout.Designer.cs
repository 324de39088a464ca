namespace Obvono.NetVert.Gui
{
    partial class FrmAbout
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
            this.LblProduct = new System.Windows.Forms.Label();
            this.BtnOk = new System.Windows.Forms.Button();
            this.SuspendLayout();
            //
            // LblProduct
            //
            this.LblProduct.AutoSize = true;
            this.LblProduct.Location = new System.Drawing.Point(12, 15);
            this.LblProduct.Name = "LblProduct";
            //
            // BtnOk
            //
            this.BtnOk.Location = new System.Drawing.Point(112, 50);
            this.BtnOk.Name = "BtnOk";
            this.BtnOk.Size = new System.Drawing.Size(75, 23);
            this.BtnOk.Text = "OK";
            this.BtnOk.Click += new System.EventHandler(this.BtnOk_Click);
            //
            // FrmAbout
            //
            this.AcceptButton = this.BtnOk;
            this.ClientSize = new System.Drawing.Size(300, 85);
            this.Controls.Add(this.LblProduct);
            this.Controls.Add(this.BtnOk);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmAbout";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "About";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        internal System.Windows.Forms.Label LblProduct;
        internal System.Windows.Forms.Button BtnOk;
    }
}
