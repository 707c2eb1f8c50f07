#define REMEMBERVIEWSELECTION
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinTree;
using Torvolio.CyCore;
using Torvolio.CyCore.ViewCategories;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.DalbeNia
{
    public partial class DocumentViewer: UserControl, ISupportInitialize
    {
        private void UpdateCheckedStates(ViewMan viewMan, Infragistics.Win.UltraWinTree.UltraTreeNode docNode)
		{
			Document aecDoc = docNode.Tag as Document;
			if (null==aecDoc)
				return;
			BEnvironment aecEnv = AECManager.GetEnvironment(aecDoc);
			if (null==aecEnv)
				return;
			if (null==viewMan) {
				IViewMap viewMap = Application.ActiveViewMap;
				if (null == viewMap)
					return;
				viewMan = viewMap.ViewMan;
			}
			isUpdating = true;

			//
			//	Check	new views
			//
			foreach (Infragistics.Win.UltraWinTree.UltraTreeNode NodeList in docNode.Nodes) {
				if (NodeList.Tag is ViewCollList) {
					foreach (Infragistics.Win.UltraWinTree.UltraTreeNode ViewCategoryNode in NodeList.Nodes) {
						if (ViewCategoryNode.Tag is ViewCategory) {
							Boolean hasChecked = false;
							foreach (Infragistics.Win.UltraWinTree.UltraTreeNode ViewNode in ViewCategoryNode.Nodes) {
								IView view = ViewNode.Tag as IView;
								if (null != view) {
									ViewNode.CheckedState = GetViewCheckState(view);
									if (ViewNode.CheckedState==System.Windows.Forms.CheckState.Checked)
										hasChecked = true;
								}
							}
							ViewCategoryNode.CheckedState = hasChecked ? System.Windows.Forms.CheckState.Checked : System.Windows.Forms.CheckState.Unchecked;
						}
						IView view2 = ViewCategoryNode.Tag as IView;
						if (null != view2)
							ViewCategoryNode.CheckedState = GetViewCheckState(view2);
					}
				}
			}

			//
			//	Foil shells - 1st pass
			// 	lets all checked nodes appear in normal color
			//
			#region Foil shells - 1st pass
			bool hasCheckedFoilShells = false;
			foreach (Infragistics.Win.UltraWinTree.UltraTreeNode fsNode in docNode.Nodes) {
				BFoilShell foilShell = fsNode.Tag as BFoilShell;
				if (null != foilShell) {
					if (fsNode.CheckedState==System.Windows.Forms.CheckState.Unchecked && !viewMan.ViewVisibilities.ExcludedFoils.Contains(foilShell))
						fsNode.CheckedState = System.Windows.Forms.CheckState.Checked;
					if (fsNode.CheckedState==System.Windows.Forms.CheckState.Checked && viewMan.ViewVisibilities.ExcludedFoils.Contains(foilShell))
						fsNode.CheckedState = System.Windows.Forms.CheckState.Unchecked;

					if (fsNode.CheckedState==System.Windows.Forms.CheckState.Checked && fsNode.Override.NodeAppearance.ForeColor==IndianRedColor) {
						hasCheckedFoilShells = true;
						continue;
					}
					foreach (Infragistics.Win.UltraWinTree.UltraTreeNode vsNode in fsNode.Nodes) {
						if (vsNode.CheckedState==System.Windows.Forms.CheckState.Checked && vsNode.Override.NodeAppearance.ForeColor==IndianRedColor) {
							hasCheckedFoilShells = true;
							ApplyNodeStyle(fsNode, Application.ActiveDocument!=null && Application.ActiveFoil==vsNode.Tag);
							break;
						}
					}
					foreach (Infragistics.Win.UltraWinTree.UltraTreeNode vsNode in fsNode.Nodes) {
						if (fsNode.CheckedState==System.Windows.Forms.CheckState.Unchecked)
							DisableNode(vsNode);
						else
							ApplyNodeStyle(vsNode, Application.ActiveDocument!=null && Application.ActiveFoil==vsNode.Tag);
					}
				}
			}
			#endregion
			//
			// BuildingNodes - 2nd pass
            //
			#region BuildingNodes - 2nd pass
            bool storiesSelected = false; // needed when we cleaning the 'some stories are checked' flags in SectionShellsNodes
			BBuilding activeBuilding = GetCurrentBuilding(aecEnv);
			foreach (Infragistics.Win.UltraWinTree.UltraTreeNode bldgNode in docNode.Nodes) {
				BBuilding building = bldgNode.Tag as BBuilding;
				if (null!=building) {
					bool buildingIsActive = building==activeBuilding;
					bool buildingIsChecked = BuildingHasViewStory(viewMan, building);

					if (buildingIsChecked) {
						// AEC building(bldg)
						storiesSelected=true;
						bldgNode.CheckedState = System.Windows.Forms.CheckState.Checked;
						if (buildingIsActive)
							ApplyNodeStyle(bldgNode, !hasCheckedFoilShells);
					} else {
						bldgNode.CheckedState = System.Windows.Forms.CheckState.Unchecked;
						ApplyNodeStyle(bldgNode, false);
					}

					BStory activeStory = GetActiveStory();
					if (buildingIsActive && activeStory == null)
						activeStory = building.CurrentStory;

					//
					// Storynodes - 3rd pass
					//
					#region Storynodes - 3rd pass
					bool hasActiveStoryVisible=false;
					foreach (Infragistics.Win.UltraWinTree.UltraTreeNode storyNode in bldgNode.Nodes) {
						BStory story = storyNode.Tag as BStory;
						if (null!=story) {
							bool storyIsActive = story==activeStory;
							bool storyIsVisible = StoryHasViewFoil(viewMan, story);
							if (!buildingIsChecked) {
								DisableNode(storyNode);
							} else {
								ApplyNodeStyle(storyNode, !hasCheckedFoilShells && buildingIsActive && storyIsActive);
								storyNode.CheckedState = System.Windows.Forms.CheckState.Unchecked;
								if (storyIsVisible) {
									hasActiveStoryVisible = true;
									storyNode.CheckedState = System.Windows.Forms.CheckState.Checked;
								}
							}
							bool hasVisibleFoil = false;
							bool activeFoilNotVisible = false;
							foreach (Infragistics.Win.UltraWinTree.UltraTreeNode foilNode in storyNode.Nodes) {
								BFoil foil = foilNode.Tag as BFoil;
								if (null!=foil) {
									bool foilIsActive = foil==story.CurrentFoil;
									bool foilIsVisble = IsFoilVisible(viewMan, foil);
#if REMEMBERVIEWSELECTION
									if (!forceFoilSelection && !foilIsVisble) {
										if (foilIsActive) {
											ApplyNodeStyle(foilNode, false);
											activeFoilNotVisible = true;
										}
										foilNode.CheckedState = System.Windows.Forms.CheckState.Unchecked;
									}
#endif
									if (!storyIsVisible) {
										DisableNode(foilNode);
									} else {
										ApplyNodeStyle(foilNode, !hasCheckedFoilShells && buildingIsActive && storyIsActive && foilIsActive && !activeFoilNotVisible);
										foilNode.CheckedState = System.Windows.Forms.CheckState.Unchecked;
										if (foilIsVisble) {
											hasVisibleFoil = true;
											foilNode.CheckedState = System.Windows.Forms.CheckState.Checked;
										}
									}
								}
							}
							if (activeFoilNotVisible) {
								foreach (Infragistics.Win.UltraWinTree.UltraTreeNode foilNode in storyNode.Nodes) {
									if ((foilNode.Tag as BFoil)!=story.CurrentFoil && foilNode.CheckedState==System.Windows.Forms.CheckState.Checked) {
										ActivateFoil(foilNode.Tag as BFoil);
										ApplyNodeStyle(foilNode, true);
										break;
									}
								}
							} else {
								if (!hasVisibleFoil) {
									foreach (Infragistics.Win.UltraWinTree.UltraTreeNode foilNode in storyNode.Nodes) {
										BFoil foil = foilNode.Tag as BFoil;
										if (null!=foil) {
											if (storyIsActive && foil==story.CurrentFoil) {
												ApplyNodeStyle(foilNode, true);
												break;
											}
										}
									}
								}
							}
						}
					}
					//
					// Force a selection of the active story.
					//
					if (!hasActiveStoryVisible) {
						foreach (Infragistics.Win.UltraWinTree.UltraTreeNode storyNode in bldgNode.Nodes) {
							BStory story = storyNode.Tag as BStory;
							if (null!=story) {
								if (buildingIsActive && story==GetActiveStory()) {
									ApplyNodeStyle(storyNode, true);
									DisableNode(storyNode);
									break;
								}
							}
						}
					}
					#endregion
				}
			}
			#endregion
            // clean the Foilshells if no building is checked.
            if (!storiesSelected)
            {
                foreach (Infragistics.Win.UltraWinTree.UltraTreeNode fsNode in docNode.Nodes)
                {
                    if ((fsNode.Tag is Torvolio.CyCore.BFoilShell) && (fsNode.CheckedState==System.Windows.Forms.CheckState.Unchecked))
                        ApplyNodeStyle(fsNode, false);
                }
            }
			isUpdating = false;
		}

		private void UncheckNodes(Infragistics.Win.UltraWinTree.UltraTreeNode parentNode)
		{
            if (parentNode == null)
            {
                foreach (Infragistics.Win.UltraWinTree.UltraTreeNode node in this.tree.Nodes)
                {
                    UncheckNodes(node);
                }
            }
            else
            {
                foreach (Infragistics.Win.UltraWinTree.UltraTreeNode node in parentNode.Nodes)
                {
                    UncheckNodes(node);
                }
                ApplyNodeStyle(parentNode, false);
            }

		}

		/// <summary>
		/// Function updates the View-, Section-, Section-Shell- and View-Category nodes. Only one View/-Section/-Shell/-Category node may be active at a time.  
		/// </summary>
		private void SelectDocumentNode(ViewMan viewMan, Infragistics.Win.UltraWinTree.UltraTreeNode docNode)
		{
            UncheckNodes(null);

            Document viewDoc = docNode.Tag as Document;
			if (null == viewDoc)
				return;

            // do not update the docNode when it has no focus.
            if (viewDoc != Application.ActiveDocument)
                return;

            ApplyNodeStyle(docNode, true);

			BEnvironment aecEnv = AECManager.GetEnvironment(viewDoc);
			if (null == aecEnv)
				return;
			if (null == viewMan) {
				IViewMap viewMap = Application.ActiveViewMap;
				if (null == viewMap)
					return;
				viewMan = viewMap.ViewMan;
			}

			Infragistics.Win.UltraWinTree.UltraTreeNode viewListNode = FindViewsNode(docNode, viewDoc);

			//
			// 1st pass (views): check new views
			//
			if (viewListNode != null) {
				foreach (Infragistics.Win.UltraWinTree.UltraTreeNode NodeList in viewListNode.Nodes) {
					if (NodeList.Tag is ViewCategory) {
						foreach (Infragistics.Win.UltraWinTree.UltraTreeNode ViewCategoryNode in NodeList.Nodes) {
							IView view = ViewCategoryNode.Tag as IView;
							if (null != view) {
								if (view == Application.ActiveView)
									ApplyNodeStyle(ViewCategoryNode, true);
								else {
									ApplyNodeStyle(ViewCategoryNode, false);
								}
							}
						}
					}
					IView view2 = NodeList.Tag as IView;
					if (null != view2) {
						if (view2 == Application.ActiveView)
							ApplyNodeStyle(NodeList, true);
						else {
							ApplyNodeStyle(NodeList, false);
						}
					}
				}
			}

			//
			// 1st pass (foilshells)
			//
			foreach (Infragistics.Win.UltraWinTree.UltraTreeNode fsNode in docNode.Nodes) {
				BFoilShell foilShell = fsNode.Tag as BFoilShell;
				if (null != foilShell) {
					if ((Application.ActiveViewMap.ActiveFoil == foilShell) && (fsNode.CheckedState == CheckState.Checked)) {
						ApplyNodeStyle(fsNode, true);
						viewMan.AdjustVisibility();
						return;
					} else {
						foreach (IBaseObject fsObj in foilShell.BaseObjectList) {
							if (Application.ActiveViewMap.ActiveFoil == fsObj) {
								foreach (Infragistics.Win.UltraWinTree.UltraTreeNode vsNode in fsNode.Nodes) {
									if (vsNode.Tag == fsObj) {
										ApplyNodeStyle(vsNode, true);
										ApplyNodeStyle(fsNode, true);
										viewMan.AdjustVisibility();
										return;
									}
								}
							}
						}
					}
				}
			}

			//
			// 2nd pass: find buildings and foilshells
			//
			bool aecViewSelected = false;
            
			BBuilding activeBuilding = GetCurrentBuilding(aecEnv);
			foreach (Infragistics.Win.UltraWinTree.UltraTreeNode bldgNode in docNode.Nodes) {
                
				BBuilding building = bldgNode.Tag as BBuilding;
				//
				//	Foil shells if no building found.
				//
				if (null==building) {
					BFoilShell foilShell = bldgNode.Tag as BFoilShell;
					if (null!=foilShell && Application.ActiveViewMap.ActiveFoil==foilShell && bldgNode.CheckedState==System.Windows.Forms.CheckState.Checked) {
						ApplyNodeStyle(bldgNode, true);
					}
				} else {
					BStory activeStory=GetActiveStory();
					bool buildingIsChecked = bldgNode.CheckedState==System.Windows.Forms.CheckState.Checked;

					bool buildingIsActive = building==activeBuilding;
					bool hasCheckedStoryNode=false;

					if (buildingIsChecked) {
						if (buildingIsActive) {
							if (activeStory!=null) {
								BFoil activeFoil=Application.ActiveViewMap.ActiveFoil;
								building.CurrentStory=activeStory;
								Application.ActiveViewMap.ActiveFoil=activeFoil;
							}
							ActivateBuilding(building);
						}
						hasCheckedStoryNode = true;
						aecViewSelected=true;
						ApplyNodeStyle(bldgNode, buildingIsActive);
					} else {
						ApplyNodeStyle(bldgNode, false);
					}
                    // set the active story again. Either automatic or semi automatic
					if (buildingIsActive && activeStory != null) {
						BFoil activeFoil=Application.ActiveViewMap.ActiveFoil;
						building.CurrentStory=activeStory;
						Application.ActiveViewMap.ActiveFoil=activeFoil;
					}
					bool hasCheckedStory = false;
					//
					// 3rd pass: find stories and foils
					//
					foreach (Infragistics.Win.UltraWinTree.UltraTreeNode storyNode in bldgNode.Nodes) {
						BStory story = storyNode.Tag as BStory;
						if (null!=story) {
							bool storyNodeIsChecked = storyNode.CheckedState==System.Windows.Forms.CheckState.Checked;
							bool storyIsActive = story==activeStory;
							bool activeStoryChecked = hasCheckedStoryNode;
							if (hasCheckedStoryNode) {
								if (buildingIsChecked & buildingIsActive & storyIsActive & storyNodeIsChecked) {
									ApplyNodeStyle(storyNode, true);
								}
							} else {
								activeStoryChecked=false;
							}
							if (storyNodeIsChecked) {
								hasCheckedStory = true;
							}
							bool hasCheckedFoil = false;
							foreach (Infragistics.Win.UltraWinTree.UltraTreeNode ViewNode in storyNode.Nodes) {
								BFoil foil = ViewNode.Tag as BFoil;
								if (null!=foil) {
									bool foilNodeIsChecked = ViewNode.CheckedState==System.Windows.Forms.CheckState.Checked;
									bool foilIsActive = foil==story.CurrentFoil;
									if (activeStoryChecked) {
										ApplyNodeStyle(ViewNode, false);
										if (buildingIsChecked & buildingIsActive & storyIsActive & foilNodeIsChecked & foilIsActive) {
											ApplyNodeStyle(ViewNode, true);
										}
										CheckActiveFoilPath(ViewNode);
									} else {
										DisableNode(ViewNode);
									}
									if (foilNodeIsChecked) {
										hasCheckedFoil =true;
									}
								}
							}
							if (activeStoryChecked) {
								ApplyNodeStyle(storyNode, storyIsActive);
							} else {
								DisableNode(storyNode);
							}
							// If a story has no checked foils check the current foil of the current story
							if (forceFoilSelection && !hasCheckedFoil) {
								Infragistics.Win.UltraWinTree.UltraTreeNode foilNode=FindNodeByTag(FindNodeByTag(bldgNode, building.CurrentStory), building.CurrentStory.CurrentFoil);
								ApplyNodeStyle(foilNode, false);
								foilNode.CheckedState = System.Windows.Forms.CheckState.Checked;
								ApplyNodeStyle(foilNode, true);
								SetFoilVisibility(building.CurrentStory.CurrentFoil, viewMan, true);
								hasCheckedFoil =true;
							}
						}
					}
					// If a building has no checked stories check the current one
					if (forceFoilSelection && !hasCheckedStory) {
						Infragistics.Win.UltraWinTree.UltraTreeNode storyNode = FindNodeByTag(bldgNode, building.CurrentStory);
						ApplyNodeStyle(storyNode, false);
						storyNode.CheckedState = System.Windows.Forms.CheckState.Checked;
						ApplyNodeStyle(storyNode, true);
					}
				} // if (null!=building)
			} // foreach (Infragistics.Win.UltraWinTree.UltraTreeNode bldgNode in docNode.Nodes) 
			if (!aecViewSelected) {
				foreach (Infragistics.Win.UltraWinTree.UltraTreeNode fsNode in docNode.Nodes) {
					BFoilShell foilShell = fsNode.Tag as BFoilShell;
					if (null != foilShell) {
						if (fsNode.CheckedState==System.Windows.Forms.CheckState.Checked) {
							ApplyNodeStyle(fsNode, true);
						}
					}
				}
			}
			viewMan.AdjustVisibility();
        }

        private static void CheckActiveFoilPath(Infragistics.Win.UltraWinTree.UltraTreeNode parentNode)
        {
            bool foundActiveFoil = false;
            foreach (Infragistics.Win.UltraWinTree.UltraTreeNode childNode in parentNode.Nodes)
            {
                BFoil foil = childNode.Tag as BFoil;
                if (foil != null)
                {
                    if (foil == Application.ActiveFoil)
                    {
                        ApplyNodeStyle(childNode, true);
                        foundActiveFoil = true;
                    }
                    else
                        CheckActiveFoilPath(childNode);
                }
                if (foundActiveFoil)
                    ApplyNodeStyle(parentNode, true);
            }
        }

		/// <summary>
		/// Function insert a new View in the treeview.
		/// </summary>
		/// <param name="node">The node where the new node should be inserted</param>
		/// <param name="view">The class where the information is stored about the new node.</param>
		private void InsertViewNode(Infragistics.Win.UltraWinTree.UltraTreeNode node, Infragistics.Win.UltraWinTree.UltraTreeNode parentNode, IView view)
		{
			Document document = node.Tag as Document;
			String key = BuildNodeKey(view.ViewGuid, document);
			Infragistics.Win.UltraWinTree.UltraTreeNode viewNode = null;
			BView bview = view.ViewMap.ViewFoil;
			try {
                if (document != null)
                {
                    viewNode = parentNode.Nodes.Add(key, document.DocumentName + Document.docNameViewNameSeperator + (bview != null ? bview.ViewName : ((Form)view.ViewMap.ViewForm).Text));
                }
			} catch (System.Exception ex) {
				Logging.Log(null, "InsertViewNode", ex, LoggingType.Exception);
				return;
			}
            if (viewNode != null)
            {
				if (bview != null)
					viewNode.LeftImages.Add(bview.CreateTreeImage());
				else {
					Bitmap img = new Bitmap(((Form)view.ViewMap.ViewForm).Icon.ToBitmap(), 16, 16);
					viewNode.LeftImages.Add(img);
				}
				viewNode.Override.LabelEdit = DefaultableBoolean.True;
				viewNode.Override.NodeStyle = NodeStyle.CheckBox;
				viewNode.CheckedState = GetViewCheckState(view);
				viewNode.Tag = view;
			}
		}
		/// <summary>
		/// Function determines the checkstate from a View
		/// </summary>
		/// <param name="view">The view from where the checkstate should be determined</param>
		private static CheckState GetViewCheckState(IView view)
		{
			if (view.ViewMap.ViewForm.Visible) {
				IHideableView hv = view.ViewMap.ViewMan as IHideableView;
				if (null == hv || false == hv.IsHidden)
					return CheckState.Checked;
			}
			return CheckState.Unchecked;
		}

		/// <summary>
		/// Function insert a new ViewCategory in the treeview.
		/// </summary>
		/// <param name="node">The node where the new node should be inserted</param>
		/// <param name="viewCategory">The class where the information is stored about the new node.</param>
		private void InsertViewCategoryNode(Infragistics.Win.UltraWinTree.UltraTreeNode node, Infragistics.Win.UltraWinTree.UltraTreeNode parentNode, ViewCategory viewCategory)
		{
			Document document = node.Tag as Document;
			String key = BuildNodeKey(viewCategory.ViewCategoryGuid, document);
			Infragistics.Win.UltraWinTree.UltraTreeNode NewNode = null;
			try {
                if (document != null)
                {
                    NewNode = parentNode.Nodes.Add(key, viewCategory.ViewCategoryName);
                }
			} catch (System.Exception ex) {
				Logging.Log(null, "InsertViewCategoryNode", ex, LoggingType.Exception);
				return;
			}
            if (NewNode != null)
            {
                NewNode.Override.LabelEdit = DefaultableBoolean.True;
                NewNode.Override.NodeStyle = NodeStyle.CheckBox;
                NewNode.Tag = viewCategory;
                NewNode.LeftImages.Add(ResourceHelper.LoadBitmap("Folder_16x16"));
                NewNode.Expanded = true;
                if (viewCategory.ViewGuidList.Count > 0)
                {
                    Boolean firstVisibleViewNodeHasBeenFoound = false;
                    Boolean hasVisibleView = false;
                    foreach (Guid viewGuid in viewCategory.ViewGuidList)
                    {
                        IView view = document.Views.GetByKey(viewGuid);
                        if (null != view)
                        {
                            if (view.ViewMap.ViewForm.Visible && !firstVisibleViewNodeHasBeenFoound)
                            {
                                hasVisibleView = true;
                                firstVisibleViewNodeHasBeenFoound = true;
                            }
                            InsertViewNode(node, NewNode, view);
                        }
                    }
                    if (hasVisibleView)
                        NewNode.CheckedState = CheckState.Checked;
                }
                else
                    NewNode.CheckedState = CheckState.Unchecked;
            }
		}

		/// <summary>
		/// Function creates a key for a node. A nodes key must be uniq.
		/// </summary>
		/// <param name="guid">A uniq GUID from a object</param>
		/// <param name="doc">The document where the object belongs to</param>
		private static string BuildNodeKey(Guid guid, Document doc)
		{
			if (null==doc)
				return guid.ToString();
			return doc.DocumentGuid.ToString() + guid.ToString();
		}

		/// <summary>
		/// Function insert a foil in the treeview.
		/// </summary>
		/// <param name="fsNode">Foil shell treenode</param>
		/// <param name="foil">The class where the information is stored about the view.</param>
		private static void InsertFoilNode(Infragistics.Win.UltraWinTree.UltraTreeNode node, Infragistics.Win.UltraWinTree.UltraTreeNode fsNode, BFoil foil)
		{
			String key = foil.ObjectGuid.ToString();
			Document document = node.Tag as Document;
			if (null!=document)
				key = document.DocumentGuid.ToString() + key;

			try {
				Infragistics.Win.UltraWinTree.UltraTreeNode foilNode = fsNode.Nodes.Add(key, foil.Name);
				ConfigureNode(foilNode, true, ResourceHelper.LoadBitmap("imgFoil16"), foil, DefaultableBoolean.True);
				foilNode.CheckedState = CheckState.Checked;
				if (Application.ActiveView != null && Application.ActiveView.ViewMap != null) {
					IRestrictedFoil restrictedFoil = foil as IRestrictedFoil;
					if (null != restrictedFoil)
						foilNode.Enabled=restrictedFoil.AllowedViewMans.Contains(Application.ActiveView.ViewMap.ViewMan.GetType());
				}
				if (!IsFoilVisible(null,foil))
					foilNode.CheckedState = CheckState.Unchecked;
				foreach (IBaseObject obj in foil.BaseObjectList) {
					BFoil f=obj as BFoil;
					if (f != null)
						InsertFoilNode(node, foilNode, f);
				}
			} catch (System.Exception ex) {
				Logging.Log(null, "InsertFoilNode", ex, LoggingType.Exception);
            }
		}

    }


}
