/*
 * Two implementations of Program.IRunner with empty Run bodies; the MainForm constructor builds
 * its designer controls first.
 */
using System.Windows.Forms;

namespace CsApp
{
    class Runner : Program.IRunner
    {
        public void Run()
        {
        }
    }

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
