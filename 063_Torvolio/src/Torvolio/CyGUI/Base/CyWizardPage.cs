using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Base class of the pages of a CyWizard. Like a dialog page it fills its controls from its
	/// data when the wizard starts (OnInitDialogPage, UpdateDialogData(false)) and writes control
	/// changes into the data (OnWizardPageChanged, UpdateDialogData(true)); when the wizard ends
	/// with Finish every page gets PageFinishing, and PageFinished for every result.
	/// </summary>
	public class CyWizardPage : UserControl
	{
		private CyWizard parentWizard;
		private CyDialogData dialogData;
		private string description = string.Empty;
		protected bool updatingDialogData;

		public CyWizardPage()
		{
			PageInitialized += new CyInitDialogEventHandler(OnInitDialogPage);
			PageFinishing += new CyFinishDialogEventHandler(OnFinishingDialogPage);
			PageFinished += new CyFinishDialogEventHandler(OnFinishedDialogPage);
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public CyWizard ParentWizard
		{
			get { return parentWizard; }
			set { parentWizard = value; }
		}

		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public override string Text
		{
			get { return base.Text; }
			set { base.Text = value; }
		}

		/// <summary>
		/// The line the wizard shows under the page title.
		/// </summary>
		[Category("Appearance")]
		[Localizable(true)]
		public string Description
		{
			get { return description; }
			set { description = value ?? string.Empty; }
		}

		public CyDialogData Data
		{
			get { return dialogData; }
		}

		public void SetDataReference(CyDialogData data)
		{
			dialogData = data;
		}

		#region Events

		[Category("CyWizardPage")]
		[Description("Occurs when the wizard is started.")]
		public event CyInitDialogEventHandler PageInitialized;

		[Category("CyWizardPage")]
		[Description("Occurs before the wizard is finished.")]
		public event CyFinishDialogEventHandler PageFinishing;

		[Category("CyWizardPage")]
		[Description("Occurs after the wizard is closed.")]
		public event CyFinishDialogEventHandler PageFinished;

		internal void FirePageInitialized(CyInitDialogEventArgs e)
		{
			if (PageInitialized != null)
				PageInitialized(this, e);
		}

		internal void FirePageFinishing(CyFinishDialogEventArgs e)
		{
			if (PageFinishing != null)
				PageFinishing(this, e);
		}

		internal void FirePageFinished(CyFinishDialogEventArgs e)
		{
			if (PageFinished != null)
				PageFinished(this, e);
		}

		#endregion

		#region Overridables

		protected virtual void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			UpdateDialogData(false);
		}

		protected virtual void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
		{
		}

		protected virtual void OnFinishedDialogPage(object sender, CyFinishDialogEventArgs e)
		{
		}

		/// <summary>
		/// Raised by the page's controls: their values go into the data.
		/// </summary>
		protected virtual void OnWizardPageChanged(object sender, EventArgs e)
		{
			if (dialogData == null || updatingDialogData)
				return;
			UpdateDialogData(true);
		}

		/// <summary>
		/// With true the controls are read into the data, with false the data is shown in the controls.
		/// </summary>
		protected virtual UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			return UpdateDialogDataResult.NoOperation;
		}

		/// <summary>
		/// Called for the shown page when the wizard is finished: its last edits go into the data.
		/// </summary>
		internal void FinishPage()
		{
			if (dialogData != null && !updatingDialogData)
				UpdateDialogData(true);
		}

		public virtual void OnPageActivating(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
		{
		}

		public virtual void OnPageActivated(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
		{
		}

		public virtual void OnPageDeactivating(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
		{
			// leaving the page: its values go into the data
			if (dialogData != null && !updatingDialogData)
				UpdateDialogData(true);
		}

		public virtual void OnPageDeactivated(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
		{
		}

		#endregion
	}
}
