using System.Windows.Forms;

namespace CsApp
{
    public partial class MainForm : Form, Program.IRunner
    {
        public MainForm()
        {
            InitializeComponent();
        }

        public void Run()
        {
        }
    }
}
