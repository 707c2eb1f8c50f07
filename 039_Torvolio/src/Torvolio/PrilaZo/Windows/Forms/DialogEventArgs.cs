using System;
using System.Windows.Forms;

namespace Torvolio.PrilaZo.Windows.Forms {
    /// <summary>
    /// Event data of a dialog that was shown: how the user closed it.
    /// </summary>
    public class DialogEventArgs : EventArgs {
        public DialogEventArgs() : this(DialogResult.None) {
        }

        public DialogEventArgs(DialogResult dialogResult) {
            this.dialogResult = dialogResult;
        }

        /// <summary>Gets or sets how the dialog was closed.</summary>
        public DialogResult DialogResult {
            get { return dialogResult; }
            set { dialogResult = value; }
        }

        private DialogResult dialogResult;
    }
}
