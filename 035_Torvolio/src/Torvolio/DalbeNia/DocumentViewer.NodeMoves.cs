/*
 * Moves view, category and apartment nodes in the document tree and mirrors each move in the model
 * list that holds the same items, so the model order follows what the user sees. Each move swaps
 * the node with one neighbour, then selects it and makes it the active node. RemoveTreeItem
 * deletes a tree node and its model object according to the node's Tag type, and then rebuilds the
 * document node. UpdateCheckStates and SyncCheckedNodes keep the foil, story and building check
 * boxes in step with the active view's visibilities. They share the isUpdating flag so that one
 * pass does not start another.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinTree;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Model;
using Document = Torvolio.CyCore.Document;
using Torvolio.CaltaRa.Collections;
using Torvolio.CyCore.ViewCategories;
using Torvolio.CaltaRa;

namespace Torvolio.DalbeNia {
	public partial class DocumentViewer : UserControl, ISupportInitialize {

		/// <summary>
		/// Moves a view node one step up (up true) or down (up false) among its siblings and repeats
		/// the move in the model, so the tree order and the model order stay in step.
		/// </summary>
		void MoveViewNode(UltraTreeNode node, bool up) {
			// Only nodes tagged with an IView move here; any other node leaves the tree and the
			// model untouched.
			var view = node.Tag as IView;
			if (view != null) {
				var doc = view.Document;
				// is view
				UltraTreeNode parentNode = node.Parent;
				// Under a ViewCollList, the category nodes come first and the loose views follow,
				// so count marks the first slot a view may take.
				if (node.Parent.Tag is ViewCollList) {
					int count = node.Parent.Nodes.Cast<UltraTreeNode>().Count(item => item.Tag is ViewCategory);
					int index = node.Parent.Nodes.IndexOf(node);
					// index > count keeps a view below the category nodes: with 2 categories, a
					// view at index 2 cannot move up.
					if (up && index > count) {
						parentNode.Nodes.RemoveAt(index);
						parentNode.Nodes.Insert(index - 1, node);
						parentNode.Nodes[index - 1].Selected = true;
						tree.ActiveNode = parentNode.Nodes[index - 1];
						int sourceIndex = -1, destIndex = -1;
						// The tree move has already run, so Nodes[index - 1] is the moved node
						// itself and destIndex ends up one slot before sourceIndex in
						// BaseObjectList.
						for (int i = 0; i < doc.DocumentGroup.BaseObjectList.Count; i++) {
							if (doc.DocumentGroup.BaseObjectList[i] is BView) {
								if (((BView)doc.DocumentGroup.BaseObjectList[i]).View.ViewGuid == view.ViewGuid) {
									sourceIndex = i;
								}
								var destView = node.Parent.Nodes[index - 1].Tag as IView;
								if (destView != null && ((BView)doc.DocumentGroup.BaseObjectList[i]).View.ViewGuid == destView.ViewGuid) {
									destIndex = i - 1;
								}
							}
						}
						if (sourceIndex > -1 && destIndex > -1) {
							IBaseObject temp = doc.DocumentGroup.BaseObjectList[sourceIndex];
							doc.DocumentGroup.BaseObjectList.Remove(temp);
							doc.DocumentGroup.BaseObjectList.Insert(destIndex, temp);
						}
						// Nodes[index] now holds the old upper neighbour, so the view is
						// reinserted at that neighbour's slot in doc.Views: with views [A, B],
						// moving B up gives s = 1, d = 0 and yields [B, A].
						var s = doc.Views.IndexOf(view);
						var d = doc.Views.IndexOf(node.Parent.Nodes[index].Tag as IView);
						var v = doc.Views[s];
						doc.Views.Remove(v);
						doc.Views.Insert(d, v);
					}

					if (!up && index < node.Parent.Nodes.Count - 1) {
						parentNode.Nodes.RemoveAt(index);
						parentNode.Nodes.Insert(index + 1, node);
						parentNode.Nodes[index + 1].Selected = true;
						tree.ActiveNode = parentNode.Nodes[index + 1];
						int sourceIndex = -1, destIndex = -1;
						// Nodes[index + 1] is again the moved node, so destIndex is sourceIndex +
						// 1, the object just after the view's BView.
						for (int i = 0; i < doc.DocumentGroup.BaseObjectList.Count; i++) {
							if (doc.DocumentGroup.BaseObjectList[i] is BView) {
								if (((BView)doc.DocumentGroup.BaseObjectList[i]).View.ViewGuid == view.ViewGuid) {
									sourceIndex = i;
								}
								var destView = node.Parent.Nodes[index + 1].Tag as IView;
								if (destView != null && ((BView)doc.DocumentGroup.BaseObjectList[i]).View.ViewGuid == destView.ViewGuid) {
									destIndex = i + 1;
								}
							}
						}
						// The later object is moved in front of the view rather than the view
						// moved back. This way no removal shifts the target index: [X, V, Y] with
						// sourceIndex 1 becomes [X, Y, V].
						if (sourceIndex > -1 && destIndex > -1) {
							IBaseObject temp = doc.DocumentGroup.BaseObjectList[destIndex];
							doc.DocumentGroup.BaseObjectList.Remove(temp);
							doc.DocumentGroup.BaseObjectList.Insert(sourceIndex, temp);
						}

						// Nodes[index] now holds the old lower neighbour, which is taken out of
						// doc.Views and inserted at the view's slot: [A, B] with A moving down
						// gives [B, A].
						var s = doc.Views.IndexOf(view);
						var d = doc.Views.IndexOf(node.Parent.Nodes[index].Tag as IView);
						var v = doc.Views[d];
						doc.Views.Remove(v);
						doc.Views.Insert(s, v);
					}
				} else {
					// is category
					var category = doc.ViewCategories.Find(item => item.ViewGuidList.Contains(view.ViewGuid));
					int index = node.Parent.Nodes.IndexOf(node);
					if (up && index > 0) {
						int i = category.ViewGuidList.IndexOf(view.ViewGuid);
						var v = node.Parent.Nodes[index - 1].Tag as IView;
						// The tree node moves only when the neighbour is a view, so a view never
						// passes a non-view sibling.
						if (v != null) {
							int il = category.ViewGuidList.IndexOf(v.ViewGuid);
							var g = category.ViewGuidList[i];
							category.ViewGuidList.Remove(g);
							category.ViewGuidList.Insert(il, g);
							parentNode.Nodes.RemoveAt(index);
							parentNode.Nodes.Insert(index - 1, node);
							parentNode.Nodes[index - 1].Selected = true;
							tree.ActiveNode = parentNode.Nodes[index - 1];
						}
					}

					if (!up && index < node.Parent.Nodes.Count - 1) {
						int i = category.ViewGuidList.IndexOf(view.ViewGuid);
						var v = node.Parent.Nodes[index + 1].Tag as IView;
						if (v != null) {
							int il = category.ViewGuidList.IndexOf(v.ViewGuid);
							// Moving the following guid to the view's slot swaps the two without
							// an index shift, as in the view-list case.
							var g = category.ViewGuidList[il];
							category.ViewGuidList.Remove(g);
							category.ViewGuidList.Insert(i, g);
							parentNode.Nodes.RemoveAt(index);
							parentNode.Nodes.Insert(index + 1, node);
							parentNode.Nodes[index + 1].Selected = true;
							tree.ActiveNode = parentNode.Nodes[index + 1];
						}
					}
				}

			}
		}

		void MoveCategoryNode(UltraTreeNode node, bool up) {
			// Category nodes sit two levels below the document node; without a Document there,
			// nothing moves.
			Document doc = node.Parent.Parent.Tag as Document;
			if (doc == null) {
				return;
			}
			ViewCategory category = node.Tag as ViewCategory;
			UltraTreeNode parentNode = node.Parent;
			// Views follow the categories among the same children, so a downward move stops at the
			// last category node (index < count - 1).
			int count = parentNode.Nodes.Cast<UltraTreeNode>().Count(item => item.Tag is ViewCategory);
			int index = parentNode.Nodes.IndexOf(node);
			if (up && index > 0) {
				// The model swap uses the category's own position in ViewCategories, which assumes
				// that list has the same order as the category nodes.
				int i = doc.ViewCategories.IndexOf(category);
				doc.ViewCategories.RemoveAt(i);
				doc.ViewCategories.Insert(i - 1, category);

				parentNode.Nodes.RemoveAt(index);
				parentNode.Nodes.Insert(index - 1, node);
				tree.ActiveNode = parentNode.Nodes[index - 1];
				parentNode.Nodes[index - 1].Selected = true;
			}

			if (!up && index < count - 1) {
				int i = doc.ViewCategories.IndexOf(category);
				doc.ViewCategories.RemoveAt(i);
				doc.ViewCategories.Insert(i + 1, category);

				parentNode.Nodes.RemoveAt(index);
				parentNode.Nodes.Insert(index + 1, node);
				tree.ActiveNode = parentNode.Nodes[index + 1];
				parentNode.Nodes[index + 1].Selected = true;
			}
		}

		/// <summary>
		/// Apartment nodes move only inside a parent tagged with an ApartmentList, and the list
		/// entry moves one place in the same direction as the node.
		/// </summary>
		void MoveApartmentNode(UltraTreeNode node, bool up) {
			var apartment = node.Tag as BApartment;
			if (apartment != null) {
				var parentNode = node.Parent;
				var apartments = parentNode.Tag as ApartmentList;
				if (apartments != null) {
					int index = parentNode.Nodes.IndexOf(node);
					if (up && index > 0) {
						int i = apartments.IndexOf(apartment);
						apartments.RemoveAt(i);
						apartments.Insert(i - 1, apartment);

						parentNode.Nodes.RemoveAt(index);
						parentNode.Nodes.Insert(index - 1, node);
						tree.ActiveNode = parentNode.Nodes[index - 1];
						parentNode.Nodes[index - 1].Selected = true;
					}
					if (!up && index < parentNode.Nodes.Count - 1) {
						int i = apartments.IndexOf(apartment);
						apartments.RemoveAt(i);
						apartments.Insert(i + 1, apartment);

						parentNode.Nodes.RemoveAt(index);
						parentNode.Nodes.Insert(index + 1, node);
						tree.ActiveNode = parentNode.Nodes[index + 1];
						parentNode.Nodes[index + 1].Selected = true;
					}
				}
			}

		}

		/// <summary>
		/// True when at least one of the story's layers is shown in the view (not in its ExcludedFoils).
		/// </summary>
		bool StoryHasViewFoil(ViewMan man, BStory story) {
			return story.Foils.BaseObjectList.OfType<BFoil>().Any(item => !man.ViewVisibilities.ExcludedFoils.Contains(item));
		}

		/// <summary>
		/// False when the building has no stories or when every layer of every story is excluded
		/// from the view.
		/// </summary>
		bool BuildingHasViewStory(ViewMan man, BBuilding building) {
			return building.Stories.Cast<BStory>().Any(item => StoryHasViewFoil(man, item));
		}

		/// <summary>
		/// Handles one case per Tag type. Each case takes the node out of the tree, removes the
		/// object from its model owner and rebuilds the document node.
		/// </summary>
		void RemoveTreeItem(UltraTreeNode node) {
			if (node.Tag is BBuilding) {
				var building = node.Tag as BBuilding;
				var environment = building.Parent as BEnvironment;
				if (environment == null) {
					return;
				}
				node.Parent.Nodes.Remove(node);
				// The environment does the removal in undo mode.
				environment.RemoveBuilding(building, Document.UndoMode.Undo);
				RefreshDocumentNode(environment.Document);
				return;
			}

			if (node.Tag is BStory) {
				var story = node.Tag as BStory;
				var building = story.Parent as BBuilding;
				if (building == null) {
					return;
				}
				node.Parent.Nodes.Remove(node);
				building.RemoveStory(story, false);
				building.Document.Remove(story);
				RefreshDocumentNode(building.Document);
				var env = building.Parent as BEnvironment;
				// The terrain is rebuilt only when the removed story spans the terrain top: Level
				// 0 and Height 3 with TopLevel 2 triggers it, Level 3 does not.
				if (env != null && env.Terrain.TerrainObject != null) {
					double plen = story.Level + story.Height;
					if (story.Level < env.Terrain.TopLevel && plen >= env.Terrain.TopLevel) {
						env.Terrain.TerrainObject.Rebuild(false);
					}
				}
				return;
			}

			if (node.Tag is BApartment) {
				var apt = node.Tag as BApartment;
				var building = apt.Parent as BBuilding;
				if (building == null) {
					return;
				}

				// The rooms are first copied out, so removing them from apt.Props.Rooms does not
				// shift the loop that collects them.
				var rooms = new RoomList();
				for (int i = 0; i < apt.Props.Rooms.Count; i++) {
					var room = apt.Props.Rooms[i];
					room.Props.Apartment = null;
					rooms.Add(room);
				}

				foreach (var room in rooms) {
					apt.Props.Rooms.Remove(room);
					room.FireChangedEvent(false);
				}

				building.Apartments.Remove(apt);
				node.Parent.Nodes.Remove(node);
				RefreshDocumentNode(building.Document);
			}

			// A BFoilAEC that is not also a BFoil fails the cast below and is left in place.
			if (node.Tag is BFoil || node.Tag is BFoilAEC) {
				var foil = node.Tag as BFoil;
				if (foil == null) {
					return;
				}
				var parentNode = node.Parent;
				// The last remaining child of a parent is kept unless it is a BFoilSubShell.
				if (parentNode.Nodes.Count == 1 && !(foil is BFoilSubShell)) {
					return;
				}
				var story = parentNode.Tag as BStory;
				if (story != null) {
					parentNode.Nodes.Remove(node);
					// When only one sibling is left, it is set to checked if it was unchecked.
					if (parentNode.Nodes.Count == 1 && parentNode.Nodes[0].CheckedState == System.Windows.Forms.CheckState.Unchecked) {
						parentNode.Nodes[0].CheckedState = System.Windows.Forms.CheckState.Checked;
					}
					story.RemoveFoil(foil, false, Document.UndoMode.Undo);
					story.Document.Remove(foil);
					RefreshDocumentNode(story.Document);
					return;
				}
				// A layer under a foil shell is removed from the shell's own BaseObjectList rather
				// than through a story.
				var foilShell = parentNode.Tag as BFoilShell;
				if (foilShell != null) {
					parentNode.Nodes.Remove(node);
					foilShell.BaseObjectList.Remove(foil);
					foilShell.Document.Remove(foil);
					RefreshDocumentNode(foilShell.Document);
				}
				return;
			}

			if (node.Tag is ViewCategory) {
				var category = node.Tag as ViewCategory;
				// The category node's grandparent is the document node, which is rebuilt and then
				// activated, since the category node no longer exists.
				var doc = node.Parent.Parent.Tag as Document;
				if (doc != null) {
					doc.ViewCategories.Remove(category);
					RefreshDocumentNode(doc);
					ActivateNode(FindDocumentNode(doc));
				}
			}
		}

		/// <summary>
		/// doc is only tested for null; every document node in the tree is walked.
		/// </summary>
		void UpdateCheckStates(Document doc) {
			if (forceFoilSelection) {
				return;
			}
			if (doc == null) {
				return;
			}
			isUpdating = true;
			IViewMap map = Torvolio.CyCore.Application.ActiveViewMap;
			if (map == null) {
				isUpdating = false;
				return;
			}
			var man = map.ViewMan;
			foreach (var node in tree.Nodes) {
				if (node.Tag is Document) {
					foreach (var bNode in node.Nodes) {
						if (bNode.Tag is BBuilding) {
							foreach (var sNode in bNode.Nodes) {
								if (sNode.Tag is BStory) {
									foreach (var fNode in sNode.Nodes) {
										var foil = fNode.Tag as BFoil;
										if (foil != null) {
											// Each foil node is checked unless the active view's
											// ExcludedFoils lists its foil.
											fNode.CheckedState = System.Windows.Forms.CheckState.Checked;
											if (man.ViewVisibilities.ExcludedFoils.Contains(foil)) {
												fNode.CheckedState = System.Windows.Forms.CheckState.Unchecked;
											}
										}
									}
								}
							}
						}
					}
				}
				UpdateCheckedStates(man, node);
			}
			isUpdating = false;
		}

		/// <summary>
		/// The isUpdating flag also works as a toggle: a call made while it is set only clears it
		/// and returns, so the call nested inside an update does no work.
		/// </summary>
		void SyncCheckedNodes(ViewMan man, UltraTreeNode node) {
			if (forceFoilSelection) {
				return;
			}
			if (!isUpdating) {
				isUpdating = true;
			} else {
				isUpdating = false;
				return;
			}
			Document doc = node.Tag as Document;
			if (doc == null) {
				isUpdating = false;
				return;
			}
			BEnvironment env = AECManager.GetEnvironment(doc);
			if (env == null) {
				isUpdating = false;
				return;
			}
			// With no ViewMan given, the one from the active view map is used.
			if (man == null) {
				IViewMap map = Torvolio.CyCore.Application.ActiveViewMap;
				if (map == null) {
					isUpdating = false;
					return;
				}
				man = map.ViewMan;
			}
			BBuilding building = null;
			foreach (var bNode in node.Nodes) {
				var b = bNode.Tag as BBuilding;
				// The case to fix is a current building whose node the user has unchecked.
				if (b != null && b == env.CurrentBuilding && bNode.CheckedState == System.Windows.Forms.CheckState.Unchecked) {
					building = b;
					break;
				}
			}
			if (building != null) {
				foreach (var bNode in node.Nodes) {
					var b = bNode.Tag as BBuilding;
					// Another building whose node is not unchecked becomes the current one, and
					// the document node is selected again.
					if (b != null && b != building && bNode.CheckedState != System.Windows.Forms.CheckState.Unchecked) {
						ActivateBuilding(b);
						SelectDocumentNode(man, node);
						isUpdating = false;
						return;
					}
				}
				foreach (var bNode in node.Nodes) {
					var fBNode = bNode.Tag as BFoilShell;
					// With no such building, the first checked foil shell under the document is
					// styled and shown.
					if (fBNode != null && bNode.CheckedState == System.Windows.Forms.CheckState.Checked) {
						ApplyNodeStyle(bNode, true);
						SetFoilVisibility(fBNode, man, true);
						isUpdating = false;
						return;
					}
				}
			}
			BStory story = null;
			UltraTreeNode parent = null;
			foreach (var bNode in node.Nodes) {
				var building2 = bNode.Tag as BBuilding;
				if (building2 != null) {
					foreach (var sNode in bNode.Nodes) {
						var storyNode = sNode.Tag as BStory;
						// The inner break ends only that building's story loop, so when several
						// buildings have an unchecked current story, the last one wins.
						if (storyNode != null && storyNode == building2.CurrentStory && sNode.CheckedState == System.Windows.Forms.CheckState.Unchecked) {
							story = storyNode;
							parent = bNode;
							break;
						}
					}
				}
			}
			if (story != null) {
				foreach (var sNode in parent.Nodes) {
					var s = sNode.Tag as BStory;
					// Another story of the same building whose node is not unchecked becomes the
					// current story.
					if (s != null && s != story && sNode.CheckedState != System.Windows.Forms.CheckState.Unchecked) {
						ActivateStory(s, false);
						SelectDocumentNode(man, node);
						isUpdating = false;
						return;
					}
				}
			}
			isUpdating = false;
		}
	}
}
