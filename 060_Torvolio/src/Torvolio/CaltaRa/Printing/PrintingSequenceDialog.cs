/*
 * Lets the user set the order in which foils are printed, and previews the result. SetPrintingMap
 * fills the list in this order: the active foil, any saved print sequence in its stored order, the
 * other foils of the active story, other stories and other buildings, then the foil shell and its
 * subshells. Excluded foils and foils already in the saved sequence are skipped, except when the
 * sequence itself is loaded. Up and Down move the selected row, and LoadView redraws the preview
 * from clones of the listed foils' 2D objects. On OK, the list order and the use-sequence flag are
 * written to the printing view manager.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Model;
using Application = Torvolio.CyCore.Application;
namespace Torvolio.CaltaRa.Printing
{
	/// <summary>
	/// Dialog class responsible for editing a print sequence
	/// </summary>
	public class PrintingSequenceDialog : CyDialog
	{
		/// <summary>
		/// Printing view map given to SetPrintingMap. Its ViewMan2D is read on load and written on
		/// OK.
		/// </summary>
		IViewMap viewMap;
		/// <summary>
		/// View map of the preview control, set in HandleViewControlLoaded. The key and mouse
		/// handlers are subscribed only once it is non-null.
		/// </summary>
		ViewMap2D viewMap2D;
		/// <summary>
		/// Cloned 2D objects shown in the preview. LoadView clears and refills it.
		/// </summary>
		private readonly V2DObjectList allObjs = new V2DObjectList();
		/// <summary>
		/// Stays true until SetPrintingMap has filled the list, so LoadView returns at once while
		/// rows are still being added and selected.
		/// </summary>
		bool loadedPrintFoils = true;
		/// <summary>
		/// Mirrors chkPreview, which starts checked. When true, the preview draws every listed
		/// foil; when false, only the selected one.
		/// </summary>
		bool previewPrint = true;
		private System.ComponentModel.IContainer components;
		private ListView listViewFoils;
		private ColumnHeader foilHeader;
		private Button btnUp;
		private Button btnDown;
		private ColumnHeader parentHeader;
		private ColumnHeader parentHeader2;
		private CheckBox chkUsePrintSequence;
		CyCore.V2D.View2DControl view2DControl;
		private CheckBox chkPreview;
		private GroupBox grpFoils;
		private GroupBox grpPreview;

		/// <summary>
		/// Constructor
		/// </summary>
		public PrintingSequenceDialog()
		{
			InitializeComponent();
		}

		internal void SetPrintingMap(ViewMap2D viewMap)
		{
			this.viewMap = viewMap;
			// The active foil goes in first, unless it is excluded or already in the saved
			// sequence; in that case the sequence loop places it.
			LoadFoil(Application.ActiveFoil);

			// Selecting a row raises SelectedIndexChanged, but any resulting LoadView returns
			// early because loadedPrintFoils is still true.
			if (listViewFoils.Items.Count > 0)
			{
				listViewFoils.Items[0].Selected = true;
			}

			BFoilAEC aecactivefoil = Application.ActiveFoil as BFoilAEC;

			if (viewMap.ViewMan2D.PrintFoilSequence!=null)
			{
				foreach(BFoil foil in viewMap.ViewMan2D.PrintFoilSequence)
				{
					// load false skips the already-in-sequence check, so saved foils keep their
					// stored order. Every other LoadFoil call skips them, so they are not listed
					// twice.
					LoadFoil(foil,false);
				}
			}

			if (aecactivefoil !=null && aecactivefoil.Story!=null)
			{
				foreach(IBaseObject baseObject in aecactivefoil.Story.Foils.BaseObjectList)
				{
					BFoilAEC foil = baseObject as BFoilAEC;
					if (foil != null && foil!=aecactivefoil)
					{
						LoadFoil(foil);
					}
				}

				foreach(BStory item in aecactivefoil.Story.Building.Stories)
				{
					if (item!=aecactivefoil.Story)
					{
						foreach(IBaseObject baseObject in item.Foils.BaseObjectList)
						{
							BFoilAEC fItem = baseObject as BFoilAEC;
							if (fItem != null && fItem!=aecactivefoil)
							{
								LoadFoil(fItem);
							}
						}
					}
				}
			}

			// CheckedChanged fires only when the value actually changes, so the enable state is
			// also applied directly.
			chkUsePrintSequence.Checked = viewMap.ViewMan2D.UsePrintingSequence;
			HandleUsePrintingSeqCheckChange();

			BFoilAEC aecActiveFoil = Application.ActiveFoil as BFoilAEC;
			foreach(BBuilding building in AECManager.GetEnvironment(Application.ActiveFoil.Document).Buildings)
			{
				// If the active foil is not an AEC foil or has no story, the right side is null
				// and every building is visited.
				if (building != (aecActiveFoil?.Story?.Building))
				{
					foreach(BStory story in building.Stories)
					{					
						foreach(IBaseObject baseObject in story.Foils.BaseObjectList)
						{
							BFoilAEC foil = baseObject as BFoilAEC;
							if (foil != null && foil!=aecActiveFoil)
							{
								LoadFoil(foil);
							}
						}
					}
				}
			}

			// The foil shell and its subshells are listed only when the active foil is not a shell
			// itself.
			if (!(Application.ActiveFoil is BFoilShell))
			{
				LoadFoil(viewMap.ViewMan2D.ViewManDoc.FoilShell);
				foreach(IBaseObject item in viewMap.ViewMan2D.ViewManDoc.FoilShell.BaseObjectList)
				{
					if (item is BFoilSubShell && item != Application.ActiveFoil)
					{
						LoadFoil((BFoilSubShell)item);
					}
				}
			}

			loadedPrintFoils =false;
		}


		/// <summary>
		/// Up, Down and the list are usable only while the print sequence is switched on.
		/// </summary>
		private void HandleUsePrintingSeqCheckChange()
		{
			btnUp.Enabled = chkUsePrintSequence.Checked;
			btnDown.Enabled = chkUsePrintSequence.Checked;
			listViewFoils.Enabled = chkUsePrintSequence.Checked;
		}

		private void LoadFoilList(BFoil foil)
		{
			foreach (IBaseObject baseObject in foil.BaseObjectList)
			{
				BFoil childFoil = baseObject as BFoil;
				if (childFoil != null)
				{
					var item = new ListViewItem();
					item.Tag = childFoil;
					if (childFoil.Properties.GetTypedObject(typeof(FoilProperties), true) is FoilProperties)
					{
						item.Text = childFoil.NameExtended;
						listViewFoils.Items.Add(item);
						
					}				
					LoadFoilList(childFoil);
				}
			}
		}

		/// <summary>
		/// Listview UP button click event handler
		/// </summary>
		/// <param name="sender">Sender</param>
		/// <param name="e">Event data</param>
		private void HandleUpButtonClick(object sender, EventArgs e)
		{
			if (listViewFoils.SelectedItems.Count == 0)
			{
				return;
			}

			ListViewItem item = listViewFoils.SelectedItems[0];

			int nIndex = listViewFoils.Items.IndexOf(item);
			
			// Moves the row up one place: the item at index 2 is removed and put back at 1. The
			// top row stays where it is.
			if (nIndex > 0)
			{
				listViewFoils.Items.Remove(item);
				listViewFoils.Items.Insert(nIndex - 1, item);		
			}

			LoadView(null);
		}

		/// <summary>
		/// Listview down button click event handler
		/// </summary>
		/// <param name="sender">Sender</param>
		/// <param name="e">Event data</param>
		private void HandleDownButtonClick(object sender, EventArgs e)
		{
			if (listViewFoils.SelectedItems.Count == 0)
			{
				return;
			}

			ListViewItem item = listViewFoils.SelectedItems[0];

			int nIndex = listViewFoils.Items.IndexOf(item);
			
			// Moves the row down one place: in [A, B, C, D] with B selected, removing B gives [A,
			// C, D], and inserting at 2 gives [A, C, B, D]. The last row stays where it is.
			if (nIndex < listViewFoils.Items.Count - 1)
			{
				listViewFoils.Items.Remove(item);
				listViewFoils.Items.Insert(nIndex + 1, item);		
			}

			LoadView(null);
		}

		/// <summary>
		/// Load foil into listview
		/// </summary>
		/// <param name="foil">Foil</param>
		/// <param name="load">Load</param>
		private void LoadFoil(BFoil foil, bool load = true)
		{
			if (((ViewMap2D)viewMap).ViewMan2D.ViewVisibilities.ExcludedFoils.Contains(foil))
			{
				return;
			}

			// With load true, a foil already in the saved sequence is skipped, because it is
			// listed from that sequence instead.
			if (load == true && ((ViewMap2D)viewMap).ViewMan2D.PrintFoilSequence != null && ((ViewMap2D)viewMap).ViewMan2D.PrintFoilSequence.Contains(foil) == true)
			{
				return;
			}

			ListViewItem item = new ListViewItem();
			item.Text = foil.Name;
			item.Tag = foil;


			BFoilAEC foilaec =foil as BFoilAEC;

			// Sub-items fill the two parent columns. An AEC foil on a story gets the story and
			// building names, a subshell gets the foil shell name, and any other foil gets only
			// its own name.
			if (foilaec!=null && foilaec.Story!=null)
			{
				ListViewItem.ListViewSubItem item2 = new ListViewItem.ListViewSubItem(item,foilaec.Story.Props.ObjectName);
				item.SubItems.Add(item2);
				item2 = new ListViewItem.ListViewSubItem(item,foilaec.Story.Building.Props.ObjectName);
				item.SubItems.Add(item2);
			}
			else 
			{
				BFoilSubShell subshell =foil as BFoilSubShell;
				if (subshell!=null)
				{
					ListViewItem.ListViewSubItem item2 = new ListViewItem.ListViewSubItem(item,subshell.Document.FoilShell.Name);
					item.SubItems.Add(item2);
				}
			}

			listViewFoils.Items.Add(item);
		}

		/// <summary>
		/// Load view
		/// </summary>
		/// <param name="foil">Foil</param>
		private void LoadView(BFoil foil)
		{
			if (loadedPrintFoils == true)
			{
				return;
			}
			view2DControl.DisableUpdate();
			view2DControl.ClearView();

			// Uses the active view manager if it is a top view. Otherwise it uses the last
			// ViewManTopView in the document's container, because the loop does not stop at the
			// first match.
			ViewMan2D viewMan2D = Application.ActiveViewMan as ViewManTopView;
			if(viewMan2D == null)
			{
				foreach(ViewMan vm in Application.ActiveDocument.ViewManContainer)
				{
					if(vm is ViewManTopView)
					{
						viewMan2D = vm as ViewManTopView;
					}
				}
			}
			if (viewMan2D == null)
			{
				return;
			}


			AECManager.GetEnvironment(viewMan2D.ViewManDoc);

			// View managers accumulate updates while the preview is filled, and are re-enabled at
			// the end.
			view2DControl.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			allObjs.Clear();

			BaseObjectV2DObjectListDictionary objectDir = viewMan2D.ObjectV2DDictionary;

			// Rows are walked from bottom to top, so for [A, B, C], C's objects enter allObjs
			// first and A's last.
			for (int i = listViewFoils.Items.Count - 1; i >= 0; i--)
			{
				ListViewItem item = listViewFoils.Items[i];
				// Without whole-sequence preview, only the selected row is drawn; MultiSelect is
				// off, so that is at most one foil. The foil argument is overwritten by each row's
				// tag.
				if(!item.Selected && !this.previewPrint)
				{
					continue;
				}

				foil = listViewFoils.Items[i].Tag as BFoil;
				{
					foreach (BaseObjectV2DObjectListPair pair in objectDir)
					{
						// Object types hidden in the view and guides are left out of the preview.
						if (viewMan2D.ViewVisibilities.ExcludedBaseObjectTypes.Contains(pair.Key.GetType()))
						{
							continue;
						}

						if (pair.Key is CyCore.Guides.BGuide)
						{
							continue;
						}

						if (pair.Key.Foil == foil)
						{
							// Each 2D object of a pair on this foil is cloned, and any containers
							// among the clones are collected for flattening.
							V2DObjectCollList objCopy = new V2DObjectCollList();
							foreach (V2DObject obj in (V2DObjectCollList)pair.Value)
							{
								objCopy.Add(obj.Clone() as V2DObject);
							}
							V2DObjectCollList containerList = null;
							foreach (V2DObject obj in objCopy)
							{
								if (obj is IV2DObjectContainer)
								{
									if (containerList == null)
									{
										containerList = new V2DObjectList();
									}
									containerList.Add(obj);
								}
							}
							// A pair holding containers is rebuilt from the copied objects with
							// the containers flattened into transformed copies of their contents
							// before it is added to allObjs.
							if (containerList != null)
							{
								objCopy = new V2DObjectCollList(objCopy);
								foreach (V2DObject obj in containerList)
								{
									IV2DObjectContainer container = obj as IV2DObjectContainer;
									if (container != null)
									{
										objCopy.Remove(obj);
										V2DObjectCollList containedObjCopy = ((V2DObjectCollList)container.V2DObjects).Copy();
										containedObjCopy.Transform(container.Transformation);
										objCopy.AddRange(containedObjCopy);
									}
								}
								allObjs.AddRange(objCopy);
							}
							else
							{
								allObjs.AddRange(objCopy);
							}
						}
					}
				}
			}

			// Shows the collected objects, resumes updates, zooms to fit, then redraws using the
			// printing view map.
			view2DControl.Add(allObjs, true, false);
			view2DControl.EnableUpdate(false);
			view2DControl.ZoomAll();
			viewMap2D.UpdateView(ViewUpdateReason.Color, viewMap);

			view2DControl.Document.EnableAllViewMans(true);
		}

		/// <summary>
		/// Dialog close event handler
		/// </summary>
		/// <param name="sender">Sender</param>
		/// <param name="e">Event data</param>
		private void HandleFinishedDialog(object sender, CyFinishDialogEventArgs e)
		{
			// Only OK writes back. The flag is stored, and the sequence is rebuilt in list order,
			// top row first, reusing the existing list when there is one.
			if (e.Result == DialogResult.OK)
			{
				ViewMap2D viewMap = (ViewMap2D)this.viewMap;
				viewMap.ViewMan2D.UsePrintingSequence = chkUsePrintSequence.Checked;
				if (viewMap.ViewMan2D.PrintFoilSequence != null)
				{
					viewMap.ViewMan2D.PrintFoilSequence.Clear();
				}
				else
				{
					viewMap.ViewMan2D.PrintFoilSequence = new List<BFoil>();
				}
				foreach (ListViewItem item in listViewFoils.Items)
				{
					viewMap.ViewMan2D.PrintFoilSequence.Add(item.Tag as BFoil);
				}
			}
		}
		
		/// <summary>
		/// Use print sequence checkbox state changed event handler
		/// </summary>
		/// <param name="sender">Sender</param>
		/// <param name="e">Event data</param>
		private void HandleUsePrintSequenceCheckedChanged(object sender, EventArgs e)
		{

			// The flag reaches the preview's view manager immediately. The printing view manager
			// gets it only on OK.
			if(viewMap2D!=null)
			{
				viewMap2D.ViewMan2D.UsePrintingSequence = chkUsePrintSequence.Checked;	
			}
			HandleUsePrintingSeqCheckChange();
		}

		/// <summary>
		/// Key up event handler of the preview control
		/// </summary>
		/// <param name="sender">Sender</param>
		/// <param name="e">Event data</param>
		private void HandleKeyUp(object sender, KeyEventArgs e)
		{
			viewMap2D.ProcessDialogKey(e.KeyData);
			viewMap2D.UpdateView(ViewUpdateReason.ViewManVisibility, viewMap);
		}

		/// <summary>
		/// Key down event handler of the preview control
		/// </summary>
		/// <param name="sender">Sender</param>
		/// <param name="e">Event data</param>
		private void HandleKeyDown(object sender, KeyEventArgs e)
		{
			viewMap2D.OnKeyDown(sender , e);
		}

		private void HandleMouseWheel(object sender, MouseEventArgs e)
		{
			viewMap2D.OnMouseWheel(sender, e);
			viewMap2D.UpdateView(ViewUpdateReason.Color,viewMap);
		}

		private void HandleMouseMove(object sender, MouseEventArgs e)
		{
			if(viewMap2D!=null)
			{
				viewMap2D.OnMouseMove(sender , e);
			}
		}
		
		private void view2DControl_MouseWheel(object sender, MouseEventArgs e)
		{
			viewMap2D.OnMouseWheel(sender, e);
			viewMap2D.UpdateView(ViewUpdateReason.Color,viewMap2D);
		}

		/// <summary>
		/// Listview foils selection change event handler
		/// </summary>
		/// <param name="sender">Sender</param>
		/// <param name="e">Event data</param>
		private void HandleFoilsListViewSelectionChanged(object sender, EventArgs e)
		{
			if (listViewFoils.SelectedItems.Count == 0)
			{
				return;
			}

			BFoil foil = listViewFoils.SelectedItems[0].Tag as BFoil;

			// With whole-sequence preview on, selection does not change what is drawn, so the view
			// is reloaded only when a single foil is being previewed.
			if(!previewPrint)
			{
				LoadView(foil);
			}
		}
		/// <summary>
		/// Event handler for when the control is loaded
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void HandleViewControlLoaded(object sender, EventArgs e)
		{
			// The preview control's first view manager supplies the view map that all input
			// handlers forward to.
			ViewMap2D viewMap2D = view2DControl.Document.ViewManContainer[0].ViewMap as ViewMap2D;
			if(viewMap2D!=null)	
			{
				this.viewMap2D = viewMap2D;
				viewMap2D.ViewForm.BackColor = Color.White;
				view2DControl.MouseWheel  += new MouseEventHandler(view2DControl_MouseWheel);
				view2DControl.MouseMove += new MouseEventHandler(HandleMouseMove);
				view2DControl.KeyDown += new KeyEventHandler(HandleKeyDown);
				view2DControl.KeyUp += new KeyEventHandler(HandleKeyUp);
			}

			this.LoadView((BFoil)null);

		}

		private void chkPreview_CheckedChanged(object sender, EventArgs e)
		{
			// Turning the preview on gives the preview's view manager a new PrintFoilSequence in
			// the current list order before redrawing.
			previewPrint = chkPreview.Checked;
			if (this.previewPrint)
			{
				viewMap2D.ViewMan2D.PrintFoilSequence = new List<BFoil>();
				foreach (ListViewItem item in listViewFoils.Items)
				{
					viewMap2D.ViewMan2D.PrintFoilSequence.Add(item.Tag as BFoil);
				}
			}

			this.LoadView((BFoil)null);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">True if managed resources should be disposed</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Sets MultiSelect off, so the handlers only ever read SelectedItems[0]. chkPreview starts
		/// checked to match previewPrint.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PrintingSequenceDialog));
			this.listViewFoils = new System.Windows.Forms.ListView();
			this.foilHeader = new System.Windows.Forms.ColumnHeader();
			this.parentHeader = new System.Windows.Forms.ColumnHeader();
			this.parentHeader2 = new System.Windows.Forms.ColumnHeader();
			this.btnUp = new System.Windows.Forms.Button();
			this.btnDown = new System.Windows.Forms.Button();
			this.chkUsePrintSequence = new System.Windows.Forms.CheckBox();
			this.chkPreview = new System.Windows.Forms.CheckBox();
			this.grpFoils = new System.Windows.Forms.GroupBox();
			this.grpPreview = new System.Windows.Forms.GroupBox();
			this.view2DControl = new Torvolio.CyCore.V2D.View2DControl();
			this.grpFoils.SuspendLayout();
			this.grpPreview.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.view2DControl)).BeginInit();
			this.SuspendLayout();
			// 
			// listViewFoils
			// 
			this.listViewFoils.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
			this.foilHeader,
			this.parentHeader,
			this.parentHeader2});
			this.listViewFoils.FullRowSelect = true;
			this.listViewFoils.GridLines = true;
			this.listViewFoils.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.listViewFoils.HideSelection = false;
			resources.ApplyResources(this.listViewFoils, "listViewFoils");
			this.listViewFoils.MultiSelect = false;
			this.listViewFoils.Name = "listViewFoils";
			this.listViewFoils.UseCompatibleStateImageBehavior = false;
			this.listViewFoils.View = System.Windows.Forms.View.Details;
			this.listViewFoils.SelectedIndexChanged += new System.EventHandler(this.HandleFoilsListViewSelectionChanged);
			// 
			// foilHeader
			// 
			resources.ApplyResources(this.foilHeader, "foilHeader");
			// 
			// parentHeader
			// 
			resources.ApplyResources(this.parentHeader, "ParentHeader");
			// 
			// parentHeader2
			// 
			resources.ApplyResources(this.parentHeader2, "parentHeader2");
			// 
			// btnUp
			// 
			resources.ApplyResources(this.btnUp, "btnUp");
			this.btnUp.Name = "btnUp";
			this.btnUp.UseVisualStyleBackColor = true;
			this.btnUp.Click += new System.EventHandler(this.HandleUpButtonClick);
			// 
			// btnDown
			// 
			resources.ApplyResources(this.btnDown, "btnDown");
			this.btnDown.Name = "btnDown";
			this.btnDown.UseVisualStyleBackColor = true;
			this.btnDown.Click += new System.EventHandler(this.HandleDownButtonClick);
			// 
			// chkUsePrintSequence
			// 
			resources.ApplyResources(this.chkUsePrintSequence, "chkUsePrintSequence");
			this.chkUsePrintSequence.Name = "chkUsePrintSequence";
			this.chkUsePrintSequence.UseVisualStyleBackColor = true;
			this.chkUsePrintSequence.CheckedChanged += new System.EventHandler(this.HandleUsePrintSequenceCheckedChanged);
			// 
			// chkPreview
			// 
			resources.ApplyResources(this.chkPreview, "chkPreview");
			this.chkPreview.Checked = true;
			this.chkPreview.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkPreview.Name = "chkPreview";
			this.chkPreview.UseVisualStyleBackColor = true;
			this.chkPreview.CheckedChanged += new System.EventHandler(this.chkPreview_CheckedChanged);
			// 
			// grpFoils
			// 
			this.grpFoils.Controls.Add(this.listViewFoils);
			this.grpFoils.Controls.Add(this.chkUsePrintSequence);
			this.grpFoils.Controls.Add(this.btnUp);
			this.grpFoils.Controls.Add(this.btnDown);
			resources.ApplyResources(this.grpFoils, "grpFoils");
			this.grpFoils.Name = "grpFoils";
			this.grpFoils.TabStop = false;
			// 
			// grpPreview
			// 
			this.grpPreview.Controls.Add(this.chkPreview);
			this.grpPreview.Controls.Add(this.view2DControl);
			resources.ApplyResources(this.grpPreview, "grpPreview");
			this.grpPreview.Name = "grpPreview";
			this.grpPreview.TabStop = false;
			// 
			// view2DControl
			// 
			this.view2DControl.AllowZoom = false;
			resources.ApplyResources(this.view2DControl, "view2DControl");
			this.view2DControl.BackColor = System.Drawing.Color.White;
			this.view2DControl.DisablePainting = false;
			this.view2DControl.DrawGraphics = false;
			this.view2DControl.HideLineWidth = false;
			this.view2DControl.Name = "view2DControl";
			this.view2DControl.Loaded += new System.EventHandler(this.HandleViewControlLoaded);
			// 
			// PrintingSequenceDialog
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.grpPreview);
			this.Controls.Add(this.grpFoils);
			this.Name = "PrintingSequenceDialog";
			this.FinishedDialog += new Torvolio.CyGUI.Base.CyFinishDialogEventHandler(this.HandleFinishedDialog);
			this.Controls.SetChildIndex(this.grpFoils, 0);
			this.Controls.SetChildIndex(this.grpPreview, 0);
			this.grpFoils.ResumeLayout(false);
			this.grpFoils.PerformLayout();
			this.grpPreview.ResumeLayout(false);
			this.grpPreview.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.view2DControl)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
