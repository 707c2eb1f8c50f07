using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections.Generic;
using Infragistics.Win.UltraWinTree;
using Torvolio.CyCore;
using Torvolio.CyCore.ViewCategories;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;

namespace Torvolio.DalbeNia
{
	public partial class DocumentViewer : System.Windows.Forms.UserControl, System.ComponentModel.ISupportInitialize
	{
		/// <summary>
		/// Applies a foil node's new check state: moves activation to or away from this foil where
		/// needed, then sets the visibility of the foil and its child foils.
		/// </summary>
		private void UpdateFoilNodeChecks(ViewMan viewMan, Infragistics.Win.UltraWinTree.UltraTreeNode structureNode, bool Checked)
		{
			BFoil tempFoil = structureNode.Tag as BFoil;
			if(tempFoil == null)
				return;
			
			if(!Checked)
			{
				BStory ParentStory = structureNode.Parent.Tag as BStory;
				
				// Unchecking the story's current foil moves activation to the first checked
				// sibling foil; if no sibling is checked, the current foil stays as it is.
				if(ParentStory != null && tempFoil == ParentStory.CurrentFoil)
				{	
					foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Nodes)
					{	
						if(node.CheckedState == CheckState.Checked)
						{
							ActivateFoil(node.Tag as BFoil);
							break;
						}
					}
				}
				
				// This foil sits directly under a building; when no other child is checked, the
				// building node is unchecked too.
				if(structureNode.Parent.Tag is BBuilding)
				{
					bool HasAnotherChecked = false;
						
					foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Nodes)
						{
							if(node != structureNode && node.CheckedState == CheckState.Checked)
								HasAnotherChecked = true;
						}
						
					if(!HasAnotherChecked)
						structureNode.Parent.CheckedState = CheckState.Unchecked;
				}
				else if (structureNode.Tag is BFoilShell && structureNode.Override.NodeAppearance.ForeColor == IndianRedColor)
				{
					// Reached only for the foil shell drawn in IndianRedColor, the style of the
					// active item: activation and the style pass to the first checked building at
					// the same level. With none checked nothing changes.
					foreach (Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Nodes)
					{
						BBuilding building = node.Tag as BBuilding;
						
						if (building != null && node.CheckedState == CheckState.Checked)
						{
							ActivateBuilding(building);
							
							ApplyNodeStyle(structureNode, false);
							ApplyNodeStyle(node, true);							
							break;
						}
					}
				}
				
				
			}
			else
			{
				if(structureNode.Tag is BFoilShell)
				{
					bool HasActiveBuilding = false;
						
					// A checked foil shell becomes active only when no building at its level is
					// checked, so a checked building keeps precedence.
					foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Nodes)
						if(node.Tag is BBuilding && node.CheckedState == CheckState.Checked)
						{
							HasActiveBuilding = true;
							break;
						}
						
					if(!HasActiveBuilding)
					{
						ActivateFoil(structureNode.Tag as BFoilShell);
						ApplyNodeStyle(structureNode, true);
					}
				}
				else
				{
					bool needsSetNone = false;
					BStory tempStory = structureNode.Parent.Tag as BStory;
					
					if(tempStory != null)
					{
						//do any other nodes contain a foil which is the same foil as the current and is unchecked?
						foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Nodes)
						{
							if(node != structureNode)
							{
								BFoil otherFoil = node.Tag as BFoil;
								
								if(otherFoil != null
									&& otherFoil == tempStory.CurrentFoil
									&& node.CheckedState == CheckState.Unchecked)
								{
									needsSetNone = true;
									break;
								}
							}
						}					
					}
					
