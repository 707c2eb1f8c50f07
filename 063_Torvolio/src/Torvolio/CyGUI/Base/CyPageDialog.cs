using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.Preview;

namespace Torvolio.CyGUI.Base {
	/// <summary>
	/// CyPageDialog is the standard dialog class for usage in the TORVOLIO application.
	/// </summary>
	/// <remarks>
	/// This dialog uses the IE/Explorer Options-like look and offers several buttons
	/// next to the page explorer window. This includes Help, Apply, Defaults, etc.
	/// </remarks>
	public class CyPageDialog: CyBaseDialog {          
		/// <summary>
		/// Constructor
		/// </summary>
		/// <remarks>
		/// Constructs the object with the default flags.
		/// </remarks>
		public CyPageDialog(): this(DialogCreateFlags.None) {}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="createFlags">Create flags.</param>
		public CyPageDialog(DialogCreateFlags createFlags): base(createFlags) {
			InitializeComponent();
			
			// Button.Click events........
			if(btnApply != null) btnApply.Click += new System.EventHandler(this.btnApply_Click);
			if(btnDefault != null) btnDefault.Click += new System.EventHandler(this.btnDefaults_Click);
			if(btnOptions != null) btnOptions.Click += new System.EventHandler(this.btnOptions_Click);
			if(btnPreview3D != null) btnPreview3D.Click += new System.EventHandler(this.btnPreview3D_Click);
			if(btnPresetNew != null) btnPresetNew.Click += new System.EventHandler(this.btnPresetNew_Click);
			if(btnPresetOpen != null) btnPresetOpen.Click += new System.EventHandler(this.btnPresetOpen_Click);
			if(btnPresetSave != null) btnPresetSave.Click += new System.EventHandler(this.btnPresetSave_Click);
			if(btnHtmlHelp != null) btnHtmlHelp.Click += new System.EventHandler(this.btnHtmlHelp_Click);
			// Detached again in Dispose.
			FinishingDialog += new CyFinishDialogEventHandler(this.OnFinishingDialog);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing) {
			// Handlers are detached only when disposing. Removing a new delegate works because
			// delegates with the same target and method compare equal.
			if(disposing) {
				if(components != null) {
					components.Dispose();
				}
				// Release event handlers...................
				if(btnApply != null) btnApply.Click -= new System.EventHandler(this.btnApply_Click);
				if(btnDefault != null) btnDefault.Click -= new System.EventHandler(this.btnDefaults_Click);
				if(btnOptions != null) btnOptions.Click -= new System.EventHandler(this.btnOptions_Click);
				if(btnPreview3D != null) btnPreview3D.Click -= new System.EventHandler(this.btnPreview3D_Click);
				if(btnPresetNew != null) btnPresetNew.Click -= new System.EventHandler(this.btnPresetNew_Click);
				if(btnPresetOpen != null) btnPresetOpen.Click -= new System.EventHandler(this.btnPresetOpen_Click);
				if(btnPresetSave != null) btnPresetSave.Click -= new System.EventHandler(this.btnPresetSave_Click);
				if(btnHtmlHelp != null) btnHtmlHelp.Click -= new System.EventHandler(this.btnHtmlHelp_Click);
				FinishingDialog -= new CyFinishDialogEventHandler(this.OnFinishingDialog);
			}
			base.Dispose(disposing);
		}
		
		/// <summary>
		/// Shows a modal dialog.
		/// </summary>
		public new DialogResult ShowDialog() {
			// The cast selects the ICyDialogObject overload; a bare null would be ambiguous
			// between the overloads.
			return this.ShowDialog(null, (ICyDialogObject)null, 0);
		}

		/// <summary>
		/// Shows a modal dialog.
		/// </summary>
		/// <param name="owner">Any object that implements IWin32Window that constitutes the top-level window to display the dialog for.</param>
		public new DialogResult ShowDialog(IWin32Window owner) {
			return this.ShowDialog(owner, (ICyDialogObject)null, 0);
		}
		
		/// <summary>
		/// Shows a modal dialog. Working on the passed object.
		/// </summary>
		/// <param name="dataObject">The object to work on.</param>
		public DialogResult ShowDialog(CyDialogData dataObject) {
			return this.ShowDialog(null, dataObject, 0);
		}

		/// <summary>
		/// Shows a modal dialog. Working on the passed object.
		/// </summary>
		/// <param name="owner">Any object that implements IWin32Window that constitutes the top-level window to display the dialog for.</param>
		/// <param name="dataObject">The object to work on.</param>
		public DialogResult ShowDialog(IWin32Window owner, CyDialogData dataObject) {
			// With -1 an existing page selection is kept and page 0 is used only when nothing is
			// selected. The overloads without an owner pass 0 and always select the first page.
			return this.ShowDialog(owner, dataObject, -1);
		}

