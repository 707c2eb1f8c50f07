/*
 * Shows a list of error messages in a dialog. Callers assign a string collection to ErrorList,
 * which replaces whatever the list box held before. Layout and text for both controls come from
 * the form's resources.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.Converter
{
	/// <summary>
	/// Common error dialog.
	/// </summary>
	public class ConvertErrorDlg : CyDialog
	{
		#region Member
		private System.Windows.Forms.Label     label2;
		private System.Windows.Forms.ListBox   listErrors;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		#endregion


		#region Ctor
		public ConvertErrorDlg()
		{
			InitializeComponent();
		}
		#endregion


		#region Dispose
		protected override void Dispose (bool bDisposing)
		{
			if (bDisposing)
				if (components != null)
					components.Dispose();

			base.Dispose (bDisposing);
		}
		#endregion


		#region Designer generated code
		void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConvertErrorDlg));
			this.label2 = new System.Windows.Forms.Label();
			this.listErrors = new System.Windows.Forms.ListBox();
			this.SuspendLayout();
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// listErrors
			// 
			resources.ApplyResources(this.listErrors, "listErrors");
			this.listErrors.Name = "listErrors";
			// 
			// ConvertErrorDlg
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.listErrors);
			this.Controls.Add(this.label2);
			this.Name = "ConvertErrorDlg";
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.listErrors, 0);
			this.ResumeLayout(false);

		}
		#endregion


		#region Accessors
		public System.Collections.Specialized.StringCollection ErrorList
		{
			set
			{
				// Clearing first means a second assignment replaces the list rather than appending
				// to it. A null value would throw at the foreach after the list had already been
				// emptied.
				this.listErrors.Items.Clear();
				foreach (string msg in value)
				{
					this.listErrors.Items.Add (msg);
				}
			}
		}
		#endregion
	}
}
