/*
 * Keeps a tree of the open documents in step with the document manager and with edits to each
 * document's buildings, stories and foils. It also runs the toolbar commands on the tree's active
 * node. The constructor subscribes to the manager's document and view events, and Dispose
 * unsubscribes them. OnDocumentLoaded and OnDocumentCreated hook each document's base-object and
 * copy-to-foil events. Modifications reported by a document, including its undo and redo, are
 * applied back to the building model before the document node is refreshed. The boolean fields
 * form a shared protocol: loading, creation, active-document switching and node activation each
 * set a flag, so that the events fired meanwhile do not refresh or reselect the tree a second
 * time.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;

using Infragistics.Shared;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinEditors;

using Torvolio.PrilaZo.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.ViewCategories;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;

using DocumentDialogs;

using Application = Torvolio.CyCore.Application;

namespace Torvolio.DalbeNia
{
	/// <summary>
	/// The document viewer displays the documents, its views and it's
	/// representation states in a hierarchical tree structure. 
	/// </summary>
	[ToolboxItem(true)]
	public partial class DocumentViewer : UserControl, ISupportInitialize
	{
		#region Designer

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private Infragistics.Win.UltraWinTree.UltraTree tree;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsManager toolbarsManager;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea topDockArea;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea bottomDockArea;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea leftDockArea;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea rightDockArea;

		private ViewerToolbarFlags toolbarFlags;
		/// <summary>
		/// Set by OnDocumentLoading and cleared by OnDocumentLoaded or OnDocumentCreated; while it
		/// is set, active-document, view and foil changes are ignored.
		/// </summary>
		private bool isDocumentLoading;
		/// <summary>
		/// Set when a document is created and cleared by the next ViewCreated. In between,
		/// base-object modifications are ignored and an active-document change only adds the node.
		/// </summary>
		private bool isDocumentCreated;
		/// <summary>
		/// Set at the end of a real active-document switch and cleared by the next active-view
		/// change, so that this view change does not refresh the node a second time.
		/// </summary>
		private bool isActiveDocumentChanging;
		/// <summary>
		/// Suppresses OnActiveViewFoilChanged and OnTreeAfterSelect while the viewer itself changes
		/// stories, foils or the current node.
		/// </summary>
		private bool isUpdating;
		/// <summary>
		/// Set only around the SetCurrent command, so that OnViewVisibilityChanged skips the events
		/// fired by activating the node.
		/// </summary>
		private bool forceFoilSelection;
		/// <summary>
		/// The one copy-to-foil dialog, reused by every CopyFoil call; its source and selection
		/// options are overwritten before each showing.
		/// </summary>
		private FoilTransferData copyFoilDialog;
		/// <summary>
		/// Buttons added for custom tasks. Each button's Tag carries the owning document's guid,
		/// which OnDocumentClosed uses to remove the buttons of a closing document.
		/// </summary>
		private Dictionary<CustomTask, ButtonTool> customTaskButtons = new Dictionary<CustomTask, ButtonTool>();

		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if(components != null) 
					components.Dispose();

				//unregister all cyCore-events
				Application.DocManager.DocumentLoading -= new DocumentCancelEventHandler(OnDocumentLoading);
				// Removing a newly created delegate works because delegates compare equal when
				// they have the same target and method.
				Application.DocManager.DocumentLoaded -= new DocumentEventHandler(OnDocumentLoaded);
				Application.DocManager.DocumentCreated -= new DocumentEventHandler(OnDocumentCreated);
				Application.DocManager.DocumentClosed -= new DocumentEventHandler(OnDocumentClosed);
				Application.DocManager.DocumentWritten -= new DocumentEventHandler(OnDocumentWritten);
				Application.DocManager.ViewCreated -= new ViewEventHandler(OnViewCreated);
				Application.DocManager.ActiveDocumentChanged -= new DocumentEventHandler(OnActiveDocumentChanged);
				Application.DocManager.ActiveViewChanged -= new ViewEventHandler(OnActiveViewChanged);
				Application.DocManager.ActiveViewFoilChanged -= new ViewEventHandler(OnActiveViewFoilChanged);
				Application.DocManager.ViewClosed -= new ViewEventHandler(OnViewClosed);
				Application.DocManager.ViewClosing -= new ViewCancelEventHandler(OnViewClosing);
				Application.DocManager.ViewVisibilityChanged -= new ViewEventHandler(OnViewVisibilityChanged);
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Designer Properties

		[Description("Indicating which toolbar items should not be visible.")]
		[DefaultValue(ViewerToolbarFlags.None)]
		[Category("DocumentViewer")]
		public ViewerToolbarFlags ToolbarFlags
		{
			get { return toolbarFlags; }
			set
			{
				// Assigning the current value returns early; the setter only stores the flags.
				if (toolbarFlags == value)
					return;
				toolbarFlags = value;
			}
		}
		#endregion


		#region ISupportInitialize Members

		public void BeginInit()
		{}
		public void EndInit()
		{}

		#endregion

		#region BaseObject Events

		/// <summary>
		/// Applies a document's base-object notification to the building model, then refreshes that
		/// document's node. For value and undo changes, args.Sender is the replaced object and
		/// args.Data is its replacement.
		/// </summary>
		private void OnDocumentBaseObjectModified(Document doc, BaseObjectEventArgs args)
		{
			// Modifications fired while a new document is still being built, before its first view
			// exists, are not mirrored.
			if (isDocumentCreated)
				return;

			if (args.Description == BaseObjectEventDescription.Added)
			{
				//FoilAdded
				if (args.Sender is BBuilding || args.Sender is BStory || args.Sender.GetType().IsSubclassOf(typeof(BFoil)))
				{
					// IsSubclassOf is false for BFoil itself, so only derived foil types, stories
					// and buildings trigger a refresh.
					RefreshDocumentNode(doc);
				}
			}
			else if (args.Description == BaseObjectEventDescription.Removed)
			{
				//FoilRemoved
				if (args.Sender is BBuilding || args.Sender is BStory || args.Sender.GetType().IsSubclassOf(typeof(BFoil)))
				{
					// isUpdating makes OnActiveViewFoilChanged and OnTreeAfterSelect skip the
					// events fired meanwhile. A removed foil is not made the views' active foil:
					// its story has already made another one current.
					isUpdating = true;
					BFoil foil = args.Sender as BFoil;
					if (foil != null)
					{
						// The story resolved from the removed foil becomes its building's current
						// story.
						BStory story = AECManager.GetStoryFromFoil(foil.Document, foil);
						if (story != null)
						{
							BBuilding building = story.Parent as BBuilding;
							if (building != null)
							{
								building.CurrentStory = story;
							}
						}
					}
					RefreshDocumentNode(doc);
					isUpdating = false;
				}
			}
			else if (args.Description == BaseObjectEventDescription.ValuesChanged || args.Description == BaseObjectEventDescription.ObjectUndoChanged) // the document's undo change
			{
				#region FoilSetCurrent
				// This event only for
				//-Foils
				//-Stories
				//-Buildings
				//-Views
				if (args.Sender is BView)
				{
					// A view change only needs the node and its check marks redrawn; the return
					// skips the model updates below.
					RefreshDocumentNode(doc);
					UpdateCheckStates(doc);
					return;
				}
				if (args.Sender is BFoil)	//ActiveFoil
				{
					// The old foil is swapped for the new one inside its story with UndoMode.None,
					// so the swap adds no undo step of its own.
					BFoil oldFoil = args.Sender as BFoil;
					BFoil newFoil = args.Data as BFoil;
					if (newFoil != null)
					{
						BStory story = AECManager.GetStoryFromFoil(doc, oldFoil);
						if (story != null)
						{
							story.RemoveFoil(oldFoil, true, Document.UndoMode.None);
							story.AddFoil(newFoil);
						}
						// Set ActiveFoil
						foreach (IView view in doc.Views)
						{
							// Every view of the document moves to the new foil, not only the
							// active view.
							view.ViewMap.ActiveFoil = newFoil;
						}
					}
					RefreshDocumentNode(doc);
					UpdateCheckStates(doc);
				} 
				if (args.Sender is BStory) //CurrentStory
				{
					BStory oldStory = args.Sender as BStory;
					BStory newStory = args.Data as BStory;
					if (newStory != null)
					{
						isUpdating = true;
						BBuilding building = oldStory.Building;
						if (building != null)
						{
							building.RemoveStory(oldStory, true, false);
							// The new story takes over the old story's ReInsertIndex before it is
							// added, which keeps its place among the building's stories.
							newStory.ReInsertIndex = oldStory.ReInsertIndex;
							building.AddStory(newStory);

							BEnvironment env = building.Parent as BEnvironment;
							if (env != null && env.Terrain.TerrainObject != null)
							{
								//if story is under ground and newStory should be aboveground or vice versa
								double oldTop = oldStory.Level + oldStory.Height;
								double newTop = newStory.Level + newStory.Height;
								// The terrain is rebuilt when either story straddles the terrain
								// top. For example, with TopLevel 0 and an old story at Level -3
								// and Height 3, oldTop is 0, and -3 < 0 with 0 >= 0 triggers the
								// rebuild.
								if ((oldStory.Level < env.Terrain.TopLevel && oldTop >= env.Terrain.TopLevel)
									|| (newStory.Level < env.Terrain.TopLevel && newTop >= env.Terrain.TopLevel))
								{
									env.Terrain.TerrainObject.Rebuild(false);
								}
							}
							// Set ActiveFoil
							foreach (IView view in doc.Views)
							{
								view.ViewMap.ActiveFoil = newStory.CurrentFoil;
							}
							RefreshDocumentNode(doc);
							isUpdating = false;
						}
					}
				}
				//CurrentBuilding
				BBuilding oldBuild = args.Sender as BBuilding;
				if (oldBuild != null)
				{
					BEnvironment env = oldBuild.Parent as BEnvironment;
					if (env != null)
					{
						// The replaced building leaves the environment; the building that takes its
						// place is listed by the document's undo insert.
						env.RemoveBuilding(oldBuild);
					}
					// Set ActiveFoil
					foreach (IView view in doc.Views)
					{
						// The building still present in the environment supplies its current
						// story's current foil as the views' active foil.
						view.ViewMap.ActiveFoil = oldBuild.CurrentStory.CurrentFoil;
					}
					RefreshDocumentNode(doc);
				}
				#endregion
			}
			else if (args.Description == BaseObjectEventDescription.ObjectRemoved || args.Description == BaseObjectEventDescription.ObjectUndoRemoved) // the document's undo removal
			{
				#region ObjectRemoved
				// Removal and undo removal: buildings leave their environment and stories leave
				// their building. The branches test each type in turn, not as alternatives.
				BBuilding oldBuild = args.Sender as BBuilding;
				if (oldBuild != null)
				{
					BEnvironment env = oldBuild.Parent as BEnvironment;
					if (env != null)
						env.RemoveBuilding(oldBuild);
					RefreshDocumentNode(doc);
				}
				BStory oldStory = args.Sender as BStory;
				if (oldStory != null)
				{
					oldStory.Building.RemoveStory(oldStory, true);
					RefreshDocumentNode(doc);
				}
				BFoilAEC oldFoil = args.Sender as BFoilAEC;
				if (oldFoil != null)
				{
					// Redo of a layer's deletion takes it out of its story again.
					oldFoil.Story.RemoveFoil(oldFoil, true, Document.UndoMode.None);
					bool callRebuildEnv = true;
					// When the story has no Foil left but another BFoilAEC in the document group
					// still belongs to it, the terrain rebuild and refresh are skipped. For
					// example, a story with two layers loses one: the other is found, so
					// callRebuildEnv becomes false.
					if (oldFoil.Story.Foil == null)
					{
						foreach (BFoil foil in doc.DocumentGroup.BaseObjectList)
						{
							BFoilAEC fa = foil as BFoilAEC;
							if (fa != null && fa.Story == oldFoil.Story)
							{
								callRebuildEnv = false;
								break;
							}
						}
					}
					if (callRebuildEnv)
					{
						BEnvironment env = AECManager.GetEnvironment(doc);
						if (env != null && env.Terrain.TerrainObject != null)
						{
							env.Terrain.TerrainObject.Rebuild(false);
						}
						RefreshDocumentNode(doc);
					}
				}
				#endregion
			}
			else if (args.Description == BaseObjectEventDescription.ObjectAdded || args.Description == BaseObjectEventDescription.ObjectUndoInserted) // the document's undo insert
			{
				#region ObjectAdded
				// Addition and undo insert: the building rejoins its environment and every view
				// jumps to its current story's current foil.
				BBuilding build = args.Sender as BBuilding;
				if (build != null)
				{
					BEnvironment env = build.Parent as BEnvironment;
					if (env != null)
					{
						env.AddBuilding(build);
					}
					// Set ActiveFoil
					foreach (IView view in doc.Views)
					{
						view.ViewMap.ActiveFoil = build.CurrentStory.CurrentFoil;
					}
					RefreshDocumentNode(build.Document);
				}
				BStory story = args.Sender as BStory;
				if (story != null)
				{
					// The story is only re-added if its building does not already list it, so a
					// repeated notification cannot list it twice.
					if (!story.Building.Stories.Contains(story))
					{
						story.Building.AddStory(story);
					}
					BEnvironment env = AECManager.GetEnvironment(doc);
					if (env != null && env.Terrain.TerrainObject != null)
					{
						env.Terrain.TerrainObject.Rebuild(false);
					}
					// Set ActiveFoil
					foreach (IView view in  story.Document.Views)
					{
						view.ViewMap.ActiveFoil = story.CurrentFoil;
					}
					RefreshDocumentNode(story.Document);
				}
				// Undo of a layer's deletion puts it back into its story.
				BFoilAEC foil = args.Sender as BFoilAEC;
				if (foil != null && foil.Story != null)
				{
					foil.Story.AddFoil(foil);
					RefreshDocumentNode(doc);
				}
				#endregion
			}
		}
		#endregion

		#region DocumentManager Events

		/// <summary>
		/// Marks a load in progress; the tree node is added only once OnDocumentLoaded runs.
		/// </summary>
		private void OnDocumentLoading(DocumentCancelEventArgs e)
		{
			isDocumentLoading = true;
		}
		private void OnDocumentLoaded(DocumentEventArgs e)
		{
			isDocumentLoading = false;
			AddDocumentNode(e.Document);
			// A loaded document gets the base-object, copy-to-foil and visible-foils hooks. A
			// created document gets only the base-object hook here, and its views are hooked as
			// OnViewCreated sees them.
			e.Document.DocumentBaseObjectModified += new Document.DocumentBaseObjectEventHandler(OnDocumentBaseObjectModified);
			e.Document.CopyToFoil += new EventHandler(OnCopyToFoil);
			foreach (IView view in e.Document.Views)
			{
				ViewMapGeo vMap = view.ViewMap as ViewMapGeo;
				if (vMap != null)
				{
					vMap.VisibleFoilsChanged += new EventHandler(OnVisibleFoilsChanged);
				}
			}
		}
		/// <summary>
		/// A created document's node is added by the following OnActiveDocumentChanged, which
		/// checks isDocumentCreated.
		/// </summary>
		private void OnDocumentCreated(DocumentEventArgs e)
		{
			isDocumentLoading = false;
			isDocumentCreated = true;
			e.Document.DocumentBaseObjectModified += new Document.DocumentBaseObjectEventHandler(OnDocumentBaseObjectModified);
		}
		private void OnDocumentClosed(DocumentEventArgs e)
		{
			// With documents still open, only this document's node goes; otherwise the whole tree
			// is cleared and the toolbars are updated for an empty selection.
			if (Application.DocList.Count > 0)
			{
				RemoveDocumentNode(e.Document);
			}
			else
			{
				tree.Nodes.Clear();
				UpdateToolbarsForSelection();
			}
			e.Document.DocumentBaseObjectModified -= new Document.DocumentBaseObjectEventHandler(OnDocumentBaseObjectModified);
			// Matching buttons are collected first, because removing entries from the dictionary
			// while enumerating it would throw.
			List<KeyValuePair<CustomTask, ButtonTool>> items = new Torvolio.PrilaZo.Collections.BaseList<KeyValuePair<CustomTask, ButtonTool>>();
			foreach (KeyValuePair<CustomTask, ButtonTool> kvp in customTaskButtons)
			{
				Guid tag;
				// Buttons whose tag does not parse as a guid are kept.
				if (Guid.TryParse(kvp.Value.Tag.ToString(), out tag))
				{
					if (e.Document.DocumentGuid.Equals(tag))
					{
						items.Add(kvp);
					}
				}
			}
			foreach (KeyValuePair<CustomTask, ButtonTool> item in items)
			{
				customTaskButtons.Remove(item.Key);
				toolbarsManager.Tools.Remove(item.Value);
			}
		}
		/// <summary>
		/// The first view of a new document ends the creation phase, so base-object modifications
		/// are mirrored from then on.
		/// </summary>
		private void OnViewCreated(ViewEventArgs e)
		{
			isDocumentCreated = false;
			ViewMapGeo vMap = e.View.ViewMap as ViewMapGeo;
			if (vMap != null)
			{
				vMap.VisibleFoilsChanged += new EventHandler(OnVisibleFoilsChanged);
			}
		}
		private void OnVisibleFoilsChanged(object sender, EventArgs args)
		{
			Document doc;
			ViewMapGeo vMap = sender as ViewMapGeo;
			// The document is reached through the view map's ViewFoil. Senders that are not
			// ViewMapGeo, or that have no view foil, are ignored.
			doc = (vMap != null) ? vMap.ViewFoil?.Document : null;
			if (doc != null)
			{
				RefreshDocumentNode(doc);
			}
		}
		private void OnDocumentWritten(DocumentEventArgs e)
		{
			UltraTreeNode docNode = FindDocumentNode(e.Document);
			if (docNode != null)
			{
				// The node key holds the document guid. When writing the document changed its
				// guid, the key is updated and the node rebuilt.
				Guid oldGuid = new Guid(docNode.Key);
				if (!oldGuid.Equals(e.Document.DocumentGuid))
				{
					docNode.Key = e.Document.DocumentGuid.ToString();
					RebuildDocumentNode(e.Document, docNode);
				}
			}
		}
		private void OnActiveDocumentChanged(DocumentEventArgs e)
		{
			if (isDocumentLoading)
				return;

			// During creation the node is added without the lookup, and isActiveDocumentChanging
			// stays clear.
			if (isDocumentCreated)
			{
				//if just the document is loaded
				AddDocumentNode(e.Document);
				return;
			}
			if (FindDocumentNode(e.Document) == null)
			{
				AddDocumentNode(e.Document);//the tree is newly created
			}
			else
			{
				RefreshDocumentNode(e.Document);
			}
			isActiveDocumentChanging = true;
		}
		private void OnActiveViewChanged(ViewEventArgs e)
		{
			if (!isDocumentCreated && !isActiveDocumentChanging && !isDocumentLoading)
			{
				RefreshDocumentNode(e.View.Document);
			}
			isActiveDocumentChanging = false;
		}
		/// <summary>
		/// Checks and shows the tree node of the view's new active foil, then selects the document
		/// node for the view manager.
		/// </summary>
		private void OnActiveViewFoilChanged(ViewEventArgs e)
		{
			if (isDocumentCreated || isActiveDocumentChanging || isDocumentLoading || isUpdating)
				return;
			if (e.View == null)
				return;

			BFoil foil = e.View.ActiveFoil;
			if (foil == null)
				return;
			UltraTreeNode docNode = FindDocumentNode(foil.Document);
			if (docNode == null)
				return;

			UltraTreeNode pdFoilNode;
			pdFoilNode = FindNodeByTagRecursive(docNode, foil, true);

			// A foil without a node (for example one just added) causes a full tree rebuild and a
			// second search.
			if (pdFoilNode == null)
			{
				RebuildDocumentTree();
				pdFoilNode = FindNodeByTagRecursive(docNode, foil, true);
			}

			// An unchecked foil is checked and made visible in the view, because the active foil
			// has to be shown.
			if (pdFoilNode != null && pdFoilNode.CheckedState == CheckState.Unchecked)
			{
				pdFoilNode.CheckedState = CheckState.Checked;
				SetFoilVisibility(foil, e.View.ViewMap.ViewMan, true);
			}
			SelectDocumentNode(e.View.ViewMap.ViewMan, docNode);
		}
		private void OnViewClosed(ViewEventArgs e)
		{
			// The node is only refreshed while the document still has views left.
			if (e.View.Document.Views.Count > 0)
				RefreshDocumentNode(e.View.Document);
			ViewMapGeo viewMap = e.View.ViewMap as ViewMapGeo;
			if (viewMap != null)
			{
				viewMap.VisibleFoilsChanged -= new EventHandler(OnVisibleFoilsChanged);
			}
		}
		private void OnViewClosing(ViewCancelEventArgs e)
		{
			IHideableView view = e.View.ViewMap?.ViewMan as IHideableView;
			if (view != null)
			{
				// When this is not the last visible view and the application is not closing, the
				// view form is hidden, the view is marked hidden and the visibility event is fired
				// for the tree.
				if (e.View.Document.VisibleViewCount > 1 && !Torvolio.CyCore.Application.MDIParent.IsApplicationClosing)
				{
					e.View.ViewMap.ViewForm.Hide();
					view.IsHidden = true;
					(Application.DocManager as DocumentManager)?.FireViewVisibilityChanged(new ViewEventArgs(e.View));
				}
			}
		}
		private void OnViewVisibilityChanged(ViewEventArgs e)
		{
			if (e.View == null || forceFoilSelection) return;
			UltraTreeNode docNode = FindDocumentNode(e.View.Document);
			if (docNode == null) return;
			// The check marks under the document node are updated, then synced with the view
			// manager.
			UpdateCheckedStates(e.View.ViewMap.ViewMan, docNode);
			SyncCheckedNodes(e.View.ViewMap.ViewMan, docNode);
		}
		#endregion
		#region ActionToolList

		private void OnToolClick(object sender, ToolClickEventArgs e)
		{
			// Refresh is the only command that works without an active node.
			if (e.Tool.Key == "Refresh")
			{
				RebuildDocumentTree();
				return;
			}
			if (tree.ActiveNode != null)
			{
				UltraTreeNode currentNode = tree.ActiveNode;
				switch (e.Tool.Key)
				{
					#region Generic Nodes

					case "Rename":
						{
							currentNode.BeginEdit();
							break;
						}
					case "CloseDocument":
						{
							CloseDocumentNode(currentNode);
							break;
						}
					case "CloseView":
						{
							CloseViewNode(currentNode);
							break;
						}
					case "SetCurrent":
						{
							// Both flags stay set while the node is activated and expanded, so the
							// foil, selection and visibility events fired meanwhile do not act on
							// the tree again.
							isUpdating = true;
							forceFoilSelection = true;
							ActivateNode(currentNode);
							currentNode.ExpandAll(ExpandAllType.OnlyNodesWithChildren);
							forceFoilSelection = false;
							isUpdating = false;
							break;
						}
					case "Properties":
						{
							EditNodeProperties(currentNode);
							break;
						}
					case "Delete":
						{
							RemoveTreeItem(currentNode);
							break;
						}

					#endregion
					#region building nodes
					case "NewBuilding":
						{
							AddNewBuilding(currentNode);
							break;
						}
					case "NewApartment":
						{
							AddApartment(currentNode);
							break;
						}
					case "NewStoryAbove":
						{
							InsertStory(currentNode, true);
							break;
						}
					case "NewStoryBelow":
						{
							InsertStory(currentNode, false);
							break;
						}
					case "NewApartmentView":
						{
							CreateApartmentView(currentNode);
							break;
						}
					case "NewCategory":
						{
							CreateViewCategory(currentNode);
							break;
						}
					case "RemoveCategory":	
						{
							RemoveViewCategory(currentNode);
							break;
						}
					case "RemoveFromCategory":	
						{
							RemoveViewFromCategory(currentNode);
							break;
						}
					case "BuildingMoveUp":
						{
							MoveBuilding(currentNode, true);
							break;
						}
					case "BuildingMoveDown":
						{
							MoveBuilding(currentNode, false);
							break;
						}
					case "BuildingSortAscending":
						{
							SortBuildings(currentNode, true);
							break;
						}
					case "BuildingSortDescending":
						{
							SortBuildings(currentNode, false);
							break;
						}

					#endregion
					#region Foil nodes

					case "NewFoil":
						{
							AddFoil(currentNode, null);
							break;
						}
					case "CopyFoilSelected":
						{
							CopyFoil(true);
							break;
						}
					case "CopyFoil":
						{
							CopyFoil(false);
							break;
						}
					case "Color2DRep":
						{
							ViewManTopView viewMan = Application.ActiveViewMan as ViewManTopView;
							if (viewMan != null)
							{
								// Only available when the active view manager is a top view; other
								// views do nothing.
								AECManager.StartFoilFillPropertiesDlg(viewMan, currentNode.Tag as BFoilAEC);
							}
							break;
						}
					case "FoilMoveUp":
						{
							MoveFoil(currentNode, true);
							break;
						}
					case "FoilMoveDown":
						{
							MoveFoil(currentNode, false);
							break;
						}
					case "FoilSortAscending":
						{
							SortFoils(currentNode, true);
							break;
						}
					case "FoilSortDescending":
						{
							SortFoils(currentNode, false);
							break;
						}
					case "ViewMoveUp":
						{
							MoveViewNode(currentNode, true);
							break;
						}
					case "ViewMoveDown":
						{
							MoveViewNode(currentNode, false);
							break;
						}
					#endregion

					#region categories
					case "CategoryMoveUp":
						{
							MoveCategoryNode(currentNode, true);
							break;
						}
					case "CategoryMoveDown":
						{
							MoveCategoryNode(currentNode, false);
							break;
						}
					#endregion
					#region prodfoil
					case "ApartmentMoveUp":
						{
							MoveApartmentNode(currentNode, true);
							break;
						}
					case "ApartmentMoveDown":
						{
							MoveApartmentNode(currentNode, false);
							break;
						}
					#endregion

					default:
						// Check ViewMoveToCategory
						IView view = currentNode.Tag as IView;

						// Keys not matched above may name a view category or a custom task button.
						// The key is checked against both, in that order.
						if (view != null && Application.ActiveDocument.ViewCategories.Exists(t => t.ViewCategoryName == e.Tool.Key))
						{
                            // Remove View from old ViewCategory
                            ViewCategory removeViewCat = Application.ActiveDocument.ViewCategories.Find(t => t.ViewGuidList.Contains(view.ViewGuid));
                            // A view is taken out of the first category holding it only when a
                            // category has the tool key as text; other keys leave it where it is.
                            removeViewCat?.ViewGuidList.Remove(view.ViewGuid);
                            // Add View to new ViewCategory
							ViewCategory newViewCat = Application.ActiveDocument.ViewCategories.Find(t => t.ViewCategoryName == e.Tool.Key);
							// If the key names no category, nothing is added.
							newViewCat?.ViewGuidList.Add(view.ViewGuid);

							RefreshDocumentNode(Application.ActiveDocument);
						}

						// Evaluate Custom Tools
						foreach (var customTask in customTaskButtons)
						{
							// Custom task buttons are keyed by their ButtonGuid text, and every
							// task whose guid matches the key has its OnClick raised.
							if (customTask.Key.ButtonDescription.ButtonGuid.ToString() == e.Tool.Key)
							{
								EventHandler onClick = customTask.Key.OnClick;
								if (onClick != null) onClick(this, new EventArgs());
							}
						}
						break;
				}
			}
		}

		/// <summary>
		/// Copies objects from the first selected foil node into the foil chosen in the dialog,
		/// either all objects or only the selected ones. If no object passes the filters, nothing
		/// is copied.
		/// </summary>
		private void CopyFoil(bool copyOnlySelected)
		{
			BFoilAEC sourceFoil = tree.SelectedNodes[0].Tag as BFoilAEC;
			if (sourceFoil == null)
				return;

			copyFoilDialog.SourceFoil = sourceFoil;
			copyFoilDialog.CopyOnlySelected = copyOnlySelected;

			//currentfoil could have changed during dialog closing
			BFoil prevActiveFoil = Application.ActiveFoil;
			// The active node is set to the active foil's node before and after the dialog,
			// because the current foil can change while the dialog closes.
			tree.ActiveNode = FindNodeForFoil(tree.Nodes, prevActiveFoil);
			if (copyFoilDialog.ShowDialog() != DialogResult.OK)
				return;

			tree.ActiveNode = FindNodeForFoil(tree.Nodes, prevActiveFoil);
			if (copyFoilDialog.NewFoil)
			{
				// A new target foil is added next to the active foil, under the same parent node.
				// An existing target foil is activated instead.
				AddFoil(tree.ActiveNode.Parent, copyFoilDialog.TargetFoil);
			}

			Document doc = Torvolio.CyCore.Application.ActiveDocument;
			if (!copyFoilDialog.NewFoil)
			{
				ActivateFoil(copyFoilDialog.TargetFoil);
			}
			AECManager.GetEnvironment(Torvolio.CyCore.Application.ActiveDocument);

			BaseObjectCollList bol = new BaseObjectCollList();

			foreach (IBaseObject ib in copyFoilDialog.SourceFoil.BaseObjectList)
			{
				// Rooms and base floors are never copied.
				if (ib is BRoom)
					continue;

				if (ib is BaseFloor)
					continue;

				if (copyOnlySelected)
				{
					if (!ib.IsSelected)
					{
						AECElement aec = ib as AECElement;
						// if aec and part of aec is selected -> don´t continue
						if (aec == null || aec.Parent == null || !aec.Parent.IsSelected)
						{
							// When only the selection is copied, an unselected object is kept only
							// if it is an AEC element whose parent is selected.
							continue;
						}
					}
				}
				if ((ib.IsMutableBy(Modifications.Move) || ib.IsMutableBy(Modifications.RotateZ))
					&& (ib as BaseObject).GetMutationParent((Modifications.RotateZ | Modifications.Move)) != null)
				{
					// Objects that can move or rotate and have a mutation parent for these changes
					// are left out.
					continue;
				}
				AECElement el = ib as AECElement;
				if (el != null && el.IsPartOfTree)
				{
					continue;
				}
				if (copyFoilDialog.ExcludedTypes.Contains(ib.GetType()))
				{
					continue;
				}
				bol.Add(ib);
			}
			if (bol.Count == 0)
			{
				return;
			}
			// The filtered list, the document, the source foil and the target foil are passed on
			// together.
			AECManager.CopyFoil(
				doc,
				bol,
				copyFoilDialog.SourceFoil,
				copyFoilDialog.TargetFoil);
		}

		/// <summary>
		/// Depth-first, pre-order search comparing Tag by reference; returns null when no node
		/// carries the foil.
		/// </summary>
		private UltraTreeNode FindNodeForFoil(
			TreeNodesCollection nodeCollection,
			BFoil foil)
		{
			foreach (UltraTreeNode node in nodeCollection)
			{
				if (node.Tag == foil)
					return node;

				UltraTreeNode child = FindNodeForFoil(node.Nodes, foil);
				if (child != null)
					return child;
			}
			return null;
		}


		#endregion
		#region MyPrivate Events
		private void OnTreeMouseDown(object sender, MouseEventArgs e)
		{
			if (e.Button != MouseButtons.Right)
				return;
			// A right click selects and activates the node under the pointer first, so the toolbar
			// state matches the node the menu will act on.
			UltraTreeNode node = tree.GetNodeFromPoint(new Point(e.X, e.Y));
			if (node != null)
			{
				node.Selected = true;
				tree.ActiveNode = node;
				UpdateToolbarsForSelection();
			}
		}
		private void OnTreeKeyDown(object sender, EventArgs e)
		{
			// Activates the first selected node when Control is held, whichever key was pressed.
			if (tree.SelectedNodes != null && tree.SelectedNodes.Count > 0 && (ModifierKeys & Keys.Control) == Keys.Control)
				ActivateNode(tree.SelectedNodes[0]);
		}
		private void OnTreeDoubleClick(object sender, EventArgs e)
		{
			EditNodeProperties(tree.ActiveNode);
		}

		private void OnTreeAfterSelect(object sender, SelectEventArgs e)
		{
			if (isUpdating)
				return;
			// Deselections (an empty NewSelections) leave the toolbar state unchanged.
			if (e.NewSelections.Count == 0)
				return;
			UpdateToolbarsForSelection();
		}
		private void OnNodeBeforeExpand(object sender, NodeEventArgs e)
		{
		}
		private void OnNodeAfterExpand(object sender, NodeEventArgs e)
		{
		}
		#endregion

		#region OnCopyToFoil
		void OnCopyToFoil(object sender, EventArgs e)
		{
			// Copy requests raised by a document always copy only the selected objects.
			CopyFoil(true);
		}
		#endregion
		#region Ctors
		public DocumentViewer()
		{
			// Manager events are subscribed after InitializeComponent, so the tree exists before
			// any handler runs.
			InitializeComponent();
			Application.DocManager.DocumentLoading += new DocumentCancelEventHandler(OnDocumentLoading);
			Application.DocManager.DocumentLoaded += new DocumentEventHandler(OnDocumentLoaded);
			Application.DocManager.DocumentCreated += new DocumentEventHandler(OnDocumentCreated);
			Application.DocManager.DocumentClosed += new DocumentEventHandler(OnDocumentClosed);
			Application.DocManager.DocumentWritten += new DocumentEventHandler(OnDocumentWritten);
			Application.DocManager.ViewCreated += new ViewEventHandler(OnViewCreated);
			Application.DocManager.ActiveDocumentChanged += new DocumentEventHandler(OnActiveDocumentChanged);
			Application.DocManager.ActiveViewChanged += new ViewEventHandler(OnActiveViewChanged);
			Application.DocManager.ActiveViewFoilChanged += new ViewEventHandler(OnActiveViewFoilChanged);
			Application.DocManager.ViewClosed += new ViewEventHandler(OnViewClosed);
			Application.DocManager.ViewClosing += new ViewCancelEventHandler(OnViewClosing);
			Application.DocManager.ViewVisibilityChanged += new ViewEventHandler(OnViewVisibilityChanged);
		}
		#endregion
	}
}
