/*
 * Dialog that shows a collection of error strings in a list box, one entry per string. Its layout
 * and texts come from the form's resources.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Dialogs;
using Torvolio.PlugIns.Converter.CygObjWriter;
using Torvolio.PlugIns.Converter.CygObjWriter.Obj;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Converter
{
	public class ConvertErrorDlg : Torvolio.CyGUI.Base.CyDialog
	{
        private System.ComponentModel.Container components = null;
        private Label label2;
        private ListBox listErrors;

        /// <summary>
        /// Write-only. Each assignment replaces the whole list, and a null collection throws once
        /// foreach starts enumerating it.
        /// </summary>
        public StringCollection ErrorList
        {
            set
            {
                listErrors.Items.Clear();
                foreach (string error in value)
                    listErrors.Items.Add(error);
            }
        }

        public ConvertErrorDlg()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if ( disposing )
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

		/// <summary>
		/// Applies the sizes, positions and texts of the form and both controls from resources.
		/// After the two SetChildIndex calls, the list box is at index 0 of the control order and
		/// the label at index 1.
		/// </summary>
		private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConvertErrorDlg));
            label2 = new Label();
            listErrors = new ListBox();
            SuspendLayout();
            // 
            // label2
            // 
            resources.ApplyResources(label2, "label2");
            label2.Name = "label2";
            // 
            // listErrors
            // 
            resources.ApplyResources(listErrors, "listErrors");
            listErrors.Name = "listErrors";
            // 
            // ConvertErrorDlg
            // 
            resources.ApplyResources(this, "$this");
            Controls.Add(listErrors);
            Controls.Add(label2);
            Name = "ConvertErrorDlg";
            Controls.SetChildIndex(label2, 0);
            Controls.SetChildIndex(listErrors, 0);
            ResumeLayout(false);
        }
	}
}
