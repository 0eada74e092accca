namespace CsApp
{
    partial class MainForm
    {
        private System.ComponentModel.IContainer components = null;

        private void InitializeComponent()
        {
            this.btnGo = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.btnGo.Location = new System.Drawing.Point(10, 20);
            this.btnGo.Size = new System.Drawing.Size(80, 25);
            this.btnGo.TabIndex = 2;
            this.btnGo.Text = "Go";
            this.btnGo.Click += new System.EventHandler(this.btnGo_Click);
            this.Controls.Add(this.btnGo);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Button btnGo;
    }
}
