/*
 * Holds the settings for the wooden part list export and supplies its dialog pages.
 * WoodenPartListData keeps the selected timber elements and two element collections (roof and
 * rest). CreateWoodenPartList passes them to WoodenPartListInfo, which groups the parts into story
 * lists; in preview mode it shows them in WoodenPartListPreviewDlg. AddDialogPages registers a
 * report page and a WoodenPartListPage. The page's preview and save buttons both call
 * CreateWoodenPartList on the page's data object. The copy constructor, Clone and CopyValuesTo
 * share the list references rather than copying their contents.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;


namespace FenviVan.MelvaTix.IxreTia
{
	/// <summary>
	/// Data object for 'Materiallist' export.
	/// </summary>
	/// <remarks>
	/// <para>Referenced by:</para>
	/// <para>_BatiCMD_ExportWoodenPartList.</para>
	/// <para>Changes: V5.0.2.2 - New</para>
	/// </remarks>
	[Serializable]
	public class WoodenPartListData : ReportData
	{
		/// <summary>
		/// Stays null until SelectedTimbers is set, since it has no initializer.
		/// </summary>
		List<AECNcNodeElement>	list_woodenParts;
		BaseObjectCollList		baseLsit_roofElement = new BaseObjectCollList();
		BaseObjectCollList		baseLsit_restElement = new BaseObjectCollList();

		#region Constructors

		/// <summary>
		/// Default constructor.
		/// </summary>
		public WoodenPartListData()
		{
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">source object</param>
		public WoodenPartListData(WoodenPartListData source) {
			// A null source throws before any field is touched.
			if(source == null) {
				throw new BaseArgumentNullException("source", "Trying to initialize a 'TimberListData' object using a null reference.");
			}
			// The same collection instances are used by both objects, so a change made through one
			// is seen by the other.
			baseLsit_roofElement = source.baseLsit_roofElement;
			baseLsit_restElement = source.baseLsit_restElement;
			list_woodenParts = source.list_woodenParts;
		}

		#endregion Constructors

		/// <summary>
		/// Serializing constructor. 
		/// </summary>
		/// <param name="info">serialization info object</param>
		/// <param name="context">streaming context</param>
		protected WoodenPartListData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}

		#region Protected Data Computation

		/// <summary>
		/// Builds a new NcTree from the children returned by FindChildren(null, true). Each
		/// AECNcNodeElement's bough is inserted under the root, and its material name is stored as
		/// the Material attribute.
		/// </summary>
		NcTree calcTimberData(BaseRoofShape rs) {	
			NcTree imp_tree = new NcTree();
			BaseObjectCollList	leaf_list = rs.FindChildren(null, true);
			foreach (IBaseObject obj in leaf_list) {
				AECNcNodeElement wel = obj as AECNcNodeElement;
				if (wel != null) {
					NcNode node = (NcNode)imp_tree.Root.InsertBough(wel.Bough);
					node.Attributes.SetValue("Material", wel.Material.Name, false);
				}
			}
			return imp_tree;
		}
		/// <summary>
		/// Works like the roof-shape overload, but skips any element whose roof or dormer parent is
		/// an AECRoofElement.
		/// </summary>
		NcTree calcTimberData(BaseObjectCollList roofCreaseCollection) 
		{
			NcTree imp_tree = new NcTree();
			foreach (IBaseObject obj in roofCreaseCollection) {
				AECNcNodeElement wel = obj as AECNcNodeElement;
				if (wel != null) {
					if (!(wel.FindParent(typeof(BaseRoofShape)) is AECRoofElement) &&
						!(wel.FindParent(typeof(BaseDormerShape)) is AECRoofElement)) {
						NcNode node = (NcNode)imp_tree.Root.InsertBough(wel.Bough);
						node.Attributes.SetValue("Material", wel.Material.Name, false);
					}
				}
			}
			return imp_tree;
		}
		/// <summary>
		/// Uses the same roof and dormer filter for a single element and returns null when it
		/// matches. Otherwise it clones the bough, so Material is set on the copy.
		/// </summary>
		NcNode calcTimberData(AECNcNodeElement wel) {
			if (wel.FindParent(typeof(BaseRoofShape)) is AECRoofElement) {
				return null;
			}
            if(wel.FindParent(typeof(BaseDormerShape)) is AECRoofElement) {
                return null;
            }
            NcNode node = wel.Bough.Clone(null) as NcNode;
            node.Attributes.SetValue("Material", wel.Material.Name, false);
			return node;
		}

		#endregion

		#region CreateWoodenPartList
		/// <summary>
		/// 描画（NcTreeStruct 格式データ）枠組み落とし込む
		/// </summary>
		/// <param name="preview"></param>
		/// <returns></returns>
		public bool CreateWoodenPartList(bool preview)
		{
			try {
				// The roof and rest collections go to the info object, and the selected parts go
				// to the call below.
				WoodenPartListInfo ml_info = new WoodenPartListInfo(false, this.baseLsit_roofElement, this.baseLsit_restElement);
				List<WoodenListStory> list_story = ml_info.GetWoodenPartList(this.list_woodenParts);
				// No story list means failure, and then no preview is shown.
				if (list_story == null) {
					return false;
				}
				if (preview) {
					// The preview is modal and is disposed when it closes; the method returns true
					// however the dialog is closed.
					using (WoodenPartListPreviewDlg dlg = new WoodenPartListPreviewDlg(list_story)) {
						dlg.ShowDialog();
					}
				}
				return true;
			} catch (Exception e) {
				// Only the stack trace is logged, and the exception is not passed on to the
				// caller.
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return false;
			}
		}
		#endregion

		#region Properties
		/// <summary>
		/// RoofCollection
		/// </summary>
		public BaseObjectCollList RoofCollection
		{
			get { return baseLsit_roofElement; }
			set { baseLsit_roofElement = value; }
		}

		/// <summary>
		/// RestCollection
		/// </summary>
		public BaseObjectCollList RestCollection
		{
			get { return baseLsit_restElement; }
			set { baseLsit_restElement = value; }
		}

		/// <summary>
		/// SelectedTimbers
		/// </summary>
		public List<AECNcNodeElement> SelectedTimbers
		{
			get { return list_woodenParts; }
			set { list_woodenParts = value; }
		}
		#endregion

		#region dialog

		/// <summary>
		/// Copies this object's data values/references to another object.
		/// </summary>
		/// <param name="destination">dialog data object</param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			// Null throws, copying onto itself does nothing, and any other type throws before base
			// values are copied.
			if(destination == null)	{
				throw new BaseArgumentNullException("destination");
			}
			if(destination == this)	{
				return;
			}
			WoodenPartListData dest = destination as WoodenPartListData;
			if(!(destination is WoodenPartListData)) {
				throw new BaseArgumentException("Parameter 'destination' is not of type 'TimberListData'.");
			}
			base.CopyValuesTo(destination);

			// References are shared, as in the copy constructor.
			dest.baseLsit_roofElement = this.baseLsit_roofElement;
			dest.baseLsit_restElement = this.baseLsit_restElement;
			dest.list_woodenParts = this.list_woodenParts;
		}

		/// <summary>
		/// Adds dialog pages to the argument object.
		/// </summary>
		/// <param name="args">Dialog page arguments</param>
		/// <returns>The return value is true if successful; otherwise it is false.</returns>
		public override bool AddDialogPages(CyDialogPageArgs args)
		{
			// Adds two pages, the report page and the preview page. Both go under ParentPageNode
			// when it exists, otherwise at the top of PageContainer.
			if (args == null)
			{
				return false;
			}
			ReportDataPage page1 = new ReportDataPage();
			page1.TreeImage = ResourceHelper.LoadBitmap("imgExport16.png", 16);
			page1.ListImage = ResourceHelper.LoadBitmap("imgExport32.png", 32);
			page1.SetDataReference(this);
			if (args.ParentPageNode != null) {
				args.ParentPageNode.PageNodes.Add(page1);
			}	else {
				args.PageContainer.PageNodes.Add(page1);
			}

			WoodenPartListPage page2 = new WoodenPartListPage();
			page2.TreeImage = ResourceHelper.LoadBitmap("imgPreviewList16.png", 16);
			page2.ListImage = ResourceHelper.LoadBitmap("imgPreviewList32.png", 32);
			page2.Text = ResourceHelper.GetString("strPreviewList");
			page2.SetDataReference(this);
			if (args.ParentPageNode != null) {
				args.ParentPageNode.PageNodes.Add(page2);
			}
			else {
				args.PageContainer.PageNodes.Add(page2);
			}
			return true;
		}
		#endregion

		#region ICloneable

		/// <summary>
		/// Copies through the copy constructor, so the clone shares the lists.
		/// </summary>
		public override object Clone()
		{
			return new WoodenPartListData(this);
		}
		#endregion
	}

	/// <summary>
	/// Dialog page with preview and save buttons that work on the WoodenPartListData attached as
	/// Data.
	/// </summary>
	public class WoodenPartListPage : CyUserDialogPage
	{
		#region Fields
		private Infragistics.Win.Misc.UltraButton btnPreview;
        private Infragistics.Win.Misc.UltraButton btnSave;
        private Infragistics.Win.Misc.UltraLabel lblInfo;
        private System.ComponentModel.IContainer components;
		#endregion

		#region Constructors

		public WoodenPartListPage()
			: this(false) {
		}

		/// <summary>
		/// With preInitialize, only the size and text are read from resources. Building the
		/// controls is left to PostInitialize.
		/// </summary>
		public WoodenPartListPage(bool preInitialize) {
			if (preInitialize) {
				this.preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(this.GetType());
				this.preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
				this.preInitText = resources.GetString("$this.Text");
				return;
			}
			InitializeDialog();
		}

		#endregion Constructors

		#region Dispose

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">Release managed resources.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion

		#region Initialisation

		void InitializeDialog() {
			this.InitializeComponent();
		}
		#endregion
		#region UpdateDialogData


		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Guards against re-entry while an update is running.
			if(updatingDialogData)
			{
				return UpdateDialogDataResult.NoAction;
			}

			// The page has no editable fields, so the only check is the data object's type;
			// nothing is copied either way.
			if(!(this.Data is WoodenPartListData))
			{
				return UpdateDialogDataResult.UpdateFail;
			}

			UpdateDialogDataResult result;
			// False returns UpdateSucceedContinue and true returns UpdateSucceed; in both cases
			// the flag is cleared again before returning.
			if(!updateDialogData)
			{
				updatingDialogData = true;
				result = UpdateDialogDataResult.UpdateSucceedContinue;
			}
			else
			{
				result = UpdateDialogDataResult.UpdateSucceed;
			}
			updatingDialogData = false;

	
			return result;
		}

		#endregion

		#region Windows Forms Designer generated code 自動生成部

		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WoodenPartListPage));
            this.btnPreview = new Infragistics.Win.Misc.UltraButton();
            this.btnSave = new Infragistics.Win.Misc.UltraButton();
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
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // lblInfo
            // 
            resources.ApplyResources(this.lblInfo, "lblInfo");
            this.lblInfo.Name = "lblInfo";
            // 
            // WoodenPartListPage
            // 
            this.Controls.Add(this.lblInfo);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.btnPreview);
            resources.ApplyResources(this, "$this");
            this.Name = "WoodenPartListPage";
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

		#region Methods
        /// <summary>
        /// Builds the controls that a pre-initialized constructor skipped.
        /// </summary>
        public override void PostInitialize() {
            base.PostInitialize();
            InitializeDialog();
        }
        void OnDataChanged(object sender, EventArgs e) {
            this.OnDialogPageChanged(sender, e);
        }

        #endregion

        /// <summary>
        /// Builds the list and shows the preview; the result is not checked.
        /// </summary>
        private void btnPreview_Click(object sender, EventArgs e) {
            WoodenPartListData data = this.Data as WoodenPartListData;
            if (data != null) {
                data.CreateWoodenPartList(true);
            }
        }
        /// <summary>
        /// Passes false, so the list is built without opening the preview dialog.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e) {
            WoodenPartListData data = this.Data as WoodenPartListData;
            if (data != null) {
                data.CreateWoodenPartList(false);
            }
        }
    }
}
