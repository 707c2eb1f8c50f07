/*
 * A small dialog for editing a single length. Callers set its caption, label and starting value
 * through Initialize, optionally at a fixed screen position, and read or set the edited value
 * through Length.
 */
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa.Controls
{
    public partial class ChangeElementDialog : CyDialog
    {
        public ChangeElementDialog()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Switches to manual start placement and moves the dialog to pos before showing, then does
        /// the same setup as the overload below.
        /// </summary>
        public void Initialize(Point pos, string text, string labelText, double length, string aditionalTaskText = null)
        {
            StartPosition = FormStartPosition.Manual;
            Left = pos.X;
            Top = pos.Y;
            Initialize(text, labelText, length); 
        }

        public void Initialize(string text, string labelText, double length)
        {
            Text = text;

            string strValue = Torvolio.CyCore.Application.Settings.Unit.Units[(int)Torvolio.PrilaZo.UnitType.Length].FormatValue(length, true);
            numLength.Value = length;

            lblChangeType.Text = labelText;
        }

        public double Length
        {
            get { return numLength.Value; }
            set { numLength.Value = value; }
        }
    }
}
