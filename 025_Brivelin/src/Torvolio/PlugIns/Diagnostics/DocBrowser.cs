/*
 * A diagnostic child window that shows every open document, and optionally the scene manager, as
 * one tree. Each node's Tag holds the object it stands for, and the context menu and double-click
 * act on the first selected node's Tag. The checkboxes only turn the Refresh button red. Refresh
 * copies them into the four flag fields, and UpdateTree then rebuilds the tree from scratch using
 * only those fields. The view cleanup and black-box clearing actions change the active document
 * and then rebuild the tree.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyCore;
using static Torvolio.CyCore.Document;
using Torvolio.CyCore.Sections;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

using Infragistics.Win.UltraWinTree;

using Torvolio.PlugIns.PowerPlan;

using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Diagnostics
{
	/// <summary>
	/// The four bool fields below are the state that Load, Refresh and UpdateTree share. UpdateTree
	/// reads only these fields and never the checkboxes, so a checkbox change has no effect until
	/// btnRefresh_Click copies it across.
	/// </summary>
	public class DocBrowser : CyBaseChild
	{
		////////////////////////////////////////////////////////////////////////////////
		// Members
		////////////////////////////////////////////////////////////////////////////////

		private System.ComponentModel.IContainer components;
		/// <summary>
		/// This is the only flag that starts as true, so the first tree already includes the
		/// DocumentGroup section with its objects and black boxes.
		/// </summary>
		private bool m_bShowInternals = true;
		/// <summary>
		/// This flag is driven by chkSceneManager, not by a checkbox of the same name. When it is
		/// set, UpdateTree adds a top-level SceneManager node after all documents.
		/// </summary>
		private bool m_bShowUsage;
		/// <summary>
		/// Material usage is only computed when this flag and m_bShowInternals are both set, both
		/// in UpdateTree and in UpdateUsageTree.
		/// </summary>
		private bool m_bSceneManagerMaterials;
		/// <summary>
		/// Texture usage is only computed when this flag and m_bShowInternals are both set.
		/// </summary>
		private bool m_bSceneManagerTextures;

		#region UI members
		/// <summary>
		/// Each node's Tag holds the object it represents: a document, building, view, list, byte
		/// array, chunk, material or scene node. The menu handlers only act when the Tag is a
		/// BaseObject.
		/// </summary>
		private Infragistics.Win.UltraWinTree.UltraTree docTree;
		private GroupBox grpInternals;
		private CheckBox chkMaterials;
		private CheckBox chkTextures;
		private GroupBox grpBlackBox;
		private Button btnRemoveAll;
		private Label lblShowUsage;
		private CheckBox chkShowInternals;
		private ContextMenuStrip contextMenu;
		private System.Windows.Forms.ToolStripMenuItem menuItemSelect;
		private System.Windows.Forms.ToolStripMenuItem menuItemRemove;
		private System.Windows.Forms.ToolStripMenuItem menuItemProperties;
		private CheckBox chkSceneManager;
		private GroupBox grpViews;
		private Button btnDeleteLostViews;
		/// <summary>
		/// The ForeColor of this button signals pending changes. Handlers set it red when the tree
		/// is out of date, and btnRefresh_Click resets it to black before rebuilding.
		/// </summary>
		private Infragistics.Win.Misc.UltraButton btnRefresh;

		#endregion UI members

		////////////////////////////////////////////////////////////////////////////////
		// Constructors
		////////////////////////////////////////////////////////////////////////////////
	
		public DocBrowser() : this(null)
		{
		}

		/// <summary>
		/// Prepare the GUI for single or multi document.
		/// </summary>
		/// <param name="mdiParent">the parent form. If this parameter is null then this Form becomes sdi instead of mdi</param>
		public DocBrowser(Form mdiParent) 
			: base(mdiParent, true)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		////////////////////////////////////////////////////////////////////////////////
		// Code
		////////////////////////////////////////////////////////////////////////////////

		private void btnDeleteLostViews_Click(object sender, EventArgs e)
		{
			// The finally block rebuilds the tree even if an exception escapes the cleanup.
			try
			{
				Document doc = Application.ActiveDocument;
				if (doc == null)
					return;
				ViewCollList colViews = doc.Views;
				// A view is dropped from the collection when it has no ViewMap or no ViewForm. The
				// i-- makes the loop look at the entry that moved into slot i next.
				for (int i = 0; i < colViews.Count; i++)
				{
					IView view = colViews[i];
					if (view.ViewMap == null || view.ViewMap.ViewForm == null)
					{
						colViews.Remove(view);
						i--;
						continue;
					}

					// For a hideable view manager, the view is kept only if some BSection in the
					// manager's document returns this same view from FindSectionView.
					IHideableView viewMan = view.ViewMap?.ViewMan as IHideableView;
					if (viewMan != null)
					{
						var colSections = viewMan?.ViewManDoc.FindBaseObjectsByType<BSection>(false, null, true);
						bool okay = false;
						foreach (BSection section in colSections)
						{
							if (section.FindSectionView() == view)
							{
								okay = true;
								break;
							}
						}

						if (!okay)
						{
							// HardCloseView is set before Close is called on the form.
							viewMan.HardCloseView = true;
							view.ViewMap?.ViewForm?.Close();
							// spezialfall! dokumentansicht wird im MDIMan eingefügt, das wirft aber kein "Application.OnMdiChild*"
							Application.OnMdiChildClosing(view, new System.ComponentModel.CancelEventArgs());
							Application.OnMdiChildClosed(view);

							// The index is stepped back as in the removal branch above, so the
							// entry now at position i is examined next.
							--i;
						}
					}
				}
			}
			finally
			{
				// A null sender is fine here because btnRefresh_Click reads the checkboxes. Any
				// pending checkbox changes are therefore applied in this rebuild as well.
				this.btnRefresh_Click(null, null);
			}
		}

		/// <summary>
		/// Fields go into the checkboxes before UpdateTree runs. Assigning Checked can fire the
		/// CheckedChanged handlers, which color btnRefresh red.
		/// </summary>
		private void DocBrowser_Load(object sender, EventArgs e)
		{
			chkShowInternals.Checked = m_bShowInternals;
			chkSceneManager.Checked = m_bShowUsage;
			chkMaterials.Checked = m_bSceneManagerMaterials;
			chkTextures.Checked = m_bSceneManagerTextures;
			// The sub-options are enabled only while the scene manager box is checked, the same
			// rule chkSceneManager_CheckedChanged applies.
			chkMaterials.Enabled = chkSceneManager.Checked;
			chkTextures.Enabled = chkSceneManager.Checked;
			UpdateTree();
		}

		/// <summary>
		/// The context menu is attached only when the first selected node's Tag is a BaseObject.
		/// For nodes whose Tag is null or another type, the menu is removed, so its handlers are
		/// not reached from them.
		/// </summary>
		private void docTree_AfterSelect(object sender, SelectEventArgs e)
		{
			// Objekt ermitteln
			BaseObject obj = null;
			if (docTree.SelectedNodes != null
				&& docTree.SelectedNodes.Count > 0)
			{
				obj = docTree.SelectedNodes[0].Tag as BaseObject;
			}
			if (obj == null)
			{
				docTree.ContextMenuStrip = null; // contexmenu deaktivieren
			}
			else
			{
				docTree.ContextMenuStrip = this.contextMenu; // contextmenu aktivieren
			}
		}

		/// <summary>
		/// The tree's DoubleClick event is wired here, so a double-click opens the same dialog as
		/// the Properties menu item.
		/// </summary>
		private void btnShowProperties_Click(object sender, EventArgs e)
		{
			btnProperties_Click(sender, e);
		}

		private void menuItemSelect_Click(object sender, EventArgs e)
		{
			// Objekt ermitteln
			BaseObject obj = null;
			if( docTree.SelectedNodes != null 
				&& docTree.SelectedNodes.Count > 0 )
			{
				obj = docTree.SelectedNodes[0].Tag as BaseObject ;
			}
			if( obj == null )
			{
				return;
			}
			// The object is selected in its own document, which need not be the active one.
			obj.Document.SelectObject(obj, true);
		}

		private void menuItemRemove_Click(object sender, EventArgs e)
		{
			// Objekt ermitteln
			BaseObject obj = null;
			if( docTree.SelectedNodes != null 
				&& docTree.SelectedNodes.Count > 0 )
			{
				obj = docTree.SelectedNodes[0].Tag as BaseObject ;
			}
			if( obj == null )
			{
				return;
			}
			// The tree is not rebuilt here. The removed object's node stays until Refresh, and the
			// red button shows that.
			obj.Document.Remove(obj, UndoMode.None);
			btnRefresh.ForeColor = Color.Red;
		}

		private void btnProperties_Click(object sender, EventArgs e)
		{
			// Objekt ermitteln
			BaseObject obj = null;
			if( docTree.SelectedNodes != null 
				&& docTree.SelectedNodes.Count > 0 )
			{
				obj = docTree.SelectedNodes[0].Tag as BaseObject ;
			}
			if( obj == null )
			{
				return;
			}
			// The properties dialog is owned by the application's MDI window.
			obj.ShowDialog(Torvolio.CyCore.Application.MDIWindow);
		}

		private void btnRefresh_Click(object sender, EventArgs e)
		{
			btnRefresh.ForeColor = Color.Black;
			// The fields are assigned here and in no other method. This is the point where
			// checkbox state becomes tree state.
			m_bShowInternals = chkShowInternals.Checked;
			m_bShowUsage = chkSceneManager.Checked;
			m_bSceneManagerMaterials = chkMaterials.Checked;
			m_bSceneManagerTextures = chkTextures.Checked;
			UpdateTree();
		}

		private void chkMaterials_CheckedChanged(object sender, EventArgs e)
		{
			// Only marks the tree as outdated; the flag is read on the next Refresh.
			btnRefresh.ForeColor = Color.Red;
		}

		private void chkSceneManager_CheckedChanged(object sender, EventArgs e)
		{
			btnRefresh.ForeColor = Color.Red;

			// Unchecking the scene manager box disables the sub-options but keeps their Checked
			// values. Those values are still copied on Refresh.
			chkMaterials.Enabled = chkSceneManager.Checked;
			chkTextures.Enabled = chkSceneManager.Checked;
		}

		private void chkTextures_CheckedChanged(object sender, EventArgs e)
		{
			btnRefresh.ForeColor = Color.Red;
		}

		private void chkShowInternals_CheckedChanged(object sender, EventArgs e)
		{
			btnRefresh.ForeColor = Color.Red;
		}

		private void btnRemoveAll_Click(object sender, EventArgs e)
		{
			// Acts only on the active document, even though the tree lists every document.
			Document doc = Application.ActiveDocument;
			if (doc == null)
			{
				MessageBox.Show("No active document!", "Fatal Error", 
					MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}

			string question = 
				string.Format("This will remove all black-boxed properties and objects from the currently active document {0}.{1}{1}Do you want to continue?",
				doc.DocumentName, 
				Environment.NewLine);
			// Only an explicit OK continues; Cancel or closing the box leaves everything
			// untouched.
			if (DialogResult.OK != MessageBox.Show(question, "Warning!",
				MessageBoxButtons.OKCancel, MessageBoxIcon.Warning))
				return;


			// all levels
			foreach (BFoil foil in doc.DocumentGroup.BaseObjectList)
			{
				// all objects
				foreach (BaseObject obj in foil.BaseObjectList)
				{
					// The loop clears each object's PropertiesBlackBox and each foil's
					// ObjectBlackBox, then the document's DataBlackBox. Any list that is null is
					// skipped.
					var blackBox = obj.Properties.PropertiesBlackBox;
					if (blackBox != null)
						blackBox.Clear();
				}

				// object blackbox
				FileChunkList objChunkList = foil.ObjectBlackBox;
				if (objChunkList != null)
					objChunkList.Clear();
			}

			// document blackbox
			var docChunkList = doc.DataObjects.DataBlackBox;
			// The rebuild that follows calls UpdateTree directly, so it uses the stored flags
			// rather than the checkboxes. Pending checkbox changes stay pending.
			if (docChunkList != null)
				docChunkList.Clear();

			// refresh
			UpdateTree();
		}

		////////////////////////////////////////////////////////////////////////////////
		// Display structure
		////////////////////////////////////////////////////////////////////////////////

		private void UpdateTree()
		{
			// The wait cursor is reset in the finally block even if the rebuild throws. A failed
			// cast partway through leaves the tree only partly filled.
			this.Cursor = Cursors.WaitCursor;
			try
			{
				// Clear
				docTree.Nodes.Clear();

				// sort bboxes
				docTree.NodeLevelOverrides[4].Sort = SortType.Ascending;


				// The sort set above applies to tree level 4, counting document nodes as level 0.
				// That level holds the entries under each Objects node and each ObjectBlackBox
				// node. Node keys extend the parent key with ':' and a GUID, for example "G1" then
				// "G1:B1" then "G1:B1:S1", so keys differ across documents.
				UltraTreeNode docNode;
				foreach (Document doc in Application.DocList)
				{
					docNode = docTree.Nodes.Add(doc.DocumentGuid.ToString(), doc.DocumentName);
					docNode.Tag = doc;

					// Buildings, stories, foils and apartments appear only when AECManager returns
					// an environment for the document.
					BEnvironment env = AECManager.GetEnvironment(doc);
					if (env != null)
					{
						foreach (BBuilding building in env.Buildings)
						{
							UltraTreeNode bldgNode = docNode.Nodes.Add(docNode.Key + ":" +
								building.ObjectGuid.ToString(), building.Props.ObjectName);
							bldgNode.Tag = building;

							foreach (BStory story in building.Stories)
							{
								UltraTreeNode stry = bldgNode.Nodes.Add(bldgNode.Key + ":" +
									story.ObjectGuid.ToString(), story.Props.ObjectName);
								stry.Tag = story;

								foreach (IBaseObject baseObject in story.Foils.BaseObjectList)
								{
									// Every entry is cast to BFoil. Any other type throws
									// InvalidCastException and ends the rebuild.
									BFoil foil = (BFoil)baseObject;
									stry.Nodes.Add(stry.Key + ":" +
										foil.ObjectGuid.ToString(), foil.Name).Tag = foil;
								}
							}

							foreach (BApartment appt in building.Apartments)
							{
								// Apartment keys are built from docNode.Key, giving for example
								// "G1:A1", while their nodes sit under the building node.
								bldgNode.Nodes.Add(docNode.Key + ":" +
									appt.ObjectGuid.ToString(), appt.Props.ObjectName).Tag = appt;
							}
						}
					}


					//Views node
					UltraTreeNode viewsNode = docNode.Nodes.Add(docNode.Key + ", Views", ResourceHelper.GetString("strViews"));
					viewsNode.Tag = doc.Views;

					foreach (IView view in doc.Views)
					{
						// A view is labelled with its name and runtime type, for example "Plan
						// (SomeView)".
						string name = string.Format("{0} ({1})", view.ViewName, view.GetType().Name);
						viewsNode.Nodes.Add(viewsNode.Key + ":" + view.ViewGuid.ToString(),name).Tag = view;
					}

					// Shows every foil of the document group with its objects, property black
					// boxes and chunk lists.
					if (m_bShowInternals)
					{
						UltraTreeNode foilsNode = docNode.Nodes.Add(docNode.Key + ", Foils", ResourceHelper.GetString("strDocumentGroup"));
						foilsNode.Tag = doc.DocumentGroup;

						// Levels of DocumentGroup
						foreach (IBaseObject baseObject in doc.DocumentGroup.BaseObjectList)
						{
							BFoil foil = (BFoil)baseObject;
							string sLevelName = string.Format("{0} ({1})", foil.NameExtended, foil.GetType().Name);
							UltraTreeNode foilNode = foilsNode.Nodes.Add(foilsNode.Key + ":" + foil.ObjectGuid.ToString(), sLevelName);
                            // Foils that are not selectable are drawn light gray.
                            if (foil.IsSelectable)
                            {
                                foilNode.Override.NodeAppearance.ForeColor = Color.Black;
                            }
                            else
                            {
                                foilNode.Override.NodeAppearance.ForeColor = Color.LightGray;
                            }
							foilNode.Tag = foil;
							// The Objects node shows the count of the foil's object list, for
							// example "Objects (12)".
							UltraTreeNode subFoilsNode = foilNode.Nodes.Add(foilNode.Key + ", Objects",
								string.Format("Objects ({0})", foil.BaseObjectList.Count));
							subFoilsNode.Tag = foil.BaseObjectList;

							// Objects in Level
							foreach (IBaseObject childObject in foil.BaseObjectList)
							{
								BaseObject obj = (BaseObject)childObject;
								sLevelName = string.Format("{0} ({1})", obj.GetType().Name, obj.ObjectGuid);
								UltraTreeNode subObject = subFoilsNode.Nodes.Add(subFoilsNode.Key + ":" + obj.ObjectGuid, sLevelName);
								// Objects that are currently selected are drawn red.
								if ( obj.IsSelected )
								{
									subObject.Override.NodeAppearance.ForeColor = Color.Red;
								}
								else
								{
									subObject.Override.NodeAppearance.ForeColor = Color.Black;
								}
								subObject.Tag = obj;

								// PropertiesBlackBox
                                ArrayList propsBlackBox = obj.Properties.PropertiesBlackBox;
								if (propsBlackBox != null)
								{
									UltraTreeNode propsNode =
										subObject.Nodes.Add(subObject.Key + ", Props",
										string.Format("PropertiesBlackBox ({0} Elements)", propsBlackBox.Count));
									propsNode.Tag = propsBlackBox;

									int i = 0;
									// Each black-box entry is read as a byte array. The running
									// index keeps the child keys unique, as in ":Props0" and
									// ":Props1".
									foreach (byte[] data in propsBlackBox)
									{
										sLevelName = string.Format("Unknown properties ({0} Bytes)", data.Length);
										propsNode.Nodes.Add(propsNode.Key + ":Props" + i.ToString(), sLevelName).Tag = data;
										i++;
									}
								}

                                // Children of a BSubFoil are listed one level below the object.
                                // They get no Tag, so the context menu stays off for them, and
                                // their keys are built from subFoilsNode.Key.
                                if (obj is BSubFoil foilObj)
                                {
									// subfoils
                                    foreach (IBaseObject baseObj2 in foilObj.BaseObjectList)
                                    {
                                        var subObj = (BaseObject)baseObj2;
                                        sLevelName = string.Format("{0} ({1})", subObj.GetType().Name, subObj.ObjectGuid);
                                        subObject.Nodes.Add(subFoilsNode.Key + ":" + subObj.ObjectGuid, sLevelName);
                                    }
                                }
                            }

							// ObjectBlackBox
							FileChunkList objChunkList = foil.ObjectBlackBox;
							if (objChunkList != null)
							{
								UltraTreeNode chunkNode =
									foilNode.Nodes.Add(foilNode.Key + ", Chunks",
									string.Format("ObjectBlackBox ({0} Elements)", objChunkList.Count));
								chunkNode.Tag = objChunkList;

								int i = 0;
								foreach (FileChunk chunk in objChunkList)
								{
									// Each chunk is opened to read a string and then an Int32, and
									// is closed again before the next one. A read of "Wall" and
									// 1024 gives the label "Wall (1024 Bytes)".
									BinaryReader reader = chunk.OpenRead();
									string chunkName = reader.ReadString();
									int nNum = reader.ReadInt32();
									chunk.Close();

									sLevelName = string.Format("{0} ({1} Bytes)", chunkName, nNum);
									chunkNode.Nodes.Add(chunkNode.Key + ":Chunk" + i.ToString(), sLevelName).Tag = chunk;
									i++;
								}
							}
						}
					}

					// Only the active document's node starts expanded.
					if (doc == Application.ActiveDocument)
					{
						docNode.Expanded = true;
					}
				}
				// This section does not depend on any document and is added once, after all of
				// them.
				if (m_bShowUsage)
				{
					UltraTreeNode smB = docTree.Nodes.Add("SceneManager", "SceneManager");
					smB.Tag = null;

					/* Materials */
					UltraTreeNode matsN = smB.Nodes.Add("SceneManager.Materials", "Materials");
					IMaterialList mats = SceneManager.GetMaterials(false);
					matsN.Tag = mats;
					MaterialUsageInfoCollection matuic = null;
					// FindUsers runs only when both flags are set; otherwise materials are listed
					// without any user children.
					if (m_bShowInternals && m_bSceneManagerMaterials)
					{
						matuic = new MaterialUsageInfoCollection(mats);
						matuic.FindUsers();
					}
					foreach (IMaterial material in mats)
					{
						UltraTreeNode matN = matsN.Nodes.Add(material.GUID.ToString(),
							capmi(material));
						matN.Tag = material;

						if (matuic != null)
						{
							// In the usage results, users that are base objects are drawn green.
							// Users that are default base properties are gray, and other property
							// users are blue. A material with usage info but no users is drawn
							// red.
							MaterialUsageInfo matui = matuic[material.GUID];
							if (matui != null)
							{
								int i = 0;
								foreach (MaterialUsageInfoEntry muie in matui.Users)
								{
									string ue;
									if (muie.UsingBaseObject != null)
										ue = $"{muie.UsingBaseObject.GetType().Name} ({muie.UsingBaseObject.ObjectGuid})";
									else
										ue = $"{muie.UsingBaseProperties.GetType().Name} ({muie.UsingBaseProperties.ObjectName})";
									UltraTreeNode uN = matN.Nodes.Add(matN.Key + ":User" + i.ToString(), ue);
									if (muie.UsingBaseObject != null)
										uN.Override.NodeAppearance.ForeColor = Color.Green;
									else
										uN.Override.NodeAppearance.ForeColor = muie.DefaultBasePropertiess ? Color.Gray : Color.Blue;
									uN.Tag = muie;
									i++;
								}

								if (matui.Users.Count == 0)
								{
									matN.Override.NodeAppearance.ForeColor = Color.Red;
								}
							}
						}
					}

					/* Textures */
					UltraTreeNode texsN = smB.Nodes.Add("SceneManager.Textures", "Textures");
					ITextureList texs = SceneManager.GetTextures();
					texsN.Tag = texs;
					TextureUsageInfoCollection texuic = null;
					if (m_bShowInternals && m_bSceneManagerTextures)
					{
						texuic = new TextureUsageInfoCollection(texs);
						texuic.FindUsers();
					}
					foreach (ITexture texture in texs)
					{
						string format = string.Format("{0} ({1})", texture.Name, texture.GUID);
						// Any exception for one texture is swallowed, so the remaining textures
						// are still listed.
						try
						{
							UltraTreeNode texN = texsN.Nodes.Add(texture.GUID.ToString(), format);
							texN.Tag = texture;

							if (texuic != null)
							{
								TextureUsageInfo texui = texuic[texture.GUID];
								// A texture with no usage entry keeps its node but gets no user
								// children.
								if (texui == null)
									continue;

								int i = 0;
								foreach (IMaterial mat in texui.Users)
								{
									UltraTreeNode uN = texN.Nodes.Add(texN.Key + ":User" + i.ToString(), capmi(mat));
									uN.Tag = mat;
									i++;
								}

								// Textures that no material uses are drawn red.
								if (texui.Users.Count == 0)
								{
									texN.Override.NodeAppearance.ForeColor = Color.Red;
								}
							}
						}
						catch
						{
						}
					}

					/* SceneNodes */
					UltraTreeNode objsN = smB.Nodes.Add("SceneManager.Objects", "Objects");
					ISceneNodeList sns = SceneManager.GetSceneNodes(false);
					objsN.Tag = sns;
					UltraTreeNode objsIsN = objsN.Nodes.Add("InternalObjects", "Internal Objects");

					foreach (ISceneNode obj in sns)
					{
						// Only root scene nodes are listed here; UpdateUsageTree adds their
						// children recursively.
						if (obj.Parent != null)
						{
							// Has a Parent --> Inside Scene Graph
							continue;
						}

						string objname = obj.Name;
						if (string.IsNullOrEmpty(objname))
							objname = "No Name";

                        foreach (Document document in Application.DocList)
                        {
                            // The label gets the type and document name of the first document
                            // holding a BaseObject with the same GUID. An unnamed node matched
                            // this way reads, for example, "No Name (BWall,House)".
                            var baseObj = (BaseObject)document.FindBaseObjectByGuid(obj.GUID);
                            if (baseObj != null)
                            {
                                objname = string.Format("{0} ({1},{2})", objname, baseObj.GetType().Name, document.DocumentName);
                                break;
                            }
                        }

						// Nodes that report IsInternal go under "Internal Objects"; all others go
						// directly under "Objects".
						UpdateUsageTree(obj, obj.IsInternal ? objsIsN : objsN, objname);
					}
				}
			}
			finally
			{
				this.Cursor = Cursors.Default;
			}

		} // UpdateTree

		/// <summary>
		/// Recursively adds a scene node and its subtree. Keys are fresh random GUIDs, so the same
		/// node GUID can appear more than once without a key collision. The label is, for example,
		/// "Roof (guid) (TypeName)".
		/// </summary>
		private void UpdateUsageTree(
			ISceneNode obj, UltraTreeNode parentNode, string nameAdd)
		{
			string objname =
				string.Format("{0} ({1}) ({2})", nameAdd, obj.GUID, obj.GetType().Name);
			UltraTreeNode objN = parentNode.Nodes.Add(Guid.NewGuid().ToString(), objname);
			objN.Tag = obj;

			// The material child is only shown under the same two flags that enable material usage
			// in UpdateTree.
			if (obj.Material != null && m_bShowInternals && m_bSceneManagerMaterials)
			{
				UltraTreeNode matN = objN.Nodes.Add(Guid.NewGuid().ToString(), 
					"Material: " + capmi(obj.Material));
				matN.Tag = obj.Material;
                matN.Override.NodeAppearance.ForeColor = Color.Green;
			}

			// Children that are null are skipped. Each child is labelled with its own Name, not
			// with the document decoration its root received.
			for (int i = 0; i < obj.ChildCount; i++)
			{
				ISceneNode child = obj.GetChild(i);
				if (child != null)
				{
					UpdateUsageTree(child, objN, child.Name);
				}
			}
		}

		/// <summary>
		/// Builds a material label of the form "Name (GUID, BaseTexture, NormalMap)". An empty name
		/// becomes "NoName", and a missing map shows a "NO ..." text. For example, "Brick" with
		/// texture "brick.png" and no normal map gives "Brick (guid, brick.png, NO NormalMap)".
		/// </summary>
		private static string capmi(IMaterial mat)
		{
			System.Text.StringBuilder bui = new System.Text.StringBuilder(
				mat.Name.Length == 0 ? "NoName" : mat.Name);
			bui.Append(" (");
			bui.Append(mat.GUID.ToString());
			bui.Append(", ");
			if (mat.HasTexture)
			{
				bui.Append(mat.BaseTexture.Name);
			}
			else
			{
				bui.Append("NO BaseTexture");
			}
			bui.Append(", ");
			if (mat.HasNormalMap)
			{
				bui.Append(mat.NormalMap.Name);
			}
			else
			{
				bui.Append("NO NormalMap");
			}
			bui.Append(")");

			return bui.ToString();
		}

		////////////////////////////////////////////////////////////////////////////////
		// Windows Form Designer generated code
		////////////////////////////////////////////////////////////////////////////////

		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung.
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DocBrowser));
            this.components = new System.ComponentModel.Container();
            this.docTree = new Infragistics.Win.UltraWinTree.UltraTree();
            this.btnRefresh = new Infragistics.Win.Misc.UltraButton();
            this.grpInternals = new System.Windows.Forms.GroupBox();
            this.chkSceneManager = new System.Windows.Forms.CheckBox();
            this.lblShowUsage = new System.Windows.Forms.Label();
            this.chkShowInternals = new System.Windows.Forms.CheckBox();
            this.chkTextures = new System.Windows.Forms.CheckBox();
            this.chkMaterials = new System.Windows.Forms.CheckBox();
            this.grpBlackBox = new System.Windows.Forms.GroupBox();
            this.btnRemoveAll = new System.Windows.Forms.Button();
            this.contextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.menuItemProperties = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemRemove = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemSelect = new System.Windows.Forms.ToolStripMenuItem();
            this.grpViews = new System.Windows.Forms.GroupBox();
            this.btnDeleteLostViews = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.docTree)).BeginInit();
            this.grpInternals.SuspendLayout();
            this.grpBlackBox.SuspendLayout();
            this.contextMenu.SuspendLayout();
            this.grpViews.SuspendLayout();
            this.SuspendLayout();
            // 
            // docTree
            // 
            resources.ApplyResources(this.docTree, "docTree");
            this.docTree.Name = "docTree";
            this.docTree.AfterSelect += new Infragistics.Win.UltraWinTree.AfterNodeSelectEventHandler(this.docTree_AfterSelect);
            this.docTree.DoubleClick += new System.EventHandler(this.btnShowProperties_Click);
            // 
            // btnRefresh
            // 
            resources.ApplyResources(this.btnRefresh, "btnRefresh");
            this.btnRefresh.Name = "btnRefresh";
            this.btnRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // grpInternals
            // 
            resources.ApplyResources(this.grpInternals, "grpInternals");
            this.grpInternals.Controls.Add(this.chkSceneManager);
            this.grpInternals.Controls.Add(this.lblShowUsage);
            this.grpInternals.Controls.Add(this.chkShowInternals);
            this.grpInternals.Controls.Add(this.chkTextures);
            this.grpInternals.Controls.Add(this.chkMaterials);
            this.grpInternals.Name = "grpInternals";
            this.grpInternals.TabStop = false;
            // 
            // chkSceneManager
            // 
            resources.ApplyResources(this.chkSceneManager, "chkSceneManager");
            this.chkSceneManager.Name = "chkSceneManager";
            this.chkSceneManager.UseVisualStyleBackColor = true;
            this.chkSceneManager.CheckedChanged += new System.EventHandler(this.chkSceneManager_CheckedChanged);
            // 
            // lblShowUsage
            // 
            resources.ApplyResources(this.lblShowUsage, "lblShowUsage");
            this.lblShowUsage.Name = "lblShowUsage";
            // 
            // chkShowInternals
            // 
            resources.ApplyResources(this.chkShowInternals, "chkShowInternals");
            this.chkShowInternals.Name = "chkShowInternals";
            this.chkShowInternals.UseVisualStyleBackColor = true;
            this.chkShowInternals.CheckedChanged += new System.EventHandler(this.chkShowInternals_CheckedChanged);
            // 
            // chkTextures
            // 
            resources.ApplyResources(this.chkTextures, "chkTextures");
            this.chkTextures.Name = "chkTextures";
            this.chkTextures.CheckedChanged += new System.EventHandler(this.chkTextures_CheckedChanged);
            // 
            // chkMaterials
            // 
            resources.ApplyResources(this.chkMaterials, "chkMaterials");
            this.chkMaterials.Name = "chkMaterials";
            this.chkMaterials.CheckedChanged += new System.EventHandler(this.chkMaterials_CheckedChanged);
            // 
            // grpBlackBox
            // 
            resources.ApplyResources(this.grpBlackBox, "grpBlackBox");
            this.grpBlackBox.Controls.Add(this.btnRemoveAll);
            this.grpBlackBox.Name = "grpBlackBox";
            this.grpBlackBox.TabStop = false;
            // 
            // btnRemoveAll
            // 
            resources.ApplyResources(this.btnRemoveAll, "btnRemoveAll");
            this.btnRemoveAll.Name = "btnRemoveAll";
            this.btnRemoveAll.UseVisualStyleBackColor = true;
            this.btnRemoveAll.Click += new System.EventHandler(this.btnRemoveAll_Click);
            // 
            // contextMenu
            // 
            this.contextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemSelect,
            this.menuItemRemove,
            this.menuItemProperties});
            this.contextMenu.Name = "contextMenu";
            resources.ApplyResources(this.contextMenu, "contextMenu");
            // 
            // menuItemProperties
            // 
            this.menuItemProperties.Name = "menuItemProperties";
            resources.ApplyResources(this.menuItemProperties, "menuItemProperties");
            this.menuItemProperties.Click += new System.EventHandler(this.btnProperties_Click);
            // 
            // menuItemRemove
            // 
            this.menuItemRemove.Name = "menuItemRemove";
            resources.ApplyResources(this.menuItemRemove, "menuItemRemove");
            this.menuItemRemove.Click += new System.EventHandler(this.menuItemRemove_Click);
            // 
            // menuItemSelect
            // 
            this.menuItemSelect.Name = "menuItemSelect";
            resources.ApplyResources(this.menuItemSelect, "menuItemSelect");
            this.menuItemSelect.Click += new System.EventHandler(this.menuItemSelect_Click);
            // 
            // grpViews
            // 
            resources.ApplyResources(this.grpViews, "grpViews");
            this.grpViews.Controls.Add(this.btnDeleteLostViews);
            this.grpViews.Name = "grpViews";
            this.grpViews.TabStop = false;
            // 
            // btnDeleteLostViews
            // 
            resources.ApplyResources(this.btnDeleteLostViews, "btnDeleteLostViews");
            this.btnDeleteLostViews.Name = "btnDeleteLostViews";
            this.btnDeleteLostViews.UseVisualStyleBackColor = true;
            this.btnDeleteLostViews.Click += new System.EventHandler(this.btnDeleteLostViews_Click);
            // 
            // DocBrowser
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.grpViews);
            this.Controls.Add(this.grpInternals);
            this.Controls.Add(this.grpBlackBox);
            this.Controls.Add(this.btnRefresh);
            this.Controls.Add(this.docTree);
            this.Name = "DocBrowser";
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.DocBrowser_Load);
            ((System.ComponentModel.ISupportInitialize)(this.docTree)).EndInit();
            this.grpInternals.ResumeLayout(false);
            this.grpInternals.PerformLayout();
            this.grpBlackBox.ResumeLayout(false);
            this.contextMenu.ResumeLayout(false);
            this.grpViews.ResumeLayout(false);
            this.ResumeLayout(false);

		}


	}
}
