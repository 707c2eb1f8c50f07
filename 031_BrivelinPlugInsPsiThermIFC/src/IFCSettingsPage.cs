using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;

namespace Brivelin.PlugIns.PsiThermIFC
{
    /// <summary>
    /// Einstellungsseite für den ifc-Datenimport.
    /// </summary>
    public class IFCSettingsPage : CyUserDialogPage
    {
        #region Fields
        private System.ComponentModel.IContainer components = null;
        #endregion

        #region Constructors
        /// <summary>
        /// Standardkonstruktor
        /// </summary>
        public IFCSettingsPage()
        {
            // Creates only the component container and sets font scaling. The page has no controls
            // of its own.
            this.InitializeComponent();
        }
        #endregion
		#region Public functions
        /// <summary>
        /// Release the resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components is null only if InitializeComponent never ran. The check keeps Dispose
            // from throwing in that case.
            if (disposing && (components != null))
            {
                    components.Dispose();
            }
            base.Dispose(disposing);
        }
		#endregion
		#region Private functions
        /// <summary>
        /// This method is called from the Constructor to
        /// initialise the UI elements.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = AutoScaleMode.Font;
        }
		#endregion
    }
}
