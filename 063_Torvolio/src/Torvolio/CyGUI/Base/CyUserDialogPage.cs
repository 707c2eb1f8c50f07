using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Base class of the pages a data object adds to a page dialog. A page fills its controls from
	/// its data in OnInitDialogPage (UpdateDialogData(false)), writes control changes back into
	/// the data (UpdateDialogData(true)), and takes part in the dialog's buttons: apply, defaults,
	/// options, 3D preview and presets. A page may be created pre-initialized: it then builds its
	/// controls only in PostInitialize, when it is first shown.
	/// </summary>
	public class CyUserDialogPage : CyDialogPage, ISupportPreInitialize
	{
		protected bool preInitialized;
		protected Size preInitSize;
		protected string preInitText;
		private bool isDirty;

		public CyUserDialogPage()
		{
			InitDialogPage += new CyInitDialogEventHandler(OnInitDialogPage);
			FinishingDialogPage += new CyFinishDialogEventHandler(OnFinishingDialogPage);
			FinishedDialogPage += new CyFinishDialogEventHandler(OnFinishedDialogPage);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				InitDialogPage -= new CyInitDialogEventHandler(OnInitDialogPage);
				FinishingDialogPage -= new CyFinishDialogEventHandler(OnFinishingDialogPage);
				FinishedDialogPage -= new CyFinishDialogEventHandler(OnFinishedDialogPage);
			}
			base.Dispose(disposing);
		}

		#region Page events

		/// <summary>
		/// Fills the controls from the data. Derived pages prepare their controls first and then
		/// call this.
		/// </summary>
		protected virtual void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			UpdateDialogData(false);
		}

		/// <summary>
		/// Closing with OK: the last edits of the controls go into the data before it is applied. The pages of one
		/// data each take theirs (the finish of the dialog clears the data's Changing once all of them did).
		/// </summary>
		protected virtual void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
		{
			if (e.Result == DialogResult.OK)
				OnDialogPageMayChanged(this, null);
		}

		protected virtual void OnFinishedDialogPage(object sender, CyFinishDialogEventArgs e)
		{
		}

		protected override void OnDialogPageChanged(object sender, EventArgs e)
		{
			base.OnDialogPageChanged(sender, e);
			if (Data != null && !updatingDialogData && Data.Changed)
				isDirty = true;
		}

		#endregion

		#region Calls of the page dialog

		internal void OnInitialize(CyInitDialogEventArgs e)
		{
			CallInitDialogPage(e);
		}

		internal void OnFinishing(CyFinishDialogEventArgs e)
		{
			CallFinishingDialogPage(e);
		}

		internal void OnFinalize(CyFinishDialogEventArgs e)
		{
			CallFinishedDialogPage(e);
		}

		/// <summary>
		/// True once the user changed a value of the page's data in this dialog.
		/// </summary>
		public bool IsDirty
		{
			get { return isDirty; }
			set { isDirty = value; }
		}

		/// <summary>
		/// Takes the pending edits of the controls into the data.
		/// </summary>
		public void UpdateData()
		{
			ApplyDataToUI();
		}

		/// <summary>
		/// Applies the page's data to the object it belongs to (the dialog's Apply button).
		/// </summary>
		public void OnApplyData(bool performUpdate)
		{
			if (Data == null)
				return;
			ApplyDataToObject(performUpdate);
			isDirty = false;
		}

		/// <summary>
		/// Stores the page's current values as the defaults of its data type (the dialog's
		/// default button).
		/// </summary>
		public void OnApplyDefaults(CyDialogDefaultsEventArgs e)
		{
			if (Data == null)
				return;
			ApplyDataToUI();
			SaveDefaults(e);
		}

		public void OnActivateOptions(PropertyGrid propertyGrid)
		{
			FillPropertyGrid(propertyGrid);
		}

		/// <summary>
		/// Hands the preview control to the page's data and lets it create the object it shows.
		/// </summary>
		public void FillIn3DPreview(Torvolio.Preview.TorvolioPreview previewControl)
		{
			SetReferenceToPreview3DWindow(previewControl);
			CreateObjectForPreviewWindow();
		}

		/// <summary>
		/// Ends filling in the preview: the preview control shows the object just created.
		/// </summary>
		public void Close3DPreview()
		{
			ICyDialogPreviewProvider previewProvider = Data as ICyDialogPreviewProvider;
			if (previewProvider != null && previewProvider.Preview3D != null)
				((Control)(object)previewProvider.Preview3D).Invalidate();
		}

		public void PresetCreateNew()
		{
			InitializePresetData();
			UpdateDialogData(false);
		}

		public void PresetOpen()
		{
			LoadPresetData();
			UpdateDialogData(false);
		}

		public void PresetSave()
		{
			ApplyDataToUI();
			SavePresetData();
		}

		#endregion

		#region ISupportPreInitialize

		public bool PreInitialized
		{
			get { return preInitialized; }
		}

		public Size PreInitSize
		{
			get { return preInitSize; }
		}

		public string PreInitText
		{
			get { return preInitText; }
		}

		/// <summary>
		/// Scales the size read from the resources (designed at DesignTimeDpi) to the screen.
		/// </summary>
		public void AdjustPreInitSizeToScreenDpi()
		{
			if (!preInitialized)
				return;
			SizeF dpi = DesignTimeDpi;
			if (dpi.Width <= 0 || dpi.Height <= 0)
				return;
			preInitSize = new Size(
				(int)Math.Round(preInitSize.Width * SystemConfig.ScreenDpiX / dpi.Width),
				(int)Math.Round(preInitSize.Height * SystemConfig.ScreenDpiY / dpi.Height));
		}

		/// <summary>
		/// Completes a pre-initialized page; derived pages build their controls and then call this.
		/// </summary>
		public virtual void PostInitialize()
		{
			preInitialized = false;
			if (string.IsNullOrEmpty(Text) && preInitText != null)
				Text = preInitText;
		}

		#endregion
	}
}
