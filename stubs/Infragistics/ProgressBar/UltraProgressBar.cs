// Stand-in for Infragistics.Win.UltraWinProgressBar: a progress bar built on the WinForms ProgressBar.
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinProgressBar
{
    public enum ProgressBarStyle { Default, Continuous }

    public class UltraProgressBar : System.Windows.Forms.ProgressBar
    {
        private ProgressBarStyle style;

        public new ProgressBarStyle Style
        {
            get { return style; }
            set { style = value; base.Style = value == ProgressBarStyle.Continuous ? System.Windows.Forms.ProgressBarStyle.Continuous : System.Windows.Forms.ProgressBarStyle.Blocks; }
        }

        /// <summary>
        /// These three are only stored here; the Infragistics control draws with them.
        /// </summary>
        public UIElementBorderStyle BorderStyle { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public bool UseAppStyling { get; set; }
    }
}
