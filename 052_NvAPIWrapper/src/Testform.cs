/*
 * Runtime behaviour of TestForm: a write-only Message that prefixes its text when Error is set,
 * and a Load handler that turns the result label into a red failure notice.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace NvApiWrapper
{
    public partial class TestForm : Form
    {
        public TestForm()
        {
            InitializeComponent();
        }

        public string Message
        {
            set
            {
                // Error is read when Message is assigned, so it must be set first for the prefix
                // to appear.
                if (Error)
                {
                    lblMessage.Text = "Fehler: " + value;
                }
                else
                {
                    lblMessage.Text = value;
                }
            }
        }

        public bool Error { get; set; }
        private void label1_Layout(object sender, LayoutEventArgs e)
        {

        }

        private void btnFinish_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void TestForm_Load(object sender, EventArgs e)
        {
            if (Error)
            {
                lblResult.ForeColor = Color.Red;
                lblResult.Text = "NVidia Test fehlgeschlagen.";
            }
        }
    }
}
