/*
 * Dialog built on CyDialog that shows a label above a list box, with texts and layout taken from
 * the class resources; the list is filled only through the write-only ErrorList property.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Controls;
using Brivelin.PrilaZo;

namespace Brivelin.PlugIns.Converter
{
	/// <summary>
	/// Zusammenfassung für ConvertErrorDlg.
	/// </summary>
	public class ConvertErrorDlg : CyDialog
	{
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ListBox listErrors;

		private System.ComponentModel.Container components = null;

		public ConvertErrorDlg()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Vom Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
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

		#region properties
		public System.Collections.Specialized.StringCollection ErrorList
		{
			set
			{
				// Clearing first makes each assignment replace the list rather than append to it,
				// so a collection of three names gives exactly three rows. A null value throws in
				// the foreach after the list has already been cleared.
				listErrors.Items.Clear();
				foreach (string fileName in value)
				{
					listErrors.Items.Add(fileName);
				}
			}
		}
		#endregion

	}
}