		/// <summary>
		/// Shows a modal dialog. Working on the passed object.
		/// </summary>
		/// <param name="owner">Any object that implements IWin32Window that constitutes the top-level window to display the dialog for.</param>
		/// <param name="dataObject">The object to work on.</param>
		/// <param name="preselectPageNode">The root page node which is to be preselected.</param>
		public DialogResult ShowDialog(IWin32Window owner, CyDialogData dataObject, int preselectPageNode) {
			// dataObject must not be null. The dialog edits a clone, and the caller's object is
			// changed only by CopyValuesFrom after OK, so Cancel leaves it untouched.
			CyDialogData cloningDataObject = (CyDialogData)dataObject.Clone();

			// Try to localize the title of the dialog box..
			this.Text = cloningDataObject.DialogTitle;

			// Set dialog title, if possible! This is done the last, because project and object title must be set before the hirarchical dialog title is set.
			if(CustomizedDialogTitle != null) this.Text = CustomizedDialogTitle;

			// Initialize Dialog.........................
			ICyDialogPageProvider pageProviderDataObject = cloningDataObject as ICyDialogPageProvider;
			if(pageProviderDataObject != null)
				pageProviderDataObject.AddDialogPages(new CyDialogPageArgs(this, null, true));
			// Pages must have been added by AddDialogPages. With none, the dialog reports an error
			// and returns Abort before any handler is attached.
			if(PageContainer.PageNodes.Count == 0) {
				MessageBox.Show(owner, ResourceHelper.GetString("msgAbortBasePropertiesDialogPagesMissing"), ResourceHelper.GetString("msgAbortBaseObjectDialogTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return DialogResult.Abort;
			}
			// Wrapping the single clone in a list gives pages the same DialogDataObjects shape as
			// in the multi-object overloads.
			ArrayList dialogData = new ArrayList(1);
			dialogData.Add(cloningDataObject);
			cloningDataObject.DialogDataObjects = dialogData;

			// Remember the initialize event arguments.
			this.initDialogArgs = new CyInitDialogEventArgs(cloningDataObject);
			this.OnInitDialog(this.initDialogArgs);

			// Tell all player pages to init....
			foreach(CyPageNode pageNode in PageContainer.PageNodes)
				InitializeAllPageNodes(pageNode, this.initDialogArgs);

			// Attached after the pages are initialized, so a page can insert or remove pages only
			// while the dialog is shown.
			this.AddDialogRequestEventHandler(this.initDialogArgs);

			// Remember the finish event arguments.
			this.finishDialogArgs = new CyFinishDialogEventArgs(cloningDataObject, DialogResult.Cancel);

			// Select Page if requested...................
			if(preselectPageNode >= 0 && preselectPageNode < PageContainer.PageNodes.Count)
				PageContainer.SelectedPageNode = PageContainer.PageNodes[preselectPageNode];
			// If no page is selected yet, select the first one! Otherwise, don't change the user's selection!
			else if(PageContainer.SelectedPageNode == null)
				PageContainer.SelectedPageNode = PageContainer.PageNodes[0];

			// Show dialog box...........................
			DialogResult dlgResult = base.ShowDialog(owner);
			// Cleared as soon as the modal loop returns, before values are copied back.
			cloningDataObject.DialogDataObjects = null;

			// Apply values on parent's data, if dialog result is OK!
			if(dlgResult == DialogResult.OK) {
				// Apply data on parent object....................
				dataObject.CopyValuesFrom(cloningDataObject);
				// Update the dialog data, after data object was modified by "PrepareDialog()"...............
				// To show changes immediately after return from this routine (before the pages are fluched!).
				dataObject.UpdateDialogData();
			}

			// Tell all player pages to fluch dialog........
			this.OnFinishedDialog();

			// Pages are finalized after the values have been copied back, and the clone is
			// disposed only after that, since pages may still read it.
			foreach(CyPageNode pageNode in PageContainer.PageNodes)
				FinishingAllPageNodes(pageNode, this.finishDialogArgs);

			this.RemoveDialogRequestEventHandler(this.finishDialogArgs);

			cloningDataObject.Dispose();
			return dlgResult;
		}

		/// <summary>
		/// Shows a modal dialog. Working on the passed list of objects.
		/// </summary>
		/// <param name="dataObjects">A list of all objects to work on.</param>
		public DialogResult ShowDialog(IList dataObjects) {
			return this.ShowDialog((IWin32Window)null, dataObjects);
		}

		/// <summary>
		/// Shows a modal dialog. Working on the passed list of objects.
		/// </summary>
		/// <param name="owner">Any object that implements IWin32Window that constitutes the top-level window to display the dialog for.</param>
		/// <param name="dataObjects">A list of all objects to work on.</param>
		public DialogResult ShowDialog(IWin32Window owner, IList dataObjects) {
			// Maybe there is only one passed object?
			if(dataObjects.Count == 1)
				return this.ShowDialog(owner, dataObjects[0] as CyDialogData);

			// dataObjects must hold at least one element, and each element must be a CyDialogData,
			// because foreach casts every element.
			ArrayList cloningDataObjects = new ArrayList(dataObjects.Count);
			foreach(CyDialogData cloningDataObject in dataObjects)
				cloningDataObjects.Add(cloningDataObject.Clone());

			// Try to localize the title of the dialog box..
			if(cloningDataObjects[0] is ICyDialogService)
				this.Text = (cloningDataObjects[0] as ICyDialogService).DialogTitle;

			// Set dialog title, if possible! This is done the last, because project and object title must be set before the hirarchical dialog title is set.
			if(CustomizedDialogTitle != null) this.Text = CustomizedDialogTitle;

			// Initialize Dialog.........................
			foreach(CyDialogData cloningDataObject in cloningDataObjects) {
				ICyDialogPageProvider pageProviderDataObject = cloningDataObject as ICyDialogPageProvider;
				if(pageProviderDataObject != null)
					pageProviderDataObject.AddDialogPages(new CyDialogPageArgs(this, null, true));
			}
			if(PageContainer.PageNodes.Count == 0) {
				MessageBox.Show(owner, ResourceHelper.GetString("msgAbortBasePropertiesDialogPagesMissing"), ResourceHelper.GetString("msgAbortBaseObjectDialogTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return DialogResult.Abort;
			}
			// Provide all dialog objects!...................
			foreach(CyDialogData cloningDataObject in cloningDataObjects)
				cloningDataObject.DialogDataObjects = cloningDataObjects;

			// Remember the initialize event arguments.
			this.initDialogArgs = new CyInitDialogEventArgs(cloningDataObjects);
			this.OnInitDialog(this.initDialogArgs);

			// Tell all player pages to init....
			foreach(CyPageNode pageNode in PageContainer.PageNodes)
				InitializeAllPageNodes(pageNode, this.initDialogArgs);

			this.AddDialogRequestEventHandler(this.initDialogArgs);

			// Remember the finish event arguments.
			this.finishDialogArgs = new CyFinishDialogEventArgs(cloningDataObjects, DialogResult.Cancel);

			// Page 0 at the moment always has to be selected, when multiple objects are selected!
			PageContainer.SelectedPageNode = PageContainer.PageNodes[0];

			// Show dialog box...........................
			DialogResult dlgResult = base.ShowDialog(owner);
			foreach(CyDialogData cloningDataObject in cloningDataObjects)
				cloningDataObject.DialogDataObjects = null;

			// Apply values on parent's data, if dialog result is OK!
			if(dlgResult == DialogResult.OK) {
				// Apply data on parent object....................
				for(int i = 0; i < dataObjects.Count; i++) {
					// The clone at index i was made from dataObjects[i], so values go back to the
					// object they came from.
					CyDialogData dataObject = dataObjects[i] as CyDialogData;
					if(dataObject != null) {
						// Apply data on parent object....................
						dataObject.CopyValuesFrom(cloningDataObjects[i] as CyDialogData);
						// Update the dialog data, after data object was modified by "PrepareDialog()"...............
						// To show changes immediately after return from this routine (before the pages are fluched!).
						dataObject.UpdateDialogData();
					}
				}
			}

			// Tell all player pages to fluch dialog........
			this.OnFinishedDialog();

			foreach(CyPageNode pageNode in PageContainer.PageNodes)
				FinishingAllPageNodes(pageNode, this.finishDialogArgs);

			this.RemoveDialogRequestEventHandler(this.finishDialogArgs);

			foreach(CyDialogData cloningDataObject in cloningDataObjects)
				// Dispose all copied data objects!
				if(cloningDataObject != null)
					cloningDataObject.Dispose();
			return dlgResult;
		}

		/// <summary>
		/// Shows a modal dialog.
		/// </summary>
		/// <param name="dialogObject">The object to work on.</param>
		public DialogResult ShowDialog(ICyDialogObject dialogObject) {
			return this.ShowDialog(null, dialogObject, 0);
		}

		/// <summary>
		/// Shows a modal dialog.
		/// </summary>
		/// <param name="owner">Any object that implements IWin32Window that constitutes the top-level window to display the dialog for.</param>
		/// <param name="dialogObject">The object to work on.</param>
		public DialogResult ShowDialog(IWin32Window owner, ICyDialogObject dialogObject) {
			return this.ShowDialog(owner, dialogObject, -1);
		}

		/// <summary>
		/// Shows a modal dialog. Working on the passed object.
		/// </summary>
		/// <param name="owner">Any object that implements IWin32Window that constitutes the top-level window to display the dialog for.</param>
		/// <param name="dialogObject">The object to work on.</param>
		/// <param name="preselectPageNode">The root page node which is to be preselected.</param>
		public DialogResult ShowDialog(IWin32Window owner, ICyDialogObject dialogObject, int preselectPageNode) {
			// Try to localize the title of the dialog box..
			if(dialogObject != null) this.Text = dialogObject.DialogTitle;

			// Set dialog title, if possible! This is done the last, because project and object title must be set before the hirarchical dialog title is set.
			if(CustomizedDialogTitle != null) this.Text = CustomizedDialogTitle;

			// Initialize Dialog.........................
			IList dialogData;
			// No data object provided!
			if(dialogObject != null) dialogData = dialogObject.PreparePageDialog(new CyDialogPageArgs(this, null, true));
			else throw new BaseArgumentException("No dialog object provided!", "dialogObject");
			// Cancel operation, if no data object was created..................
			if(dialogData == null || dialogData.Count == 0) {
				MessageBox.Show(owner, ResourceHelper.GetString("msgAbortBaseObjectPropertiesMissing"), ResourceHelper.GetString("msgAbortBaseObjectDialogTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return DialogResult.Abort;
			}
			if(PageContainer.PageNodes.Count == 0) {
				MessageBox.Show(owner, ResourceHelper.GetString("msgAbortBaseObjectDialogPagesMissing"), ResourceHelper.GetString("msgAbortBaseObjectDialogTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return DialogResult.Abort;
			}
			// Provide all dialog objects!...................
			foreach(CyDialogData data in dialogData)
				data.DialogDataObjects = dialogData;

			// Remember the initialize event arguments.
			this.initDialogArgs = new CyInitDialogEventArgs(dialogData);
			this.OnInitDialog(this.initDialogArgs);

			// Tell all player pages to init....
			foreach(CyPageNode pageNode in PageContainer.PageNodes)
				InitializeAllPageNodes(pageNode, this.initDialogArgs);

			this.AddDialogRequestEventHandler(this.initDialogArgs);

			// Remember the finish event arguments.
			this.finishDialogArgs = new CyFinishDialogEventArgs(dialogData, DialogResult.Cancel);

			// Select Page if requested...................
			if(preselectPageNode >= 0 && preselectPageNode < PageContainer.PageNodes.Count)
				PageContainer.SelectedPageNode = PageContainer.PageNodes[preselectPageNode];
			// If no page is selected yet, select the first one! Otherwise, don't change the user's selection!
			else if(PageContainer.SelectedPageNode == null)
				PageContainer.SelectedPageNode = PageContainer.PageNodes[0];

			// Show dialog box...........................
			DialogResult dlgResult = DialogResult.Cancel;
			try {
				// On OK, InitializeUpdate and FinalizeUpdate wrap the apply step, and the flag
				// returned by the first call is handed back to the second unchanged.
				dlgResult = base.ShowDialog(owner);

				// Release all provided dialog objects!
				foreach(CyDialogData data in dialogData)
					data.DialogDataObjects = null;

				// Apply values on parent's data, if dialog result is OK!
				if(dlgResult == DialogResult.OK) {
					// Initialize updating the dialog object..........
					bool updateSuspended = dialogObject.InitializeUpdate();
					// Apply data on parent object....................
					if(dialogObject.ApplyDataToObject(dialogData, null))
						// Update the dialog data, after data object was modified by "PrepareDialog()"...............
						// To show changes immediately after return from this routine (before the pages are fluched!).
						foreach(CyDialogData data in dialogData)
							data.UpdateDialogData(dialogObject);
					// Finalize updating the dialog object..........
					dialogObject.FinalizeUpdate(updateSuspended);
				}
			} finally {
				// Tell all player pages to fluch dialog........
				this.OnFinishedDialog();

				foreach(CyPageNode pageNode in PageContainer.PageNodes)
					FinishingAllPageNodes(pageNode, this.finishDialogArgs);

				this.RemoveDialogRequestEventHandler(this.finishDialogArgs);

				foreach(CyDialogData data in dialogData)
					// Dispose all copied data objects!
					if(data != null)
						data.Dispose();
			}
			return dlgResult;
		}

		/// <summary>
		/// Shows a modal dialog.
		/// </summary>
		/// <param name="dialogObject">The object to work on.</param>
		/// <param name="objectList">A list of all objects to work on.</param>
		public DialogResult ShowDialog(ICyDialogObject dialogObject, IList objectList) {
			return this.ShowDialog(null, dialogObject, objectList);
		}

		/// <summary>
		/// Shows a modal dialog.
		/// </summary>
		/// <param name="owner">Any object that implements IWin32Window that constitutes the top-level window to display the dialog for.</param>
		/// <param name="dialogObject">The object to work on.</param>
		/// <param name="objectList">A list of all objects to work on.</param>
		public DialogResult ShowDialog(IWin32Window owner, ICyDialogObject dialogObject, IList objectList) {
			// Fellow objects HAVE to have a parent!
			if(objectList is CyDialogFellowObjectList) {
				// A fellow list needs a parent dialog object, while a list of independent objects
				// must come without one. Any other combination throws.
				if(dialogObject == null)
					throw new BaseArgumentException("Providing a list of fellow objects but no dialog object!", "dialogObject");
			// Independent dialog objects have no parent!
			} else {
				if(dialogObject != null)
					throw new BaseArgumentException("Providing a list of independent objects and a dialog object!", "dialogObject");
			}

			// Maybe there is only one passed dialog object?
			if(dialogObject != null && objectList.Count == 0)
				return this.ShowDialog(owner, dialogObject);

			// Try to localize the title of the dialog box..
			if(dialogObject != null)
				this.Text = dialogObject.DialogTitle;
			else {
				// With no dialog object, objectList must not be empty; its first element supplies
				// the title when it offers one.
				ICyDialogService dlgService = objectList[0] as ICyDialogService;
				if(dlgService != null)
					this.Text = dlgService.DialogTitle;
			}

			// Set dialog title, if possible! This is done the last, because project and object title must be set before the hirarchical dialog title is set.
			if(CustomizedDialogTitle != null) this.Text = CustomizedDialogTitle;

			IList dialogData = null;
			// Holds one entry per element of objectList, in the same order: the data list returned
			// by that fellow's AddDialogPages, or null when the element is not an ICyDialogObject.
			// Later steps look entries up by index, so this pairing must not change.
			ArrayList fellowDialogData = new ArrayList(objectList.Count);

			// Initialize parent's dialog data.............................
			// Allow using a list of host objects. Then the first object has to be null.!
			if(dialogObject != null) {
				// The parent's pages are added first, so page 0 belongs to the parent when there
				// is one and to the first fellow otherwise.
				dialogData = dialogObject.PreparePageDialog(new CyDialogPageArgs(this, null, true));
				// Cancel operation, if no data object was created..................
				if(dialogData == null || dialogData.Count == 0) {
					MessageBox.Show(owner, ResourceHelper.GetString("msgAbortBaseObjectPropertiesMissing"), ResourceHelper.GetString("msgAbortBaseObjectDialogTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					return DialogResult.Abort;
				}
			}

			// Add Pages from fellow objects................
			foreach(object dlgObject in objectList) {
				ICyDialogObject dialogFellowObject = dlgObject as ICyDialogObject;
				if(dialogFellowObject != null) {
					// Add page for fellow object
					CyPageNode parentPageNode = new CyPageNode(typeof(DefaultDialogObjectPage), null);
					parentPageNode.Text = dialogFellowObject.DialogTitle;
					PageContainer.PageNodes.Add(parentPageNode);
					fellowDialogData.Add(dialogFellowObject.AddDialogPages(new CyDialogPageArgs(this, parentPageNode, true)));
				} else fellowDialogData.Add(null);
			}

			// Cancel operation, if no data object was created..................
			if(PageContainer.PageNodes.Count == 0) {
				MessageBox.Show(owner, ResourceHelper.GetString("msgAbortBaseObjectsDialogPagesMissing"), ResourceHelper.GetString("msgAbortBaseObjectDialogTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return DialogResult.Abort;
			}
			// Provide all dialog objects!...................
			if(dialogData != null)
				foreach(CyDialogData data in dialogData)
					if(data != null)
						data.DialogDataObjects = dialogData;
			// Each fellow's data objects see only their own list, not the parent's list or another
			// fellow's list.
			foreach(IList fellowData in fellowDialogData)
				if(fellowData != null)
					foreach(CyDialogData data in fellowData)
						if(data != null)
							data.DialogDataObjects = fellowData;

			// Remember the initialize event arguments.
			this.initDialogArgs = new CyInitDialogEventArgs(dialogData, fellowDialogData);
			this.OnInitDialog(this.initDialogArgs);

			// Tell all player pages to init....
			foreach(CyPageNode pageNode in PageContainer.PageNodes)
				InitializeAllPageNodes(pageNode, this.initDialogArgs);

			this.AddDialogRequestEventHandler(this.initDialogArgs);

			// Remember the finish event arguments.
			this.finishDialogArgs = new CyFinishDialogEventArgs(dialogData, fellowDialogData, DialogResult.Cancel);

			// Select Page 0 for the dialog object or for the first fellow object. Because page 0 always is the single or first fellow object!
			PageContainer.SelectedPageNode = PageContainer.PageNodes[0];

			// Show dialog box...........................
			DialogResult dlgResult = base.ShowDialog(owner);

			// Release all provided dialog objects!
			if(dialogData != null)
				foreach(CyDialogData data in dialogData)
					if(data != null)
						// Release all previously provided dialog objects!
						data.DialogDataObjects = null;
			foreach(IList fellowData in fellowDialogData)
				if(fellowData != null)
					foreach(CyDialogData data in fellowData)
						if(data != null)
							// Release all previously provided dialog objects!
							data.DialogDataObjects = null;

			// Apply values on parent's data, if dialog result is OK!
			if(dlgResult == DialogResult.OK) {
				// Apply data on parent object....................
				// Apply data on fellow objects...................
				if(dialogObject != null && objectList.Count > 0) {
					// Prepare arrays
					ICyDialogObject[] dialogObjects = new ICyDialogObject[objectList.Count+1];
					// The parent always sits at index 0 and the fellow for objectList[i] at index
					// i+1, so with two fellows both arrays have length 3, and updateSuspended[k]
					// belongs to dialogObjects[k].
					dialogObjects[0] = dialogObject;
					for(int i = 0; i < objectList.Count; i++)
						dialogObjects[i+1] = objectList[i] as ICyDialogObject;
					bool[] updateSuspended = new bool[objectList.Count+1];

					// Initialize updating the dialog object..........
					for(int i = 0; i < dialogObjects.Length; i++)
						if(dialogObjects[i] != null) {
							updateSuspended[i] = dialogObjects[i].InitializeUpdate();
							// Apply data on parent object....................
							IList dataList = i == 0 ? dialogData : fellowDialogData[i - 1] as IList;
							// A fellow that is not an ICyDialogObject has a null entry, so the
							// list is checked before it is walked.
							if(dialogObjects[i].ApplyDataToObject(dataList, null) && dataList != null) {
								// Update the dialog data, after data object was modified by "PrepareDialog()"...............
								// To show changes immediately after return from this routine (before the pages are fluched!).
								foreach(CyDialogData data in dataList)
									data.UpdateDialogData(dialogObjects[i]);
							}
						}
					// Finalize updating the dialog object..........
					for(int i = dialogObjects.Length - 1; i >= 0; i--)
						if(dialogObjects[i] != null)
							dialogObjects[i].FinalizeUpdate(updateSuspended[i]);
				// Apply data on dialog and fellow objects...................
				} else {
					// Apply data on parent object....................
					if(dialogObject != null) {
						// Initialize updating the dialog object..........
						bool updateSuspended = dialogObject.InitializeUpdate();
						if(dialogObject.ApplyDataToObject(dialogData, null))
							// Update the dialog data, after data object was modified by "PrepareDialog()"...............
							// To show changes immediately after return from this routine (before the pages are fluched!).
							foreach(CyDialogData data in dialogData)
								data.UpdateDialogData(dialogObject);
						// Finalize updating the dialog object..........
						dialogObject.FinalizeUpdate(updateSuspended);
					}

					// Apply data on fellow objects...................
					for(int i = 0; i < objectList.Count; i++) {
						// Independent objects are wrapped one at a time; each InitializeUpdate is
						// matched by its own FinalizeUpdate.
						ICyDialogObject dialogFellowObject = objectList[i] as ICyDialogObject;
						if(dialogFellowObject != null) {
							// Initialize updating the fellow dialog object..........
							bool updateSuspended = dialogFellowObject.InitializeUpdate();
							if(dialogFellowObject.ApplyDataToObject(fellowDialogData[i] as IList, null)) {
								// Update the dialog data, after data object was modified by "PrepareDialog()"...............
								// To show changes immediately after return from this routine (before the pages are fluched!).
								IList dataList = fellowDialogData[i] as IList;
								if(dataList != null)
									foreach(CyDialogData data in dataList)
										data.UpdateDialogData(dialogFellowObject);
							}
							// Finalize updating the dialog object..........
							dialogFellowObject.FinalizeUpdate(updateSuspended);
						}
					}
				}
			}

			// Tell all player pages to fluch dialog........
			this.OnFinishedDialog();

			foreach(CyPageNode pageNode in PageContainer.PageNodes)
				FinishingAllPageNodes(pageNode, this.finishDialogArgs);

			this.RemoveDialogRequestEventHandler(this.finishDialogArgs);

			if(dialogData != null) {
				foreach(CyDialogData data in dialogData)
					// Dispose all copied data objects!
					if(data != null)
						data.Dispose();
			}
			foreach(IList fellowData in fellowDialogData)
				if(fellowData != null)
					foreach(CyDialogData data in fellowData)
						// Dispose all copied fellow data objects!
						if(data != null)
							data.Dispose();
			return dlgResult;
		}

		/// <summary>
		/// Gets/Sets the page container associated with this dialog..
		/// </summary>
		public virtual CyDialogPageContainer PageContainer {
			// Returns null here. Every ShowDialog overload and button handler reads PageNodes from
			// it, so a derived dialog has to override it.
			get { return null; }
		}

		/// <summary>
		/// Gets/Sets the event handling type for the data changed event.
		/// </summary>
		public PageEventHandlingType DataEventHandling {
			get { return this.dataEventHandling; }
			set { this.dataEventHandling = value; }
		}

		/// <summary>
		/// Gets/Sets the event handling type for the defaults changed event.
		/// </summary>
		public PageEventHandlingType DefaultsEventHandling {
			get { return this.defaultsEventHandling; }
			set { this.defaultsEventHandling = value; }
		}

		/// <summary>
		/// Gets/Sets the event handling type for the presets changed event.
		/// </summary>
		public PageEventHandlingType PresetEventHandling {
			get { return this.presetEventHandling; }
			set { this.presetEventHandling = value; }
		}

		/// <summary>
		/// Gets/Sets the event handling type for the preview changed event.
		/// </summary>
		public PageEventHandlingType PreviewEventHandling {
			get { return this.previewEventHandling; }
			set { this.previewEventHandling = value; }
		}

		#region Methods of Interfaces, Overrides, Virtuals, etc
		internal virtual void OnPageSelectionChanged(CyDialogPage curPage, CyDialogPageContainer pageContainer, CyPageSelectionEventArgs e) {
			// This is a short cut for the preview dialog window
			if(this.previewWindow != null) {
				// Shortcut for an open preview window. If the newly selected page's data offers
				// neither a provider nor an updater, the window closes.
				CyDialogData dlgData = TryFindUpdateDataObject(curPage.PageNode, this.previewEventHandling);
				if(dlgData == null || (!(dlgData is ICyDialogPreviewProvider) && !(dlgData is ICyDialogPreviewUpdater)))
					this.previewWindow.Close();
				else {
					ICyDialogPreviewProvider previewProvider = null;
					if(dlgData is ICyDialogPreviewProvider)
						previewProvider = dlgData as ICyDialogPreviewProvider;
					else if(dlgData is ICyDialogPreviewUpdater)
						previewProvider = (dlgData as ICyDialogPreviewUpdater).PreviewProvider;
					// Don't assign the same previewProvider twice in a row!
					if(previewProvider != null && previewProvider != this.previewWindow.DialogPreviewProvider)
						FillInPreview(previewProvider);
				}
			}
		}

		internal override void OnUpdateUI(CyDialogUpdateEventArgs e) {
			// Nothing is relayouted while the dialog is hidden.
			if(!this.Visible) return;

			// The preset mode decides the options, preset and help buttons; the defaults and
			// preview buttons use their own modes below.
			CyDialogData dlgData = TryFindUpdateDataObject(e.SelectedPageNode, this.presetEventHandling);
			// The options button also shows when the dialog itself implements
			// ICyDialogOptionsProvider, even if the page data does not.
			if(btnOptions != null) btnOptions.Visible = (dlgData != null && dlgData is ICyDialogOptionsProvider) || (this is ICyDialogOptionsProvider);
			if(btnPresetNew != null) btnPresetNew.Visible = (dlgData != null && dlgData is ICyDialogPresetProvider);
			if(btnPresetOpen != null) btnPresetOpen.Visible = (dlgData != null && dlgData is ICyDialogPresetProvider);
			if(btnPresetSave != null) btnPresetSave.Visible = (dlgData != null && dlgData is ICyDialogPresetProvider);
			if(btnHtmlHelp != null) btnHtmlHelp.Visible = (dlgData != null && dlgData is ICyDialogHtmlHelpProvider);

			dlgData = TryFindUpdateDataObject(e.SelectedPageNode, this.defaultsEventHandling);
			if(btnDefault != null) btnDefault.Visible = (dlgData != null && dlgData is ICyDialogDefaultsProvider);

			dlgData = TryFindUpdateDataObject(e.SelectedPageNode, this.previewEventHandling);
			if(btnPreview3D != null) btnPreview3D.Visible = (dlgData != null && dlgData is ICyDialogPreviewProvider);

			// Runs after all visibility changes, so the layout reflects the buttons that are
			// actually shown.
			RelocateDynamicButtons();

			if(SystemConfig.IsDwmCompositionEnabled)
				this.Refresh();
		}

		internal override void OnStateRefresh() {
			// Change state of "Apply" button
			if(btnApply != null) {
				// The Apply button is enabled only while some page in the tree holds changed data.
				if(HasUnappliedData(this.PageContainer.PageNodes))
					btnApply.Enabled = true;
				else btnApply.Enabled = false;
			}
		}

		internal override void OnFirstActivated() {
			CyPageNode curPageNode = this.PageContainer.SelectedPageNode;
			if(curPageNode != null) {
				CyDialogPage curPage = curPageNode.DialogPage;
			}
		}
		#endregion

		#region Recursive event handling methods
		private static void Apply(CyPageNode startNode, object data) {
			// Only nodes whose DataObject.Parent is the given object are handled, but the whole
			// subtree is still walked. Every node must have a non-null DataObject.
			if(data == startNode.DataObject.Parent) startNode.DialogPage.OnApplyData(false);
			foreach(CyPageNode pageNode in startNode.PageNodes)
				Apply(pageNode, data);
		}
		private static void Apply(CyPageNode startNode, ArrayList list) {
			if(list != null) {
				// Each distinct DataObject is handled once. The first node that holds it, in
				// depth-first order starting from the top-level nodes, is the one handled. A null
				// list handles every page. Contains compares with Equals.
				if(!list.Contains(startNode.DataObject)) {
					startNode.DialogPage.OnApplyData(false);
					list.Add(startNode.DataObject);
				}
			} else startNode.DialogPage.OnApplyData(false);
			foreach(CyPageNode pageNode in startNode.PageNodes)
				Apply(pageNode, list);
		}
		private void btnApply_Click(object sender, System.EventArgs e) {
			try {
				// Update data on current page first...............................
				this.PageContainer.SelectedPageNode.DialogPage.UpdateData();

				switch(this.dataEventHandling) {
					default:
					case PageEventHandlingType.FirstPageDataObject: {
						// Update only first page!!!
						this.PageContainer.PageNodes[0].DialogPage.OnApplyData(true);
						break;
					}
					case PageEventHandlingType.FirstPageDataParent: {
						// Update all child pages!!!
						bool hasChanged = this.PageContainer.PageNodes[0].DialogPage.IsDirty;
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							Apply(pageNode, this.PageContainer.PageNodes[0].DialogPage.Data.Parent);
						this.PageContainer.PageNodes[0].DialogPage.IsDirty = hasChanged;
						break;
					}
					case PageEventHandlingType.SelectedPageDataObject: {
						// Update only current page!!!
						this.PageContainer.SelectedPageNode.DialogPage.OnApplyData(true);
						break;
					}
					case PageEventHandlingType.SelectedPageDataParent: {
						// Update all child pages!!!
						bool hasChanged = this.PageContainer.SelectedPageNode.DialogPage.IsDirty;
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							Apply(pageNode, this.PageContainer.SelectedPageNode.DialogPage.Data.Parent);
						this.PageContainer.SelectedPageNode.DialogPage.IsDirty = hasChanged;
						break;
					}
					case PageEventHandlingType.AllPages: {
						bool hasChanged = this.PageContainer.PageNodes[0].DialogPage.IsDirty;
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							Apply(pageNode, (ArrayList)null);
						this.PageContainer.PageNodes[0].DialogPage.IsDirty = hasChanged;
						break;
					}
					case PageEventHandlingType.EachDataObjectOnce: {
						bool hasChanged = this.PageContainer.PageNodes[0].DialogPage.IsDirty;
						ArrayList appliedObjectList = new ArrayList();
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							Apply(pageNode, appliedObjectList);
						this.PageContainer.PageNodes[0].DialogPage.IsDirty = hasChanged;
						break;
					}
				}
			} catch(Exception safeException) {
				// A failure during Apply is logged and not rethrown, so the dialog stays usable.
				Logging.Log(this, "btnApply_Click", safeException.Message, LoggingType.Exception);
			}
		}
		
		private static void OnDefaults(CyPageNode startNode, object data, CyDialogDefaultsEventArgs e) {
			if(data == startNode.DataObject.Parent) startNode.DialogPage.OnApplyDefaults(e);
			foreach(CyPageNode pageNode in startNode.PageNodes)
				OnDefaults(pageNode, data, e);
		}
		private static void OnDefaults(CyPageNode startNode, ArrayList list, CyDialogDefaultsEventArgs e) {
			if(list != null) {
				if(!list.Contains(startNode.DataObject)) {
					startNode.DialogPage.OnApplyDefaults(e);
					list.Add(startNode.DataObject);
				}
			} else startNode.DialogPage.OnApplyDefaults(e);
			foreach(CyPageNode pageNode in startNode.PageNodes)
				OnDefaults(pageNode, list, e);
		}
		private void btnDefaults_Click(object sender, System.EventArgs e) {
			try {
				// Persistence is held back while several pages write defaults. The finally block
				// turns it back on and persists at most once, even when a page throws.
				GlobalConfig.UserConfig.SuppressPersistence = true;
				// The arguments always carry the selected page, whatever the mode.
				CyDialogDefaultsEventArgs defEventArgs = new CyDialogDefaultsEventArgs(this.PageContainer.SelectedPageNode.DialogPage);
				switch(this.defaultsEventHandling) {
					default:
					case PageEventHandlingType.FirstPageDataObject: {
						// Update only first page!!!
						this.PageContainer.PageNodes[0].DialogPage.OnApplyDefaults(defEventArgs);
						break;
					}
					case PageEventHandlingType.FirstPageDataParent: {
						// Update all child pages!!!
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							OnDefaults(pageNode, this.PageContainer.PageNodes[0].DialogPage.Data.Parent, defEventArgs);
						break;
					}
					case PageEventHandlingType.SelectedPageDataObject: {
						// Update only current page!!!
						this.PageContainer.SelectedPageNode.DialogPage.OnApplyDefaults(defEventArgs);
						break;
					}
					case PageEventHandlingType.SelectedPageDataParent: {
						// Update all child pages!!!
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							OnDefaults(pageNode, this.PageContainer.SelectedPageNode.DialogPage.Data.Parent, defEventArgs);
						break;
					}
					case PageEventHandlingType.AllPages: {
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							OnDefaults(pageNode, (ArrayList)null, defEventArgs);
						break;
					}
					case PageEventHandlingType.EachDataObjectOnce: {
						ArrayList appliedObjectList = new ArrayList();
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							OnDefaults(pageNode, appliedObjectList, defEventArgs);
						break;
					}
				}
			} finally {
				GlobalConfig.UserConfig.SuppressPersistence = false;
				if(GlobalConfig.UserConfig.HasUnpersistedChanges)
					GlobalConfig.UserConfig.PersistChanges();
			}
		}
		
		private void Options(CyPageNode startNode, object data) {
			if(data == startNode.DataObject.Parent) startNode.DialogPage.OnActivateOptions(this.optionsWindow.PropertyGrid);
			foreach(CyPageNode pageNode in startNode.PageNodes)
				Options(pageNode, data);
		}
		private void Options(CyPageNode startNode, ArrayList list) {
			if(list != null) {
				if(!list.Contains(startNode.DataObject)) {
					startNode.DialogPage.OnActivateOptions(this.optionsWindow.PropertyGrid);
					list.Add(startNode.DataObject);
				}
			} else startNode.DialogPage.OnActivateOptions(this.optionsWindow.PropertyGrid);
			foreach(CyPageNode pageNode in startNode.PageNodes)
				Options(pageNode, list);
		}
		private void btnOptions_Click(object sender, System.EventArgs e) {
			// Created on first use. Its handlers are attached once here and detached in
			// optionsWindow_Closed, which also sets the field to null.
			if(this.optionsWindow == null) {
				// Create a slide out menu and position it...
				this.optionsWindow = new OptionsToolWindow(this);
				this.optionsWindow.SlideDirection = CySlideDialog.SlideDirectionType.Right;
				this.optionsWindow.OptionChanged += new OptionsEventHandler(this.optionsWindow_OptionChanged);
				this.optionsWindow.Closed += new System.EventHandler(this.optionsWindow_Closed);
			}
			// Do not refill entries of the property grid multiple times in a row!
			if(!this.optionsWindow.IsExpanded) {
				// The options panel is chosen by the preset mode, not by a mode of its own.
				switch(this.presetEventHandling) {
					default:
					case PageEventHandlingType.FirstPageDataObject: {
						// Update only first page!!!
						this.PageContainer.PageNodes[0].DialogPage.OnActivateOptions(this.optionsWindow.PropertyGrid);
						break;
					}
					case PageEventHandlingType.FirstPageDataParent: {
						// Update all child pages!!!
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							Options(pageNode, this.PageContainer.PageNodes[0].DialogPage.Data.Parent);
						break;
					}
					case PageEventHandlingType.SelectedPageDataObject: {
						// Update only current page!!!
						this.PageContainer.SelectedPageNode.DialogPage.OnActivateOptions(this.optionsWindow.PropertyGrid);
						break;
					}
					case PageEventHandlingType.SelectedPageDataParent: {
						// Update all child pages!!!
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							Options(pageNode, this.PageContainer.SelectedPageNode.DialogPage.Data.Parent);
						break;
					}
					case PageEventHandlingType.AllPages: {
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							Options(pageNode, (ArrayList)null);
						break;
					}
					case PageEventHandlingType.EachDataObjectOnce: {
						ArrayList appliedObjectList = new ArrayList();
						foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
							Options(pageNode, appliedObjectList);
						break;
					}
				}
			}

			this.optionsWindow.Slide();
		}

		private void optionsWindow_Closed(object sender, System.EventArgs e) {
			this.optionsWindow.OptionChanged -= new OptionsEventHandler(this.optionsWindow_OptionChanged);
			this.optionsWindow.Closed -= new System.EventHandler(this.optionsWindow_Closed);
			// Setting the field to null makes the next click create and wire a new window.
			this.optionsWindow = null;
		}

		private static void Preview(CyPageNode startNode, object data, TorvolioPreview previewControl) {
			if(data == startNode.DataObject.Parent) startNode.DialogPage.FillIn3DPreview(previewControl);
			foreach(CyPageNode pageNode in startNode.PageNodes)
				Preview(pageNode, data, previewControl);
		}
		private static void Preview(CyPageNode startNode, ArrayList list, TorvolioPreview previewControl) {
			if(list != null) {
				if(!list.Contains(startNode.DataObject)) {
					startNode.DialogPage.FillIn3DPreview(previewControl);
					list.Add(startNode.DataObject);
				}
			} else startNode.DialogPage.FillIn3DPreview(previewControl);
			foreach(CyPageNode pageNode in startNode.PageNodes)
				Preview(pageNode, list, previewControl);
		}
		private static void CloseAllPreviews(CyPageNode startNode, object data) {
			if(data == startNode.DataObject.Parent)
				startNode.DialogPage.Close3DPreview();
			foreach(CyPageNode pageNode in startNode.PageNodes)
				CloseAllPreviews(pageNode, data);
		}
		private static void CloseAllPreviews(CyPageNode startNode, ArrayList list) {
			if(list != null) {
				if(!list.Contains(startNode.DataObject)) {
					startNode.DialogPage.Close3DPreview();
					list.Add(startNode.DataObject);
				}
			} else startNode.DialogPage.Close3DPreview();
			foreach(CyPageNode pageNode in startNode.PageNodes)
				CloseAllPreviews(pageNode, list);
		}

		/// <summary>
		/// The node's own data is checked before its children, so the first provider in depth-first
		/// order wins.
		/// </summary>
		private static ICyDialogPreviewProvider FindProvider(CyPageNode pageNode) {
			// Is there a data object present and is an update provider supported?
			if(pageNode.DataObject != null && pageNode.DataObject is ICyDialogPreviewProvider)
				return pageNode.DataObject as ICyDialogPreviewProvider;
			foreach(CyPageNode childNode in pageNode.PageNodes) {
				ICyDialogPreviewProvider provider = FindProvider(childNode);
				if(provider != null)
					return provider;
			}
			return null;
		}
		private ICyDialogPreviewProvider FindPreviewProvider() {
			foreach(CyPageNode pageNode in this.PageContainer.PageNodes) {
				ICyDialogPreviewProvider provider = FindProvider(pageNode);
				if(provider != null)
					return provider;
			}
			return null;
		}
		private static void FindAllPreviews(CyPageNode pageNode, IList providers) {
			// Collects every distinct non-null DataObject, not only preview providers, so callers
			// test for the interface themselves.
			if(pageNode.DataObject != null && !providers.Contains(pageNode.DataObject))
				providers.Add(pageNode.DataObject);
			foreach(CyPageNode childNode in pageNode.PageNodes)
				FindAllPreviews(childNode, providers);
		}
		/// <summary>
		/// The order of the list is the depth-first order of data objects. It can differ from the
		/// order of the providers.
		/// </summary>
		private IList CollectAllPreviews() {
			ArrayList providers = new ArrayList();
			//The order of data objects and preview providers may differ!!!
			foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
				FindAllPreviews(pageNode, providers);
			return providers;
		}
		private void FillInPreview(ICyDialogPreviewProvider previewProvider) {
			// Collect all data objects from the page container!
			IList dataObjects = CollectAllPreviews();
			// Which page container's data object has to be updated?
			switch(this.previewEventHandling) {
				default:
				case PageEventHandlingType.FirstPageDataObject: {
					// Each page fills the shared preview control and then closes its own preview.
					this.PageContainer.PageNodes[0].DialogPage.FillIn3DPreview(this.previewWindow.PreviewControl);
					this.PageContainer.PageNodes[0].DialogPage.Close3DPreview();
					break;
				}
				case PageEventHandlingType.FirstPageDataParent: {
					// Update all page's previews!!!
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes) {
						Preview(pageNode, this.PageContainer.PageNodes[0].DialogPage.Data.Parent, this.previewWindow.PreviewControl);
						CloseAllPreviews(pageNode, this.PageContainer.PageNodes[0].DialogPage.Data.Parent);
					}
					break;
				}
				case PageEventHandlingType.SelectedPageDataObject: {
					this.PageContainer.SelectedPageNode.DialogPage.FillIn3DPreview(this.previewWindow.PreviewControl);
					this.PageContainer.SelectedPageNode.DialogPage.Close3DPreview();
					break;
				}
				case PageEventHandlingType.SelectedPageDataParent: {
					// Update all page's previews!!!
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes) {
						Preview(pageNode, this.PageContainer.SelectedPageNode.DialogPage.Data.Parent, this.previewWindow.PreviewControl);
						CloseAllPreviews(pageNode, this.PageContainer.SelectedPageNode.DialogPage.Data.Parent);
					}
					break;
				}
				case PageEventHandlingType.AllPages: {
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes) {
						Preview(pageNode, (ArrayList)null, this.previewWindow.PreviewControl);
						CloseAllPreviews(pageNode, (ArrayList)null);
					}
					break;
				}
				case PageEventHandlingType.EachDataObjectOnce: {
					ArrayList appliedObjectList = new ArrayList();
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						Preview(pageNode, appliedObjectList, this.previewWindow.PreviewControl);
					// Cleared so the close pass visits the same set of data objects that the fill
					// pass visited.
					appliedObjectList.Clear();
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						CloseAllPreviews(pageNode, appliedObjectList);
					break;
				}
			}

			// Provide all data object with the preview provider!
			foreach(object dataObject in dataObjects)
				if(dataObject is ICyDialogPreviewUpdater)
					(dataObject as ICyDialogPreviewUpdater).PreviewProvider = previewProvider;
		}

		private void btnPreview3D_Click(object sender, System.EventArgs e) {
			if(this.previewWindow == null) {
				// Create a slide out menu and position it...
				this.previewWindow = new PreviewToolWindow(this);
				this.previewWindow.SlideDirection = CySlideDialog.SlideDirectionType.Right;
				this.previewWindow.Closed += new System.EventHandler(this.previewWindow_Closed);
			}
			// Do not refill the preview multiple times in a row!
			if(!this.previewWindow.IsExpanded) {
				// Find the first available preview provider!
				ICyDialogPreviewProvider previewProvider = FindPreviewProvider();
				// FindPreviewProvider can return null. FillInPreview still runs, and any updaters
				// then receive null.
				FillInPreview(previewProvider);
			}
			this.previewWindow.Slide();
		}

		private void previewWindow_Closed(object sender, System.EventArgs e) {
			this.previewWindow.Closed -= new System.EventHandler(this.previewWindow_Closed);
			// The field is set to null so the next click builds a new window with new
			// subscriptions.
			this.previewWindow = null;
			// After the window is gone, Preview3D is cleared on every provider so none of them
			// keeps a reference to it.
			StopPreview();
		}

		private void StopPreview() {
			IList dataObjects = CollectAllPreviews();
			// Release the 3D preview of all preview providers!
			foreach(object dataObject in dataObjects) {
				ICyDialogPreviewProvider previewProvider = dataObject as ICyDialogPreviewProvider;
				if(previewProvider != null)
					previewProvider.Preview3D = null;
			}
		}

		private static void NewPreset(CyPageNode startNode, object data) {
			if(data == startNode.DataObject.Parent) startNode.DialogPage.PresetCreateNew();
			foreach(CyPageNode pageNode in startNode.PageNodes)
				NewPreset(pageNode, data);
		}
		private static void NewPreset(CyPageNode startNode, ArrayList list) {
			if(list != null) {
				if(!list.Contains(startNode.DataObject)) {
					startNode.DialogPage.PresetCreateNew();
					list.Add(startNode.DataObject);
				}
			} else startNode.DialogPage.PresetCreateNew();
			foreach(CyPageNode pageNode in startNode.PageNodes)
				NewPreset(pageNode, list);
		}
		private void btnPresetNew_Click(object sender, System.EventArgs e) {
			switch(this.presetEventHandling) {
				default:
				case PageEventHandlingType.FirstPageDataObject: {
					// Update only changed entries on first page!!!
					this.PageContainer.PageNodes[0].DialogPage.PresetCreateNew();
					break;
				}
				case PageEventHandlingType.FirstPageDataParent: {
					// Update all childs!!!
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						NewPreset(pageNode, this.PageContainer.PageNodes[0].DialogPage.Data.Parent);
					break;
				}
				case PageEventHandlingType.SelectedPageDataObject: {
					// Update only changed entries on current page!!!
					this.PageContainer.SelectedPageNode.DialogPage.PresetCreateNew();
					break;
				}
				case PageEventHandlingType.SelectedPageDataParent: {
					// Update all childs!!!
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						NewPreset(pageNode, this.PageContainer.SelectedPageNode.DialogPage.Data.Parent);
					break;
				}
				case PageEventHandlingType.AllPages: {
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						NewPreset(pageNode, (ArrayList)null);
					break;
				}
				case PageEventHandlingType.EachDataObjectOnce: {
					ArrayList appliedObjectList = new ArrayList();
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						NewPreset(pageNode, appliedObjectList);
					break;
				}
			}
		}
		
		private static void OpenPreset(CyPageNode startNode, object data) {
			if(data == startNode.DataObject.Parent) startNode.DialogPage.PresetOpen();
			foreach(CyPageNode pageNode in startNode.PageNodes)
				OpenPreset(pageNode, data);
		}
		private static void OpenPreset(CyPageNode startNode, ArrayList list) {
			if(list != null) {
				if(!list.Contains(startNode.DataObject)) {
					startNode.DialogPage.PresetOpen();
					list.Add(startNode.DataObject);
				}
			} else startNode.DialogPage.PresetOpen();
			foreach(CyPageNode pageNode in startNode.PageNodes)
				OpenPreset(pageNode, list);
		}
		private void btnPresetOpen_Click(object sender, System.EventArgs e) {
			switch(this.presetEventHandling) {
				default:
				case PageEventHandlingType.FirstPageDataObject: {
					// Update only changed entries on first page!!!
					this.PageContainer.PageNodes[0].DialogPage.PresetOpen();
					break;
				}
				case PageEventHandlingType.FirstPageDataParent: {
					// Update all childs!!!
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						OpenPreset(pageNode, this.PageContainer.PageNodes[0].DialogPage.Data.Parent);
					break;
				}
				case PageEventHandlingType.SelectedPageDataObject: {
					// Update only changed entries on current page!!!
					this.PageContainer.SelectedPageNode.DialogPage.PresetOpen();
					break;
				}
				case PageEventHandlingType.SelectedPageDataParent: {
					// Update all childs!!!
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						OpenPreset(pageNode, this.PageContainer.SelectedPageNode.DialogPage.Data.Parent);
					break;
				}
				case PageEventHandlingType.AllPages: {
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						OpenPreset(pageNode, (ArrayList)null);
					break;
				}
				case PageEventHandlingType.EachDataObjectOnce: {
					ArrayList appliedObjectList = new ArrayList();
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						OpenPreset(pageNode, appliedObjectList);
					break;
				}
			}
		}

		private static void SavePreset(CyPageNode startNode, object data) {
			if(data == startNode.DataObject.Parent) startNode.DialogPage.PresetSave();
			foreach(CyPageNode pageNode in startNode.PageNodes)
				SavePreset(pageNode, data);
		}
		private static void SavePreset(CyPageNode startNode, ArrayList list) {
			if(list != null) {
				if(!list.Contains(startNode.DataObject)) {
					startNode.DialogPage.PresetSave();
					list.Add(startNode.DataObject);
				}
			} else startNode.DialogPage.PresetSave();
			foreach(CyPageNode pageNode in startNode.PageNodes)
				SavePreset(pageNode, list);
		}
		private void btnPresetSave_Click(object sender, System.EventArgs e) {
			switch(this.presetEventHandling) {
				default:
				case PageEventHandlingType.FirstPageDataObject: {
					// Update only changed entries on first page!!!
					this.PageContainer.PageNodes[0].DialogPage.PresetSave();
					break;
				}
				case PageEventHandlingType.FirstPageDataParent: {
					// Update all childs!!!
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						SavePreset(pageNode, this.PageContainer.PageNodes[0].DialogPage.Data.Parent);
					break;
				}
				case PageEventHandlingType.SelectedPageDataObject: {
					// Update only changed entries on current page!!!
					this.PageContainer.SelectedPageNode.DialogPage.PresetSave();
					break;
				}
				case PageEventHandlingType.SelectedPageDataParent: {
					// Update all childs!!!
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						SavePreset(pageNode, this.PageContainer.SelectedPageNode.DialogPage.Data.Parent);
					break;
				}
				case PageEventHandlingType.AllPages: {
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						SavePreset(pageNode, (ArrayList)null);
					break;
				}
				case PageEventHandlingType.EachDataObjectOnce: {
					ArrayList appliedObjectList = new ArrayList();
					foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
						SavePreset(pageNode, appliedObjectList);
					break;
				}
			}
		}

		private void btnHtmlHelp_Click(object sender, System.EventArgs e) {
			ICyDialogHtmlHelpProvider htmlData = this.PageContainer.SelectedPageNode.DialogPage.Data as ICyDialogHtmlHelpProvider;
			if(htmlData != null)
				htmlData.ShowHtmlHelp();
		}

		private void OnFinishingDialog(object sender, CyFinishDialogEventArgs e) {
			// Uses the stored finishDialogArgs, not the arguments passed with the event.
			foreach(CyPageNode pageNode in this.PageContainer.PageNodes)
				FinishingPageNode(pageNode, this.finishDialogArgs);
		}

		private void OnAddOrRemoveDialogPage(object sender, CyDialogRequestEventArgs e) {
			// Please take care about preregistered pages becoming unregistered pages
			// during usage of the dialog.......................................
			if(e.DialogPage == null) return;
			// Select the appropriate collection of pages.......................
			CyPageNodeCollection pageNodes = this.PageContainer.PageNodes;
			// A null ParentNode means the page goes to, or comes from, the top level.
			if(e.ParentNode != null)
				pageNodes = e.ParentNode.PageNodes;

			// Insert or remove dialog page.................
			switch(e.RequestType) {
				case DialogRequestType.InsertDialogPage: {
					pageNodes.Add(e.DialogPage, e.PageIndex, null, null);
					break;
				}
				case DialogRequestType.RemoveDialogPage: {
					// Check if the correct parent page node is set.............
					if(!pageNodes.Contains(e.DialogPage.PageNode))
						pageNodes = e.DialogPage.PageNode.Parent.PageNodes;

					// If the page is not under the given collection, the page node's real parent
					// collection is used. That parent must not be null in this case.
					if(pageNodes.Contains(e.DialogPage.PageNode)) {
						// Remove page.....................
						pageNodes.Remove(e.DialogPage.PageNode);
						// Select new page.................
						if(pageNodes.Count > 0) this.PageContainer.SelectedPageNode = pageNodes[pageNodes.Count - 1];
						else this.PageContainer.SelectedPageNode = pageNodes.Parent;
					}
					break;
				}
			}
		}

		private CyDialogData TryFindUpdateDataObject(CyPageNode startNode, PageEventHandlingType curEventHandling) {
			// Returns null instead of throwing while the container or the selected page is not
			// there yet.
			if(this.PageContainer == null)
				return null;
			if(startNode == null) {
				startNode = this.PageContainer.SelectedPageNode;
				if(startNode == null)
					return null;
			}

			switch(curEventHandling) {
				case PageEventHandlingType.FirstPageDataObject:
				case PageEventHandlingType.FirstPageDataParent: {
					// The first-page modes always read page 0 and ignore startNode. The other
					// modes use startNode, or the selected page when startNode is null.
					return this.PageContainer.PageNodes[0].DialogPage.Data;
				}
				case PageEventHandlingType.SelectedPageDataObject:
				case PageEventHandlingType.SelectedPageDataParent: {
					return startNode.DialogPage.Data;
				}
				case PageEventHandlingType.AllPages: {
					return startNode.DialogPage.Data;
				}
				case PageEventHandlingType.EachDataObjectOnce: {
					return startNode.DialogPage.Data;
				}
				// An unknown mode yields null, which hides every button that depends on it.
				default:
					return null;
			}
		}
		#endregion

		#region Methods for handling recursiv page initializing/finalizing
		private static void InitializeAllPageNodes(CyPageNode startNode, CyInitDialogEventArgs e) {
			// if the page was pre-initialized by embedded code: do NOT allow initializing it by the container control!
			ISupportPreInitialize preInit = startNode.DialogPage as ISupportPreInitialize;
			// A pre-initialized page is not initialized by the container, but its child pages are
			// still visited.
			if(preInit == null || !preInit.PreInitialized)
				startNode.DialogPage.OnInitialize(e);
			foreach(CyPageNode pageNode in startNode.PageNodes)
				InitializeAllPageNodes(pageNode, e);
		}
		private static void FinishingAllPageNodes(CyPageNode startNode, CyFinishDialogEventArgs e) {
			// if the page was pre-initialized by embedded code: do NOT allow finalizing it by the container control!
			ISupportPreInitialize preInit = startNode.DialogPage as ISupportPreInitialize;
			// The same skip applies when finalizing, so a page is finalized only by whoever
			// initialized it.
			if(preInit == null || !preInit.PreInitialized)
				startNode.DialogPage.OnFinalize(e);
			foreach(CyPageNode pageNode in startNode.PageNodes)
				FinishingAllPageNodes(pageNode, e);
		}
		private static void FinishingPageNode(CyPageNode startNode, CyFinishDialogEventArgs e) {
			// if the page was pre-initialized by embedded code: do NOT allow finishing it by the container control!
			ISupportPreInitialize preInit = startNode.DialogPage as ISupportPreInitialize;
			if(preInit == null || !preInit.PreInitialized)
				startNode.DialogPage.OnFinishing(e);
			foreach(CyPageNode pageNode in startNode.PageNodes)
				FinishingPageNode(pageNode, e);
		}
		#endregion

		/// <summary>
		/// Returns true when any page in the tree has data with Changed set. Pages with null Data
		/// are passed over, but their children are still searched.
		/// </summary>
		private static bool HasUnappliedData(CyPageNodeCollection startPageNodes) {
			bool hasUnappliedData = false;
			foreach(CyPageNode pageNode in startPageNodes) {
				if(pageNode.DialogPage.Data != null)
					hasUnappliedData |= pageNode.DialogPage.Data.Changed;
				if(hasUnappliedData)
					break;
				// Children are searched only when the node itself is not changed. If a child
				// reports a change, the next sibling's test breaks out of the loop; if there is no
				// next sibling, the result is returned as is. The search is depth first and stops
				// at the first change found.
				hasUnappliedData = HasUnappliedData(pageNode.PageNodes);
			}
			return hasUnappliedData;
		}

		/// <summary>
		/// Subscribes every data object that pages can raise DialogRequest from.
		/// RemoveDialogRequestEventHandler walks the same objects through finishDialogArgs, which
		/// is built from the same lists, so each subscription is undone.
		/// </summary>
		private void AddDialogRequestEventHandler(CyInitDialogEventArgs e) {
			if(e.Data != null)
				e.Data.DialogRequest += new CyDialogRequestEventHandler(this.OnAddOrRemoveDialogPage);
			if(e.DataList != null)
				foreach(CyDialogData data in e.DataList)
					if(data != null)
						data.DialogRequest += new CyDialogRequestEventHandler(this.OnAddOrRemoveDialogPage);
			if(e.DataLists != null)
				foreach(IList dataList in e.DataLists)
					if(dataList != null)
						foreach(CyDialogData data in dataList)
							if(data != null)
								data.DialogRequest += new CyDialogRequestEventHandler(this.OnAddOrRemoveDialogPage);
		}
		private void RemoveDialogRequestEventHandler(CyFinishDialogEventArgs e) {
			if(e.Data != null)
				e.Data.DialogRequest -= new CyDialogRequestEventHandler(this.OnAddOrRemoveDialogPage);
			if(e.DataList != null)
				foreach(CyDialogData data in e.DataList)
					if(data != null)
						data.DialogRequest -= new CyDialogRequestEventHandler(this.OnAddOrRemoveDialogPage);
			if(e.DataLists != null)
				foreach(IList dataList in e.DataLists)
					if(dataList != null)
						foreach(CyDialogData data in dataList)
							if(data != null)
								data.DialogRequest -= new CyDialogRequestEventHandler(this.OnAddOrRemoveDialogPage);
		}

		/// <summary>
		/// Form properties come from the resource file, so each culture can supply its own values;
		/// Name is fixed.
		/// </summary>
		private void InitializeComponent() {
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CyPageDialog));
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "CyPageDialog";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
		}

		#region Page container callbacks
		/// <summary>
		/// The data of a page changed its state: the Apply button follows it.
		/// </summary>
		internal void UpdateUIControls() {
			OnStateRefresh();
		}

		/// <summary>
		/// A page was activated: the function buttons follow the new page's data.
		/// </summary>
		internal void DialogPageContainer_PageActivated(CyDialogUpdateEventArgs e) {
			OnUpdateUI(e);
			OnStateRefresh();
		}

		internal void OnDialogPageChanged(CyDialogPage page, CyDialogPageContainer sender, CyPageSelectionEventArgs psea) {
			OnPageSelectionChanged(page, sender, psea);
		}

		/// <summary>
		/// Sizes the page container to its largest page and the dialog around it and its buttons.
		/// </summary>
		internal void PageControl_AdjustLayout() {
			CyDialogPageContainer container = this.PageContainer;
			if(container == null) return;
			// The container fills the dialog: under Mono the dialog's layout would give it its old size back
			// before it is read.
			this.SuspendLayout();
			container.PageControl_AdjustLayout();
			Size size = container.Size;
			this.ClientSize = new Size(size.Width + this.ControlBarWidth, Math.Max(size.Height, this.minimumDialogHeight));
			this.ResumeLayout();
		}

		protected override void CyBaseDialog_Load(object sender, EventArgs e) {
			base.CyBaseDialog_Load(sender, e);
			PageControl_AdjustLayout();
		}
		#endregion

		#region Member variables
		private readonly System.ComponentModel.IContainer components;
		/// <summary>
		/// Apply reaches each data object once by default; defaults, presets and preview act on the
		/// selected page only.
		/// </summary>
		private PageEventHandlingType dataEventHandling = PageEventHandlingType.EachDataObjectOnce;
		private PageEventHandlingType defaultsEventHandling = PageEventHandlingType.SelectedPageDataObject;
		private PageEventHandlingType presetEventHandling = PageEventHandlingType.SelectedPageDataObject;
		private PageEventHandlingType previewEventHandling = PageEventHandlingType.SelectedPageDataObject;
		#endregion
	}
}
