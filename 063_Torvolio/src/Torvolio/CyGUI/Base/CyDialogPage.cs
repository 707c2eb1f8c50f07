/*
 * Builds a dialog page: a user control that holds the edit controls for one CyDialogData and
 * appears as one CyPageNode in a page dialog's tree or list. Before the page is attached to a
 * node, its child pages and images are kept in its own fields; once attached, reads and writes go
 * to the node instead. Edits in the page's controls raise the page's own change events. The
 * handlers mark the data as changing, let UpdateDialogData copy the controls' values, and act on
 * the result as Outcome normalizes it. CallInitDialogPage and CallFinishedDialogPage bracket a
 * dialog session by subscribing to and unsubscribing from the data's update events.
 * CyDialogPageArgs carries the dialog and parent node that page getters use to add pages.
 */
namespace Torvolio.CyGUI.Base
{
	using System;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.ComponentModel.Design.Serialization;
	using System.Collections;
	using System.Resources;
	using System.Drawing;
	using System.Windows.Forms;
	using Torvolio.PrilaZo;
	using Torvolio.PrilaZo.Configuration;
	using Infragistics.Win;
	using Infragistics.Win.Misc;
	using Infragistics.Win.UltraWinEditors;
	using Infragistics.Win.UltraWinTabControl;
	using Infragistics.Win.UltraWinTree;

	#region useful events

	// CyPageTabOutEventArgs:

	public class CyPageTabOutEventArgs : EventArgs
	{
		/// <summary>
		/// Direction of the Tab key press that ran past the page's last or first control; true
		/// means forward.
		/// </summary>
		public readonly bool Forward;
		/// <summary>
		/// Set by a TabOut handler that took the focus; RaiseTabOut returns it, so it stays false
		/// when no handler claims the key.
		/// </summary>
		public bool Success;
		public CyPageTabOutEventArgs(bool forward)
		{
			this.Forward = forward;
		}
	}


	#endregion

	[ToolboxItem(true)]
	[DesignTimeVisible(true)]
	[Designer(typeof(CyDialogPageDesigner))]
	[DesignerSerializer(typeof(CyDialogPageDesignerSerializer), typeof(CodeDomSerializer))]
	[Designer("Torvolio.CyGUI.Base.CyDialogPageRootDesigner, CyGUI", typeof(IRootDesigner))]
	public class CyDialogPage : UserControl, ISupportInitialize
	{
		#region PropertyBag

		/// <summary>
		/// Child pages kept while the page has no node; when the node is set, PageNodeInternal
		/// copies them into the node's collection.
		/// </summary>
		private CyDialogPageContainer pageContainer;
		private CyPageNode pageNode = null;

		private readonly CyPageNodeCollection pageNodes;
		/// <summary>
		/// PageAddInfo entries held until EndInit, when AddPendingPageNodes adds them to PageNodes
		/// and clears the list.
		/// </summary>
		private readonly ArrayList pendingAdds;

		/// <summary>
		/// The four image fields keep values set before attachment so PageNodeInternal can push
		/// them onto the node once it is assigned.
		/// </summary>
		private System.Drawing.Image listImage;
		private System.Drawing.Image listSelectedImage;
		private System.Drawing.Image treeImage;
		private System.Drawing.Image treeSelectedImage;

		private CyDialogData dialogData;
		/// <summary>
		/// While true, the three change handlers return at once, so changes to the controls are not
		/// taken into the data.
		/// </summary>
		protected bool updatingDialogData;
		protected bool isCheckable;
		private bool isChecked;

		/// <summary>
		/// Focused by OnPageActivated each time the page becomes active.
		/// </summary>
		protected System.Windows.Forms.Control initiallyFocusedControl;

		/// <summary>
		/// Object the data is applied to, cached from dialogData.Parent by SetDataReference.
		/// </summary>
		private ICyDialogObject instance;

		internal event CyPageTabOutHandler TabOut;

		public static readonly SizeF DefaultDesignTimeDpi = new SizeF(96, 96);
		/// <summary>
		/// Starts at the same 96 x 96 as the DefaultValue attribute on DesignTimeDpi, so the
		/// designer writes it out only when changed.
		/// </summary>
		private SizeF designTimeDpi = DefaultDesignTimeDpi;

		#endregion

		/// <summary>
		/// The page subscribes its own handlers to its three change events, so raising them from
		/// the controls, as JoinTextBoxes does, runs the data update logic.
		/// </summary>
		public CyDialogPage()
		{
			// The collection is built around a fresh node; it stands in until a real node is
			// assigned.
			pageNodes = new CyPageNodeCollection(new CyPageNode());
			pendingAdds = new ArrayList();
			DialogPageChanging += new EventHandler(OnDialogPageChanging);
			DialogPageChanged += new EventHandler(OnDialogPageChanged);
			DialogPageMayChanged += new EventHandler(OnDialogPageMayChanged);
		}

