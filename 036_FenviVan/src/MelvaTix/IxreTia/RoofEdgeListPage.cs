/*
 * Dialog page whose preview button shows the roof edge list for the page's RoofEdgeListData. The
 * page can be built in two steps: with preInitialize, only its size and text are read from
 * resources and the controls are created later in PostInitialize. Otherwise the controls are
 * created at once. UpdateDialogData moves no values and only reports which direction an update
 * took.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Data;

using Torvolio.CyMath;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;

using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix.IxreTia
{
	public class RoofEdgeListPage : CyUserDialogPage
	{
        private Infragistics.Win.Misc.UltraButton btnPreview;
		private Infragistics.Win.Misc.UltraLabel lblInfo;

		
		/// <summary>
		/// containter for components
		/// </summary>
		private System.ComponentModel.IContainer components = null;

        #region construction
        /// <summary>
		/// user interface page constructor
		/// </summary>
		public RoofEdgeListPage() : this(false)
		{
		}
	
		/// <summary>
		/// With preInitialize true, only "$this.Size" and "$this.Text" are read, so the page can be
		/// sized and labelled before its controls exist.
		/// </summary>
		public RoofEdgeListPage(bool preInitialize)
		{	
			if(preInitialize)
			{
				preInitialized = true;

				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(this.GetType());

				preInitSize = (Size)resources.GetObject("$this.Size");
				preInitText = resources.GetString("$this.Text");
			}
			else
			{
                ILoadPageDependet();
			}
		}

		/// <summary>
		/// clean up any resources being used
		/// </summary> 
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion construction

        private void ILoadPageDependet()
        {
            InitializeComponent();
        }

        #region CyDialogPage overrides
        /// <summary>
        /// updates the user interface from the dialog data, or the the dialog data from the user interface
        /// </summary>
        /// <param name="updateDialogData">true : updates the user interface from the dialog data</param>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // if the dialog data is updated from the gui return
            if (updatingDialogData)
            {
                // Returns None while updatingDialogData is set, so an update already running is
                // not re-entered.
                return UpdateDialogDataResult.None;
            }
            // check dialog type
            if (!(this.Data is IxreTia.WoodenPartListData))
            {
                return UpdateDialogDataResult.Failed;
            }

            // No values are moved here. The result only reports the direction, DialogData or GUI,
            // and the flag is cleared before returning.
            UpdateDialogDataResult result;
            if (updateDialogData)
            {
                result = UpdateDialogDataResult.DialogData;
            }
            else
            {
                updatingDialogData = true;
                result = UpdateDialogDataResult.GUI;
            }
            updatingDialogData = false;

            return result;
        }
        #endregion CyDialogPage overrides

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofEdgeListPage));
            this.btnPreview = new Infragistics.Win.Misc.UltraButton();
            this.lblInfo = new Infragistics.Win.Misc.UltraLabel();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();

            resources.ApplyResources(this.btnPreview, "btnPreview");
            this.btnPreview.Name = "btnPreview";
            this.btnPreview.Click += new System.EventHandler(this.btnPreview_Click);

            resources.ApplyResources(this.lblInfo, "lblInfo");
            this.lblInfo.Name = "lblInfo";

            this.Controls.Add(this.lblInfo);
            this.Controls.Add(this.btnPreview);

            resources.ApplyResources(this, "$this");
            this.Name = "RoofEdgeListPage";

            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
		}

        /// <summary>
        /// Creates the controls after the base post-initialization; this is the second step for
        /// pages built with preInitialize.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();

            ILoadPageDependet();
        }

        private void OnValueChanged(object sender, EventArgs e)
        {
            this.OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Does nothing unless Data is a RoofEdgeListData. The bool result of CreateRoofEdgeList is
        /// ignored, so a failed build shows no message here.
        /// </summary>
        private void btnPreview_Click(object sender, EventArgs e)
        {
            RoofEdgeListData data = this.Data as RoofEdgeListData;
            if (data != null)
            {
                data.CreateRoofEdgeList(true);
            }
        }
    }
}
