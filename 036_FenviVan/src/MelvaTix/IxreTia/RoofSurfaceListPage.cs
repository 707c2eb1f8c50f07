using System;
using System.Drawing;
using System.ComponentModel;
using System.Resources;
using System.Data;
using System.Windows.Forms;

using Infragistics.Win.Misc;


using static Torvolio.CyMath.Util;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyRoof;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix.IxreTia
{
	/// <summary>
	/// Summary description for RoofSurfaceListPage.
	/// </summary>
	public class RoofSurfaceListPage : CyUserDialogPage
	{
		private Infragistics.Win.Misc.UltraButton btnPreview;
		private Infragistics.Win.Misc.UltraLabel lblInfo;
		private IContainer components;

		/// <summary>
		/// ctor
		/// </summary>
		public RoofSurfaceListPage() : this(false) {}

		/// <summary>
		/// ctor
		/// </summary>
		public RoofSurfaceListPage(bool preInitialize)
		{
			// A pre-initialised page reads only its size and caption here. The controls are
			// created later in PostInitialize, so btnPreview is null until then.
			if (preInitialize)
			{
				// preinitialize dialog page
				preInitialized = true;
				
				// get size and text resources (dialog page size and caption text)
				ResourceManager resources = new System.Resources.ResourceManager(GetType());
				// Both resources must exist, because casting a missing size throws.
				preInitSize = (Size)resources.GetObject("$this.Size");
				preInitText = (string)resources.GetString("$this.Text");
			}
			else
			{
				InitializeComponent();
			}
		}

		/// <summary>
		/// dispose
		/// </summary>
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

		#region Component Designer generated code

		/// <summary>
		/// initial activities
		/// </summary>
		private void InitializeComponent() 
		{ 
			InitializeDialogPageComponent();
		}
		#endregion

		/// <summary>
		/// for updating dialog data (by pressing keys for example)
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// This guards against a nested update while one is running.
			if (updatingDialogData) return UpdateDialogDataResult.UpdatingNotSuccessful;
			if (!(Data is RoofSurfaceListData)) return UpdateDialogDataResult.DataOrSelectionNull;

			UpdateDialogDataResult res;
			// The flag is cleared before every return below, so the page keeps no update state.
			// False asks for an update and true reports it as done.
			if (!updateDialogData)
			{
				updatingDialogData = true;
				res = UpdateDialogDataResult.UpdatingNecessary;
			}
			else
			{
				res = UpdateDialogDataResult.UpdatingDone;
			}
			updatingDialogData = false;

			return res;
		}

		/// <summary>
		/// Designer generated method, DO NOT MODIFY
		/// </summary>
		private void InitializeDialogPageComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofSurfaceListPage));
			this.btnPreview = new Infragistics.Win.Misc.UltraButton();
			this.lblInfo = new Infragistics.Win.Misc.UltraLabel();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// btnPreview
			// 
			resources.ApplyResources(this.btnPreview, "btnPreview");
			this.btnPreview.Name = "btnPreview";
			this.btnPreview.Click += new System.EventHandler(this.btnPreview_Click);
			// 
			// lblInfo
			// 
			resources.ApplyResources(this.lblInfo, "lblInfo");
			this.lblInfo.Name = "lblInfo";
			// 
			// RoofSurfaceListPage
			// 
			this.Controls.Add(this.lblInfo);
			this.Controls.Add(this.btnPreview);
			resources.ApplyResources(this, "$this");
			this.Name = "RoofSurfaceListPage";
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}

		/// <summary>
		/// perform activities just after initialization of dialog
		/// </summary>
		public override void PostInitialize()
		{
			// base
			base.PostInitialize();

			// initialize controls
			InitializeComponent();
		}

		#region event handlers
		
		/// <summary>
		/// button Prev
		/// </summary>
		private void OnButtonPrevClicked(object sender, System.EventArgs e)
		{
			// send page-change-event - parent dialog will react and refresh content (should be disabled)
			OnDialogPageChanged(sender, e);
		}
		
		#endregion

		private void btnPreview_Click(object sender, System.EventArgs e)
		{
			// If Data is not a RoofSurfaceListData, the button does nothing.
			RoofSurfaceListData dormerListData = Data as RoofSurfaceListData;

			if (dormerListData != null)
			{
				dormerListData.CreateRoofSurfaceList(true);
			}
		}
	}
}