		[System.ComponentModel.Browsable(false)]
		internal CyDialogPageContainer PageContainer
		{
			get { return pageContainer; }
			set { pageContainer = value; }
		}

		internal CyPageNode PageNodeInternal
		{
			get { return pageNode; }
			set
			{
				// Keeps the previous node so the transition can be told apart: detach (old set,
				// new null) or first attach (old null or a dummy node).
				CyPageNode pageNode1 = pageNode;
				pageNode = value;
				if (pageNode1 != null && pageNode == null)
				{
					// On detach, the old node's collection receives the page's own kept nodes.
					pageNode1.PageNodes.AddRange(pageNodes);
				}
				else if (pageNode1 == null || pageNode1.IsDummyNode)
				{
					// On attach, shared pages skip the copy; every other page hands its kept
					// children to the new node one by one.
					if (pageNode != null && !(this is CySharedDialogPage))
					{
						foreach (CyPageNode pageNode2 in pageNodes)
						{
							pageNode.PageNodes.Add(pageNode2);
						}
					}
				}
				// Only non-null cached images overwrite the node's, so an image already on the
				// node is kept when the page never set one.
				if (pageNode != null)
				{
					if (listImage != null)
					{
						pageNode.ListImage = listImage;
					}
					if (listSelectedImage != null)
					{
						pageNode.ListSelectedImage = listSelectedImage;
					}
					if (treeImage != null)
					{
						pageNode.TreeImage = treeImage;
					}
					if (treeSelectedImage != null)
					{
						pageNode.TreeSelectedImage = treeSelectedImage;
					}
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[System.ComponentModel.Browsable(false)]
		public CyPageNode PageNode
		{
			get
			{
				return pageNode;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[System.ComponentModel.Browsable(false)]
		public CyPageNodeCollection PageNodes
		{
			get
			{
				// Returns the kept collection before attachment and the node's afterwards; with
				// Content serialization the designer writes the children from whichever is
				// current.
				if (pageNode == null)
				{
					return pageNodes;
				}
				else
				{
					return pageNode.PageNodes;
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Category("Behavior")]
		[Browsable(true)]
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				base.Text = value;
				// The node's text is written only when it differs, so setting the same text again
				// leaves the node untouched.
				if (pageNode != null && pageNode.Text != value)
				{
					pageNode.Text = value;
				}
			}
		}

		internal System.Windows.Forms.Control InitiallyFocusedControl
		{
			get { return initiallyFocusedControl; }
		}

		[Category("Appearance")]
		public System.Drawing.Image ListImage
		{
			// Once attached, the node's image is reported, which can differ from the cached field
			// if the node was changed directly.
			get
			{
				if (pageNode == null)
				{
					return listImage;
				}
				else
				{
					return pageNode.ListImage;
				}
			}
			set
			{
				listImage = value;
				if (pageNode != null)
				{
					pageNode.ListImage = value;
				}
			}
		}

		[Category("Appearance")]
		public System.Drawing.Image ListSelectedImage
		{
			get
			{
				if (pageNode == null)
				{
					return listSelectedImage;
				}
				else
				{
					return pageNode.ListSelectedImage;
				}
			}
			set
			{
				listSelectedImage = value;
				if (pageNode != null)
				{
					pageNode.ListSelectedImage = value;
				}
			}
		}

		[Category("Appearance")]
		public System.Drawing.Image TreeImage
		{
			get
			{
				if (pageNode == null)
				{
					return treeImage;
				}
				else
				{
					return pageNode.TreeImage;
				}
			}
			set
			{
				treeImage = value;
				if (pageNode != null)
				{
					pageNode.TreeImage = value;
				}
			}
		}

		[Category("Appearance")]
		public System.Drawing.Image TreeSelectedImage
		{
			get
			{
				if (pageNode == null)
				{
					return treeSelectedImage;
				}
				else
				{
					return pageNode.TreeSelectedImage;
				}
			}
			set
			{
				treeSelectedImage = value;
				if (pageNode != null)
				{
					pageNode.TreeSelectedImage = value;
				}
			}
		}

		public bool IsCheckable
		{
			get { return isCheckable; }
		}

		public bool IsChecked
		{
			get { return isChecked; }
			set
			{
				isChecked = value;
				// Casting to object compares the tree node reference with null directly, bypassing
				// any == operator defined for the node type.
				if (pageNode != null && (object)pageNode.TreeNode != null)
				{
					if (isChecked)
					{
						// The checked state is written only when it differs from the wanted one,
						// so a repeated set leaves the tree node alone.
						if (pageNode.TreeNode.CheckedState != CheckState.Checked)
						{
							pageNode.TreeNode.CheckedState = CheckState.Checked;
						}
					}
					else
					{
						if (pageNode.TreeNode.CheckedState != CheckState.Unchecked)
						{
							pageNode.TreeNode.CheckedState = CheckState.Unchecked;
						}
					}
				}
			}
		}

		#region Design-time Scaling

		[Browsable(true)]
		[DefaultValue(typeof(SizeF), "96.0f, 96.0f")]
		[Category("Appearance")]
		public SizeF DesignTimeDpi
		{
			get { return designTimeDpi; }
			set { designTimeDpi = value; }
		}

		#endregion // Design-time Scaling

		public CyDialogData Data
		{
			get { return dialogData; }
		}

		#region DataPageModification

		[Category("CyDialogPage")]
		[Description("Occurs before the dialog-page is shown.")]
		public event CyInitDialogEventHandler InitDialogPage;

		[Category("CyDialogPage")]
		[Description("Should be fired when a dialog-page's control-value is changing.")]
		public event System.EventHandler DialogPageChanging;

		[Category("CyDialogPage")]
		[Description("Should be fired when a dialog-page's control-value has changed.")]
		public event System.EventHandler DialogPageChanged;

		[Category("CyDialogPage")]
		[Description("Should be fired when a dialog-page's control-value may have changed.")]
		public event System.EventHandler DialogPageMayChanged;

		[Category("CyDialogPage")]
		[Description("Occurs before the dialog-page is closed.")]
		public event CyFinishDialogEventHandler FinishingDialogPage;

		[Category("CyDialogPage")]
		[Description("Occurs after the dialog-page is closed.")]
		public event CyFinishDialogEventHandler FinishedDialogPage;

		protected void OnDialogPageChanging(object sender, EventArgs e)
		{
			// Only sets the Changing flag; OnDialogPageMayChanged later uses it to decide whether
			// a full update is due.
			if (dialogData == null || updatingDialogData)
				return;
			dialogData.Changing = true;
		}

		protected virtual void OnDialogPageChanged(object sender, EventArgs e)
		{
			if (dialogData == null || updatingDialogData)
				return;
			// The page copies its controls into the data, and the result is normalized.
			// DataValidated raises the data's OnChanged with the original args, which may carry a
			// DialogChangeReason. DataInvalid marks the data as not validated. Any other value,
			// such as the base class's NoOperation, changes nothing.
			switch (Outcome(UpdateDialogData(true)))
			{
				case UpdateDialogDataResult.DataValidated:
					dialogData.OnChanged(e);
					break;
				case UpdateDialogDataResult.DataInvalid:
					dialogData.Validated = false;
					break;
			}
		}

		/// <summary>
		/// The outcome of UpdateDialogData(true) as OnDialogPageChanged and CyDialog.OnDialogChanged treat it. The
		/// pages answer under their own names: those they give after taking the controls' values into the data count
		/// as DataValidated, those they keep when writing the values into the data threw count as DataInvalid, and
		/// any other answer stays as it is.
		/// </summary>
		internal static UpdateDialogDataResult Outcome(UpdateDialogDataResult result)
		{
			// Example: Success and YES both map to DataValidated, PostExecute maps to DataInvalid,
			// and NoOperation falls through unchanged.
			switch (result)
			{
				// the pages' own answers for the values taken (Success stands also for InData)
				case UpdateDialogDataResult.Applied: case UpdateDialogDataResult.Apply: case UpdateDialogDataResult.Applyable:
				case UpdateDialogDataResult.ApplyValueSuccess: case UpdateDialogDataResult.Changed:
				case UpdateDialogDataResult.ChangedModel: case UpdateDialogDataResult.ChildExchanged:
				case UpdateDialogDataResult.CollectValues: case UpdateDialogDataResult.ControlsToData:
				case UpdateDialogDataResult.ControlsToDialogValues: case UpdateDialogDataResult.ControlsUpdated:
				case UpdateDialogDataResult.Data: case UpdateDialogDataResult.DataApplied:
				case UpdateDialogDataResult.DataChanged: case UpdateDialogDataResult.DataOk: case UpdateDialogDataResult.DataRead:
				case UpdateDialogDataResult.DataSuccessfullyApplied: case UpdateDialogDataResult.DataToControls:
				case UpdateDialogDataResult.DataToDisplay: case UpdateDialogDataResult.DataTransferredToBaseObject:
				case UpdateDialogDataResult.DataUpdated: case UpdateDialogDataResult.DataValid:
				case UpdateDialogDataResult.DialogData: case UpdateDialogDataResult.DialogDataTransferred:
				case UpdateDialogDataResult.DialogDataUpdated: case UpdateDialogDataResult.DialogPageChanged:
				case UpdateDialogDataResult.DialogToDataSuccessful: case UpdateDialogDataResult.Disseminated:
				case UpdateDialogDataResult.EnableOK: case UpdateDialogDataResult.eOk_updateModel:
				case UpdateDialogDataResult.fireGlobalUpdate: case UpdateDialogDataResult.FromControl:
				case UpdateDialogDataResult.FromDialogToData: case UpdateDialogDataResult.GetControls:
				case UpdateDialogDataResult.GetDialogDataOk: case UpdateDialogDataResult.ImageChanged:
				case UpdateDialogDataResult.Modified: case UpdateDialogDataResult.NeedUpdateView: case UpdateDialogDataResult.OK:
				case UpdateDialogDataResult.Ok: case UpdateDialogDataResult.OK_DataChanged:
				case UpdateDialogDataResult.OkUpdateData: case UpdateDialogDataResult.PageChanged:
				case UpdateDialogDataResult.PageDataCorrected: case UpdateDialogDataResult.PageRestart:
				case UpdateDialogDataResult.ParamsAssigned: case UpdateDialogDataResult.PartialUpdate:
				case UpdateDialogDataResult.PlacementNeeded: case UpdateDialogDataResult.PropertiesChanged:
				case UpdateDialogDataResult.Read: case UpdateDialogDataResult.Recomputed:
				case UpdateDialogDataResult.RefreshOthers: case UpdateDialogDataResult.Retrieved:
				case UpdateDialogDataResult.Saved: case UpdateDialogDataResult.SaveDialogOnly:
				case UpdateDialogDataResult.setDone: case UpdateDialogDataResult.Settings:
				case UpdateDialogDataResult.SettingsChanged: case UpdateDialogDataResult.StoppedChanged:
				case UpdateDialogDataResult.StoreDataFromUI: case UpdateDialogDataResult.SubObjectChanged:
				case UpdateDialogDataResult.Success: case UpdateDialogDataResult.SuccessAndStop:
				case UpdateDialogDataResult.Successful: case UpdateDialogDataResult.ToDataObject:
				case UpdateDialogDataResult.TransferredDataFromControls: case UpdateDialogDataResult.UiData:
				case UpdateDialogDataResult.Update: case UpdateDialogDataResult.UpdateBothForms:
				case UpdateDialogDataResult.Updated: case UpdateDialogDataResult.updated:
				case UpdateDialogDataResult.UpdateDataChanged: case UpdateDialogDataResult.UpdatedControlPanelData:
				case UpdateDialogDataResult.UpdatedData: case UpdateDialogDataResult.UpdatedDataOK:
				case UpdateDialogDataResult.UpdatedDialoglData: case UpdateDialogDataResult.UpdateDialogData:
				case UpdateDialogDataResult.UpdateDialogDataOK: case UpdateDialogDataResult.UpdateDone:
				case UpdateDialogDataResult.UpdateObject: case UpdateDialogDataResult.UpdateOk:
				case UpdateDialogDataResult.UpdateStructures: case UpdateDialogDataResult.UpdateSucceed:
				case UpdateDialogDataResult.UpdateSuccess: case UpdateDialogDataResult.UpdateSuccessful:
				case UpdateDialogDataResult.UpdatingDone: case UpdateDialogDataResult.ValueChanged:
				case UpdateDialogDataResult.ValueSet: case UpdateDialogDataResult.VisualParamChanged:
				case UpdateDialogDataResult.WritePropertiesWarning: case UpdateDialogDataResult.WrittenToData:
				case UpdateDialogDataResult.YES:
					return UpdateDialogDataResult.DataValidated;
				// the pages' own answers when writing the values into the data threw
				case UpdateDialogDataResult.FailNoFurtherUpdate: case UpdateDialogDataResult.AllChanges:
				case UpdateDialogDataResult.PostExecute:
					return UpdateDialogDataResult.DataInvalid;
			}
			return result;
		}

		protected void OnDialogPageMayChanged(object sender, EventArgs e)
		{
			if (dialogData == null || updatingDialogData)
				return;
			// Forwards to the full update only when an earlier Changing event set the flag;
			// otherwise the possible change is ignored.
			if (dialogData.Changing)
			{
				OnDialogPageChanged(sender, e);
			}
		}

		protected void OnVisualParamChanged(object sender, EventArgs e)
		{
			// The five handlers above wrap the event in CyDialogChangeEventArgs with a reason, and
			// OnDialogPageChanged passes it on to the data's OnChanged.
			OnDialogPageChanged(this, new CyDialogChangeEventArgs(DialogChangeReason.VisualParamChanged, e));
		}

		protected void OnNonVisualParamChanged(object sender, EventArgs e)
		{
			OnDialogPageChanged(this, new CyDialogChangeEventArgs(DialogChangeReason.NonVisualParamChanged, e));
		}

		protected void OnMaterialChanged(object sender, EventArgs e)
		{
			OnDialogPageChanged(this, new CyDialogChangeEventArgs(DialogChangeReason.MaterialChanged, e));
		}

		protected void OnTextureTransformed(object sender, EventArgs e)
		{
			OnDialogPageChanged(this, new CyDialogChangeEventArgs(DialogChangeReason.TextureTransformed, e));
		}

		protected void OnVisualSubParamChanged(object sender, EventArgs e)
		{
			OnDialogPageChanged(this, new CyDialogChangeEventArgs(DialogChangeReason.VisualSubParamChanged, e));
		}

		protected void OnVisualLowSubParamChanged(object sender, EventArgs e)
		{
			// The low, medium and high variants differ only in the UpdateLevel they set: 100, 300
			// and 500.
			OnVisualSubParamChanged_(sender, e, 100);
		}

		protected void OnVisualMediumSubParamChanged(object sender, EventArgs e)
		{
			OnVisualSubParamChanged_(sender, e, 300);
		}

		protected void OnVisualHighSubParamChanged(object sender, EventArgs e)
		{
			OnVisualSubParamChanged_(sender, e, 500);
		}

		/// <summary>
		/// Shared by the three level variants: tags the args as VisualSubParamChanged and stores
		/// the level before running the normal update.
		/// </summary>
		private void OnVisualSubParamChanged_(object sender, EventArgs e, int updateLevel)
		{
			CyDialogChangeEventArgs a = new CyDialogChangeEventArgs(DialogChangeReason.VisualSubParamChanged, e);
			a.UpdateLevel = updateLevel;
			OnDialogPageChanged(this, a);
		}

		#endregion // DataPageModification

		#region Callbacks

		internal virtual void CallInitDialogPage(CyInitDialogEventArgs e)
		{
			// The InitDialogPage event is raised before any subscription, so its handlers run
			// before the data can call back into the page.
			if (InitDialogPage != null)
			{
				InitDialogPage(this, e);
			}
			// e.Data is subscribed unconditionally, while entries in DataList and DataLists are
			// subscribed only when they are this page's own dialogData, compared by reference.
			if (e.Data != null)
			{
				e.Data.UpdateDialog += new CyUpdateDialogEventHandler(OnUpdateDialog);
				e.Data.UpdateDialogUI += new CyUpdateDialogEventHandler(OnUpdateDialogUI);
			}
			if (e.DataList != null)
			{
				foreach (CyDialogData data in e.DataList)
				{
					if (data != null)
					{
						if (data == dialogData)
						{
							data.UpdateDialog += new CyUpdateDialogEventHandler(OnUpdateDialog);
							data.UpdateDialogUI += new CyUpdateDialogEventHandler(OnUpdateDialogUI);
						}
					}
				}
			}
			if (e.DataLists != null)
			{
				foreach (IList outerData in e.DataLists)
				{
					foreach (CyDialogData data in outerData)
					{
						if (data != null)
						{
							if (data == dialogData)
							{
								data.UpdateDialog += new CyUpdateDialogEventHandler(OnUpdateDialog);
								data.UpdateDialogUI += new CyUpdateDialogEventHandler(OnUpdateDialogUI);
							}
						}
					}
				}
			}
		}

		internal virtual void CallFinishingDialogPage(CyFinishDialogEventArgs e)
		{
			if (FinishingDialogPage != null)
			{
				FinishingDialogPage(this, e);
			}
		}

		internal virtual void CallFinishedDialogPage(CyFinishDialogEventArgs e)
		{
			if (FinishedDialogPage != null)
			{
				FinishedDialogPage(this, e);
			}
			// Mirrors CallInitDialogPage: Changing is cleared and the handlers are removed on the
			// same data objects. Removal with a new delegate works because delegates compare equal
			// by target and method.
			if (e.Data != null)
			{
				e.Data.Changing = false;
				e.Data.UpdateDialog -= new CyUpdateDialogEventHandler(OnUpdateDialog);
				e.Data.UpdateDialogUI -= new CyUpdateDialogEventHandler(OnUpdateDialogUI);
			}
			if (e.DataList != null)
			{
				foreach (CyDialogData data in e.DataList)
				{
					if (data != null)
					{
						if (data == dialogData)
						{
							data.Changing = false;
							data.UpdateDialog -= new CyUpdateDialogEventHandler(OnUpdateDialog);
							data.UpdateDialogUI -= new CyUpdateDialogEventHandler(OnUpdateDialogUI);
						}
					}
				}
			}
			if (e.DataLists != null)
			{
				foreach (IList outerData in e.DataLists)
				{
					foreach (CyDialogData data in outerData)
					{
						if (data != null)
						{
							if (data == dialogData)
							{
								data.Changing = false;
								data.UpdateDialog -= new CyUpdateDialogEventHandler(OnUpdateDialog);
								data.UpdateDialogUI -= new CyUpdateDialogEventHandler(OnUpdateDialogUI);
							}
						}
					}
				}
			}
		}

		#endregion // Callbacks

		public virtual void OnPageActivating(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
		{
		}

		public virtual void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
		{
			// The parent dialog is told of the page switch before focus moves to the page's
			// initially focused control.
			if (sender != null && sender.ParentPageDialog != null)
			{
				sender.ParentPageDialog.OnDialogPageChanged(this, sender, psea);
			}
			CyBaseDialog.ActivateInitiallyFocusedControl(initiallyFocusedControl);
		}

		public virtual void OnPageDeactivating(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
		{
		}

		public virtual void OnPageDeactivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
		{
		}

		public virtual void OnPageCheckedChanged(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
		{
		}

		// Visual-Designer code

		private void InitializeComponent()
		{
			ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CyDialogPage));

			this.SuspendLayout();

			//
			// CyDialogPage
			//
			this.Name = "CyDialogPage";
			resources.ApplyResources(this, "$this");

			this.ResumeLayout(false);
		}

		#region ISupportInitialize implementation

		public void BeginInit()
		{
		}

		public void EndInit()
		{
			// Pages queued during designer initialization are added only now, once all properties
			// have been set.
			AddPendingPageNodes();
		}

		#endregion // ISupportInitialize

		/// <summary>
		/// Snapshot of the arguments for one deferred PageNodes.Add call.
		/// </summary>
		private struct PageAddInfo
		{
			public readonly CyDialogPage Instance;
			public readonly int Index;
			public readonly Image ListImage;
			public readonly Image ListSelectedImage;
			public readonly Image TreeImage;
			public readonly Image TreeSelectedImage;
			public PageAddInfo(CyDialogPage dialogPage, int index, Image listImage, Image listSelectedImage, Image treeImage, Image treeSelectedImage)
			{
				Instance = dialogPage;
				Index = index;
				ListImage = listImage;
				ListSelectedImage = listSelectedImage;
				TreeImage = treeImage;
				TreeSelectedImage = treeSelectedImage;
			}
		}

		/// <summary>
		/// The object is cached from the data's Parent; passing null clears dialogData but leaves
		/// any earlier cached object in place.
		/// </summary>
		public void SetDataReference(CyDialogData dialogData)
		{
			this.dialogData = dialogData;
			if (this.dialogData != null)
			{
				this.instance = this.dialogData.Parent as ICyDialogObject;
			}
		}

		/// <summary>
		/// Adds through PageNodes, so the entries land in the node's collection if the page is
		/// already attached, or in the kept one if not.
		/// </summary>
		private void AddPendingPageNodes()
		{
			foreach (PageAddInfo pgAdd in pendingAdds)
			{
				PageNodes.Add(pgAdd.Instance, pgAdd.Index, pgAdd.ListImage, pgAdd.ListSelectedImage, pgAdd.TreeImage, pgAdd.TreeSelectedImage);
			}
			pendingAdds.Clear();
		}

		private bool RaiseTabOut(bool forward)
		{
			CyPageTabOutEventArgs e = new CyPageTabOutEventArgs(forward);
			if (TabOut != null)
			{
				// The sender is the page's node, not the page, so handlers can locate it in the
				// tree.
				TabOut(PageNode, e);
			}
			return e.Success;
		}

		/// <summary>
		/// A text typed into a text box of the page, an entry chosen in a combo box or a check box clicked, also in its group boxes
		/// and panels, raises the page's DialogPageChanging, so closing or applying the page copies it into the data.
		/// </summary>
		protected override void OnControlAdded(ControlEventArgs e)
		{
			base.OnControlAdded(e);
			JoinTextBoxes(e.Control);
		}

		/// <summary>
		/// Nested dialog pages are skipped because they hook their own controls. Each visited
		/// control also gets a ControlAdded handler, so controls added later at any depth are
		/// hooked as well.
		/// </summary>
		private void JoinTextBoxes(Control control)
		{
			if (control is CyDialogPage)
				return;
			if (control is TextBoxBase)
				control.TextChanged += delegate(object sender, EventArgs e) { DialogPageChanging(sender, e); };
			if (control is ComboBox)
				((ComboBox)control).SelectedIndexChanged += delegate(object sender, EventArgs e) { DialogPageChanging(sender, e); };
			if (control is CheckBox)
				((CheckBox)control).CheckedChanged += delegate(object sender, EventArgs e) { DialogPageChanging(sender, e); };
			control.ControlAdded += delegate(object sender, ControlEventArgs e) { JoinTextBoxes(e.Control); };
			foreach (Control child in control.Controls)
				JoinTextBoxes(child);
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			// Invalidates the whole client area so the full page repaints after a resize, not just
			// the newly exposed strip.
			Invalidate(ClientRectangle);
		}

		protected override bool ProcessTabKey(bool forward)
		{
			// Moves focus inside the page without wrapping. At either end the key is offered to
			// TabOut, and the result reports whether anyone took it.
			bool success = SelectNextControl(this.ActiveControl, forward, true, true, false);
			if (!success)
			{
				return RaiseTabOut(forward);
			}
			else
			{
				return success;
			}
		}

		internal void ApplyDataToUI()
		{
			// Runs the update only if a change is pending (null args are passed through), then
			// clears the flag so the data counts as in step.
			OnDialogPageMayChanged(this, null);
			if (dialogData != null)
			{
				dialogData.Changing = false;
			}
		}

		internal void ApplyDataToObject(bool performUpdate)
		{
			// The cached object is preferred; when it is null, dialogData must be set or this line
			// throws.
			ICyDialogObject inst = this.instance ?? dialogData.Parent as ICyDialogObject;
			if (inst != null)
			{
				bool updated = true;
				// With performUpdate the apply is bracketed by InitializeUpdate and
				// FinalizeUpdate, and the result of the first is handed to the second.
				if (performUpdate)
					updated = inst.InitializeUpdate();
				// On a successful apply the data's flags are reset and the data is refreshed from
				// the object, so it reflects what the object accepted.
				if (inst.ApplyDataToObject(dialogData, (CyDialogChangeEventArgs)null))
				{
					dialogData.Changing = false;
					dialogData.Changed = false;
					dialogData.UpdateDialogData(inst);
				}
				if (performUpdate)
					inst.FinalizeUpdate(updated);
			}
		}

		/// <summary>
		/// Split form of the bracket for callers that apply several pages: returns true when there
		/// is no object, otherwise InitializeUpdate's result, which is meant for
		/// EndApplyDataToObject.
		/// </summary>
		internal bool BeginApplyDataToObject()
		{
			ICyDialogObject inst = this.instance ?? dialogData.Parent as ICyDialogObject;
			return inst == null || inst.InitializeUpdate();
		}

		internal void EndApplyDataToObject(bool updated)
		{
			ICyDialogObject inst = this.instance ?? dialogData.Parent as ICyDialogObject;
			if (inst != null)
			{
				inst.FinalizeUpdate(updated);
			}
		}

		internal void SaveDefaults(CyDialogDefaultsEventArgs e)
		{
			// Only data that provides defaults is saved. The category is looked up by the data's
			// dialog category name before WriteDefaults, and OnWrittenDefaults runs after.
			ICyDialogDefaultsProvider defaultsProvider = dialogData as ICyDialogDefaultsProvider;
			if (defaultsProvider != null)
			{
				string catName = dialogData.GetCategoryName(CyConfigCategoryType.Dialog);
				e.ConfigCategory = GlobalConfig.Categories[catName, true];
				defaultsProvider.WriteDefaults(e);
				dialogData.OnWrittenDefaults(e);
			}
		}

		internal void FillPropertyGrid(PropertyGrid propertyGrid)
		{
			ICyDialogOptionsProvider optionsProvider = dialogData as ICyDialogOptionsProvider;
			if (optionsProvider != null)
			{
				// A null grid throws only when the data supplies options; otherwise the call does
				// nothing.
				if (propertyGrid == null)
				{
					throw new BaseArgumentNullException("propertyGrid");
				}
				propertyGrid.SelectedObject = optionsProvider.Options;
			}
		}

		internal void SetReferenceToPreview3DWindow(Preview.TorvolioPreview preview3DWindow)
		{
			ICyDialogPreviewProvider previewProvider = dialogData as ICyDialogPreviewProvider;
			if (previewProvider != null)
			{
				previewProvider.Preview3D = preview3DWindow;
			}
		}

		internal void CreateObjectForPreviewWindow()
		{
			// The preview object is created first. If a 3D window is set, its parent form is told
			// the provider when that form is a PreviewToolWindow; the cast to ContainerControl
			// throws for any other window type.
			ICyDialogPreviewProvider previewProvider = dialogData as ICyDialogPreviewProvider;
			if (previewProvider != null)
			{
				previewProvider.CreatePreviewObject();
				if (previewProvider.Preview3D != null)
				{
					PreviewToolWindow form = ((System.Windows.Forms.ContainerControl)previewProvider.Preview3D).ParentForm as PreviewToolWindow;
					if (form != null)
					{
						form.PreviewProvider = previewProvider;
					}
				}
			}
		}

		/// <summary>
		/// The three preset calls do nothing unless the data implements ICyDialogPresetProvider.
		/// </summary>
		internal void InitializePresetData()
		{
			ICyDialogPresetProvider presetProvider = dialogData as ICyDialogPresetProvider;
			if (presetProvider != null)
			{
				presetProvider.InitPresetData();
			}
		}

		internal void LoadPresetData()
		{
			ICyDialogPresetProvider presetProvider = dialogData as ICyDialogPresetProvider;
			if (presetProvider != null)
			{
				presetProvider.LoadPresetData();
			}
		}

		internal void SavePresetData()
		{
			ICyDialogPresetProvider presetProvider = dialogData as ICyDialogPresetProvider;
			if (presetProvider != null)
			{
				presetProvider.SavePresetData();
			}
		}

		/// <summary>
		/// Overridden by pages: true is passed from OnDialogPageChanged to take the controls'
		/// values into the data, and false from OnUpdateDialog when the data raises UpdateDialog.
		/// The base returns NoOperation, which makes OnDialogPageChanged do nothing.
		/// </summary>
		protected virtual UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			return UpdateDialogDataResult.NoOperation;
		}

		protected virtual void OnUpdateDialog(object sender, CyUpdateDialogEventArgs e)
		{
			UpdateDialogData(false);
		}

		protected virtual void OnUpdateDialogUI(object sender, CyUpdateDialogEventArgs e)
		{
			// Asks the owning dialog to refresh its UI controls; does nothing while the page is
			// not in a container with a parent dialog.
			if (this.PageContainer != null && this.PageContainer.ParentPageDialog != null)
			{
				PageContainer.ParentPageDialog.UpdateUIControls();
			}
		}
	}

	/// <summary>
	/// The callback-class containing useful information the pages getters of the dialog uses. 
	/// Note that they are also used at the page-event "InitDialogPage" to initialize the pages.
	/// </summary>
	public class CyDialogPageArgs
	{
		private CyPageDialog pageDialog;
		private CyPageNode parentPageNode;
		/// <summary>
		/// Defaults to false in the shorter constructors.
		/// </summary>
		private bool deepCopyDataObjects;

		public CyDialogPageArgs(CyPageDialog pageDialog)
		{
			this.pageDialog = pageDialog;
			this.parentPageNode = null;
			this.deepCopyDataObjects = false;
		}

		public CyDialogPageArgs(CyPageDialog pageDialog, CyPageNode parentPageNode)
		{
			this.pageDialog = pageDialog;
			this.parentPageNode = parentPageNode;
			this.deepCopyDataObjects = false;
		}

		public CyDialogPageArgs(CyPageDialog pageDialog, CyPageNode parentPageNode, bool deepCopyDataObjects)
		{
			this.pageDialog = pageDialog;
			this.parentPageNode = parentPageNode;
			this.deepCopyDataObjects = deepCopyDataObjects;
		}

		public CyPageDialog PageDialog
		{
			get { return pageDialog; }
		}

		/// <summary>
		/// Null when no dialog was given.
		/// </summary>
		public CyDialogPageContainer PageContainer
		{
			get
			{
				if (pageDialog != null)
				{
					return pageDialog.PageContainer;
				}
				else
				{
					return null;
				}
			}
		}

		public CyPageNode ParentPageNode
		{
			get { return parentPageNode; }
		}

		public bool DeepCopyDataObjects
		{
			get { return deepCopyDataObjects; }
		}

		/// <summary>
		/// Adds under the parent node when one was given, otherwise at the container's top level;
		/// with neither a parent node nor a dialog, PageContainer is null and this throws.
		/// </summary>
		public void AddDialogPage(CyDialogPage page)
		{
			if (parentPageNode != null)
			{
				parentPageNode.PageNodes.Add(page);
			}
			else
			{
				this.PageContainer.PageNodes.Add(page);
			}
		}
	}
}