					// Checking a foil takes over activation only when the story's current foil
					// sits in a sibling node that is unchecked; otherwise the current foil stays
					// active.
					if(needsSetNone)
						ActivateFoil(tempFoil);
				}
			}
		
			SetFoilVisibility(tempFoil, viewMan, Checked);
			
			foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Nodes)
			{
				BFoil currentFoil = node.Tag as BFoil;
				
				if(currentFoil != null)
					SetFoilVisibility(currentFoil, viewMan, Checked ? node.CheckedState == CheckState.Checked : false);
			}
		} 
		
		private void UpdateStoryNodeChecks(ViewMan viewMan, Infragistics.Win.UltraWinTree.UltraTreeNode structureNode, bool Checked)
		{
			BStory tempStory = structureNode.Tag as BStory;
			if(tempStory == null)
				return;
				
			BEnvironment tempEnvironment = AECManager.GetEnvironment(tempStory.Document);
			if(tempEnvironment == null)
				return;
			
			if(Checked)
			{
				bool foundFoilInNodes = false;
				
				//are any of the nodes checked?
				foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Nodes)
				{
					if(node.CheckedState == CheckState.Checked)
					{
						foundFoilInNodes = true;
						break;
					}
				}
				
				//none of the nodes are checked, check the current one.
				if(!foundFoilInNodes)
				{
					foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Nodes)
					{
						BFoil tagFoil = node.Tag as BFoil;
						
						if(tagFoil != null && tagFoil == tempStory.CurrentFoil)
						{
							node.CheckedState = CheckState.Checked;
							break;
						}
					}
				}
				
				
				// If the active story belongs to an unchecked sibling, its foils lose the active
				// style and this story becomes active instead.
				bool foundOtherChecked = false;
				
				foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Nodes)
				{
					if(node != structureNode)
					{
						BStory node_story = node.Tag as BStory;
						
						if(node_story != null && node_story == GetActiveStory() && node.CheckedState == CheckState.Unchecked)
						{
							foundOtherChecked = true;
							
							foreach (Infragistics.Win.UltraWinTree.UltraTreeNode subNode in node.Nodes)
								ApplyNodeStyle(subNode, false);
							
							break;
						}
					}
				}
				
				if(foundOtherChecked)
					ActivateStory(tempStory, false);
			}
			else
			{
				bool foundOtherChecked = false;
				
				//make sure there isn't any checked BStorys in the same BBuilding.
				foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Nodes)
				{
					if(node.CheckedState == CheckState.Checked)
					{
						foundOtherChecked = true;
						break;
					}
				}
				
				//nothing else is checked in the current building, so we have to check to see if there
				//is any other building in this environment checked.
				if(!foundOtherChecked && tempStory.Building == tempEnvironment.CurrentBuilding)
				{
					BBuilding foundBuilding = null;
					
					// Parent.Parent is the level that holds the building nodes; with no other
					// checked building there, the current building stays.
					foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Parent.Nodes)
					{
						BBuilding node_building = node.Tag as BBuilding;
						
						if(node_building != null && node_building != tempStory.Building && node.CheckedState == CheckState.Checked)
						{
							foundBuilding = node_building;
							break;
						}
					}
					
					if(foundBuilding != null)
						ActivateBuilding(foundBuilding);
				}
				

				//are we going to close the active story which has no active buildings?
				if(tempStory == GetActiveStory())
				{
					// With no checked sibling story, the active story is left unchanged.
					foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Nodes)
					{
						if(node.CheckedState == CheckState.Checked)
						{
							ActivateStory(node.Tag as BStory, false);
							break;
						}
					}
				}
			}
			
			
			foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Nodes)
			{
				BFoil currentFoil = node.Tag as BFoil;
				
				if(currentFoil != null)
				{
					// Same rule as for foils: a foil shows only when both the story and the foil
					// node are checked, and unchecking the story keeps the foils' check states.
					if(Checked)
						SetFoilVisibility(currentFoil, viewMan, node.CheckedState == CheckState.Checked);
					else
						SetFoilVisibility(currentFoil, viewMan, Checked);
				}
			}
		} 
		
		/// <summary>
		/// Applies a building node's new check state, passes it down to its stories, and on uncheck
		/// picks another building or foil shell to activate.
		/// </summary>
		private void UpdateBuildingNodeChecks(ViewMan viewMan, Infragistics.Win.UltraWinTree.UltraTreeNode structureNode, bool Checked)
		{
			BBuilding tempBuilding = structureNode.Tag as BBuilding;
			if(tempBuilding == null)
				return;
			
			BEnvironment tempEnvironment = AECManager.GetEnvironment(tempBuilding.Document);
			if(tempEnvironment == null)
				return;
						
			if(Checked)
			{
				bool foundOtherChecked = false;
				
				// Foil shells count here as well: the building becomes active only when no other
				// building or foil shell at its level is checked.
				foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Nodes)
				{
					if(node != structureNode && (node.Tag is BBuilding || node.Tag is BFoilShell))
					{	
						if(node.CheckedState == CheckState.Checked)
						{
							foundOtherChecked = true;
							break;
						}
					}
				}
				
				if(!foundOtherChecked)
					ActivateBuilding(tempBuilding);
					
					
				bool foundAChecked = false;

				foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Nodes)
				{
					if(node.CheckedState == CheckState.Checked)
					{
						foundAChecked = true;
						break;
					}
				}	
				
				// A building checked with none of its stories checked gets its current story's
				// node checked, so at least that story shows.
				if(!foundAChecked)
				{
					foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Nodes)
					{
						BStory tempStory = node.Tag as BStory;
						
						if(tempStory != null && tempStory == tempBuilding.CurrentStory)
						{
							node.CheckedState = CheckState.Checked;
							break;
						}
					}					
				}
			}
			
			// Child stories are updated before any other building or foil shell is activated
			// below.
			foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Nodes)
			{
				if(Checked)
					UpdateStoryNodeChecks(viewMan, node, node.CheckedState == CheckState.Checked);
				else
					UpdateStoryNodeChecks(viewMan, node, Checked);	//if we're unchecking the BBuilding, we want child BStorys to be unchecked as well.
			}
			
			if(!Checked)
			{
				bool foundBuildingChecked = false;
				
				//if the building has been unchecked then we need to find another building to set as current.
				foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Nodes)
				{
					if(node.CheckedState == CheckState.Checked)
					{
						BBuilding tempBuildingFind = node.Tag as BBuilding;
						
						if(tempBuildingFind != null)
						{
							foundBuildingChecked = true;
							ActivateBuilding(tempBuildingFind);
							break;
						}
					}
				}
				
				//otherwise we need to set a foilshell as the current one.
				if(!foundBuildingChecked)
				{
					// A foil shell is used only when no building at this level is checked; if
					// neither is checked, the active item does not change.
					foreach(Infragistics.Win.UltraWinTree.UltraTreeNode node in structureNode.Parent.Nodes)
					{
						BFoilShell fs = node.Tag as BFoilShell;
						
						if(fs != null && node.CheckedState == CheckState.Checked)
						{
							ActivateFoil(fs);
							ApplyNodeStyle(node, true);
							break;
						}
					}
				}
			}
		} 
		
		/// <summary>
		/// Shows or hides a view's form for its node's check state and keeps IHideableView.IsHidden
		/// in step with it.
		/// </summary>
		private void IView_SelectionChanged(ViewMan viewMan, Infragistics.Win.UltraWinTree.UltraTreeNode structureNode, bool Checked)
		{
			IView tempView = structureNode.Tag as IView;
			
			//if the tag of this structureNode is a view, set its visibility
			if(tempView != null)
			{
                bool AlreadyVisible = false;
                UltraTreeNode OtherVisibleNode = null;
                // The scan comes before UncheckNodes is called, so it reads check states as they
                // were. It covers views listed directly and views one level down inside a
                // ViewCategory node; OtherVisibleNode is the fallback used when the active view is
                // hidden.
                foreach (UltraTreeNode node in FindViewsNode(FindDocumentNode(tempView.Document), tempView.Document).Nodes)
                {
                    if (node.Tag as ViewCategory != null)
                    {                        
                        foreach (UltraTreeNode innerNode in node.Nodes)
                        {
                            if (innerNode.Tag as IView != null && innerNode != structureNode && innerNode.CheckedState == CheckState.Checked)
                            {
                                AlreadyVisible = true;
                                OtherVisibleNode = innerNode;
                                break;
                            }
                        }
                    }

                    if (node.Tag as IView != null && node != structureNode && node.CheckedState == CheckState.Checked)
                    {
                        AlreadyVisible = true;
                        OtherVisibleNode = node;
                        break;
                    }
                }

                // A view under a ViewCategory has the category as parent, so the views container
                // is one level further up.
                if (structureNode.Parent.Tag as ViewCategory != null)
                {
                    UncheckNodes(structureNode.Parent.Parent);
                }
                else
                {
                    UncheckNodes(structureNode.Parent);
                }
                
				if (Checked == true)
				{
					//then make sure that tempView will show the form and set it to be visible
					tempView.ViewMap.ViewForm.Show();
					ApplyNodeStyle(structureNode, true);
					
					//now take care of making sure the viewman knows about this if it's supposed to
					IHideableView fm = tempView.ViewMap.ViewMan as IHideableView;
					if (fm != null)
					{
						fm.IsHidden = false;
					}
				}
				else
				{
                    // The active view is handed to another checked view before this one is hidden,
                    // so the application is not left with a hidden active view. With no other view
                    // checked, the hidden view stays active.
                    if (tempView == CyCore.Application.ActiveView && AlreadyVisible)
                    {
                        ApplyNodeStyle(OtherVisibleNode, true);
                        CyCore.Application.ActivateView(OtherVisibleNode.Tag as IView);
                    }

					//need to ensure that it behaves properly
					tempView.ViewMap.ViewForm.Visible = false;
					tempView.ViewMap.ViewForm.Hide();					
					ApplyNodeStyle(structureNode, false);
					
					//make sure that the viewman knows about this if it's supposed to
					IHideableView fm = tempView.ViewMap.ViewMan as IHideableView;
					if (fm != null)
					{
						fm.IsHidden = true;
					}
				}				
			}
		} 
		
		private void SetViewVisibility(ViewMan viewMan, Infragistics.Win.UltraWinTree.UltraTreeNode structureNode, bool Checked)
		{
			// Dispatch follows the Tag type. Foil-shell nodes reach UpdateFoilNodeChecks through
			// the BFoil test, and nodes with any other tag are ignored.
			if (structureNode.Tag as BBuilding != null)
				UpdateBuildingNodeChecks(viewMan, structureNode, Checked);
			else if (structureNode.Tag as BStory != null)
				UpdateStoryNodeChecks(viewMan, structureNode, Checked);
			else if (structureNode.Tag as BFoil != null)
				UpdateFoilNodeChecks(viewMan, structureNode, Checked);
			else if (structureNode.Tag as IView != null)
				IView_SelectionChanged(viewMan, structureNode, Checked);
		}
		
		private void CloseDocumentNode(UltraTreeNode node)
		{
			if (node.Tag as Document == null)
				return;
				
			//attempt to close this one
			Document tempDoc = node.Tag as Document;

			CyCore.Application.DocManager.CloseDocument(CyCore.Application.MDIWindow, tempDoc);
		} 
		
		private void CloseViewNode(UltraTreeNode node)
		{
			IView tempView = node.Tag as IView;
			
			if (tempView != null)
			{
				DocumentManager tempDocManager = CyCore.Application.DocManager as DocumentManager;
				
				if (tempDocManager != null)
				{
					//save off the document of this view before closing it
					Document tempDoc = tempView.Document;
					
					//set the hidden view IView.hardClose to true
					IHideableView hv = tempView.ViewMap.ViewMan as IHideableView;
					if (hv != null)
						hv.HardCloseView = true;
						
					CyCore.Application.MDIParent.CloseView(tempView);
					
					// Uses the document captured before the close, since the view itself is gone
					// by now.
					RefreshDocumentNode(tempDoc);
				}
			}
		} 
		
		//test to see if we can hide the view in the currently selected node
		//or we can show it if it's invisible.
		private void ActivateNode(UltraTreeNode node)
		{
			if (node.Tag as Document != null)
			{
				Document d = node.Tag as Document;
				
				// Clicking the document that is already active does nothing.
				if (CyCore.Application.ActiveDocument != d)
				{
					//doesn't matter which viewport is active.
					//indirectly sets the active document
					if (d.Views[0] != null)
						CyCore.Application.ActivateView(d.Views[0]);
						
					BEnvironment be = AECManager.GetEnvironment(d);

					if (be != null)
					{
						BFoil tempFoil = be.CurrentBuilding.CurrentStory.CurrentFoil;
						
						// ActiveViewMap now belongs to the view just activated, so the
						// environment's current foil becomes its active foil.
						CyCore.Application.ActiveViewMap.ActiveFoil = tempFoil;
					}
					
					SelectDocumentNode(null, node);
				}
			}
			else
			{
				IView tempView = node.Tag as IView;
				
				if (tempView != null)
				{
					if (CyCore.Application.ActiveView != tempView)
					{
						UltraTreeNode rootNode = FindDocumentNode(tempView.Document);
						
						CyCore.Application.ActivateView(tempView);
						
						// Check states are refreshed after activation so they match the newly
						// active view.
						UpdateCheckedStates(null, rootNode);
						SelectDocumentNode(null, rootNode);
					}
				}
				else
				{
					// set the active building, and turn all the buildings in the graphic view off except for this one
					BBuilding tb = node.Tag as BBuilding;
					if (tb != null)
					{
						ActivateBuilding(tb);
						
						//just make sure the node is checked if it isn't, 
						//and what we want to see the active building anyway
						if (node.CheckedState == CheckState.Unchecked)
							node.CheckedState = CheckState.Checked;
						
						UltraTreeNode rootNode = FindDocumentNode(tb.Document);
						SelectDocumentNode(null, rootNode);
					}
					else
					{
						//set the active story, and turn all the stories off except for this one that we clicked on
						BStory ts = node.Tag as BStory;
						if (ts != null)
						{
							ActivateStory(ts, true);
							
							if (node.CheckedState == CheckState.Unchecked)
								node.CheckedState = CheckState.Checked;
							
							
							UltraTreeNode rootNode = FindDocumentNode(ts.Document);
							SelectDocumentNode(null, rootNode);							
						}
						else
						{
							//set the active foil
							BFoil tf = node.Tag as BFoil;
							
							if (tf != null)
							{
								IViewMap m = CyCore.Application.ActiveViewMap;
								
								// Without an active view map there is no view to show the foil in,
								// so the click is ignored.
								if (m == null)
									return;
									
								ViewMan viewMan = m.ViewMan;
								
								//this will do all the set foil and set checked jazz.
								ActivateFoil(tf);
								// An unchecked foil is checked and shown at once; an already
								// checked one only becomes active.
								if (node.CheckedState == CheckState.Unchecked)
								{
									node.CheckedState = CheckState.Checked;
									SetFoilVisibility(tf, viewMan, true);
								}
								
								UltraTreeNode rootNode = FindDocumentNode(tf.Document);
								SelectDocumentNode(null, rootNode);								
							}
							else
							{
								//set the active apartment
								BApartment ta = node.Tag as BApartment;

								if (ta != null)
								{
									BBuilding parentBuilding = ta.Parent as BBuilding;
									
									//test to make sure this apartment node is eligible for selection
									if (parentBuilding != null && parentBuilding.Parent is BEnvironment)
									{
										parentBuilding.CurrentApartment = ta;
										
                                        UltraTreeNode rootNode = FindDocumentNode(ta.Document);
                                        SelectDocumentNode(null, rootNode);								
									}
								}
							}
						}
					}
				}
			}
		} 

		/// <summary>
		/// The document's properties dialog, as its node's Properties shows it: a new name goes to
		/// the node and the views.
		/// </summary>
		public void EditDocumentProperties(Document doc)
		{
			UltraTreeNode node = FindDocumentNode(doc);
			if (node != null)
				EditNodeProperties(node);
			else
				doc.ShowDialog(CyCore.Application.MDIWindow);
		}

		private void EditNodeProperties(UltraTreeNode node)
		{
			if (node.Tag as Document != null)
			{
				Document tempDoc = node.Tag as Document;

				tempDoc.ShowDialog(CyCore.Application.MDIWindow);

				// The node text changes only when the dialog changed the name.
				node.Text = (tempDoc.DocumentName != node.Text) ? tempDoc.DocumentName : node.Text;

				foreach (IView view in tempDoc.Views)
				{
					// The document name replaces everything before the first colon, and the colon
					// is kept: a view "Plan:Top" in a document renamed "House" becomes
					// "House:Top". A view name without a colon is left as it is.
					int index = view.ViewName.IndexOf(":", 0);
					if (index < 0)
						continue;
					string viewstring = view.ViewName.Remove(0, index);	//grab the last bit of the tag of this view name

					view.ViewName = tempDoc.DocumentName + viewstring;					
				}
				RefreshDocumentNode(tempDoc);
				
				return;
			}
			
			if (node.Tag as BBuilding != null)
			{
				BBuilding b = node.Tag as BBuilding;
				b.ShowDialog();
				node.Text = (b.Props.ObjectName != node.Text) ? b.Props.ObjectName : node.Text;
				
				return;
			}
			
			if (node.Tag as BStory != null)
			{
				BStory s = node.Tag as BStory;
				s.ShowDialog();
				node.Text = (s.Props.ObjectName != node.Text) ? s.Props.ObjectName : node.Text;
				
				return;
			}
			
			if (node.Tag as BApartment != null)
			{
				BApartment a = node.Tag as BApartment;
				if (a.ShowDialog() == DialogResult.OK)
				{
					// View managers are disabled during the update and put back to the state
					// DisableAllViewMans returned. Views update only when the dialog ends with OK.
					bool wasEnabled = a.Document.DisableAllViewMans(ViewManEnableToggleFlags.ToggleViewMans);
					a.Document.UpdateAllViews(ViewUpdateReason.PropertiesChanged, CyCore.Application.ActiveViewMap);
					a.Document.EnableAllViewMans(wasEnabled);
				}
				
				node.Text = (a.Props.ObjectName != node.Text) ? a.Props.ObjectName : node.Text;
			}
				 
			if (node.Tag as BFoil != null || node.Tag as BFoilAEC != null)
			{
				BFoil foil = node.Tag as BFoil; 
				if (foil == null) 
					return;
				
				foil.ShowDialog();
				node.Text = (foil.Name != node.Text) ? foil.Name : node.Text;
			}
		}
	}
}
