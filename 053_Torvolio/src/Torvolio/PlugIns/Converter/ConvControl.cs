/*
 * Handles browsing, previewing, editing and saving in the converter control. A tree selection sets
 * currentDirectory, and updateListView fills the file list through FileHandler, storing each
 * visited folder as a FileView in the back/forward history. Selecting a file runs
 * LoadPreviewObject, which picks a scene loader; an asynchronous load reports back through the
 * status tick into ObjectLoaded, which adds the node to the preview and binds sceneGraphTree.
 * EnableDisableMaterialUI then enables the tool strip, whose buttons change the preview or edit
 * selectedSceneNodes and mark the editor dirty. Saving goes through the editor as a .cyg file or
 * through a scene writer, and ProgressDialog converts a whole directory.
 */
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Dialogs;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Threading;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;
using TorvolioObjectScaling;
using Infragistics.Win.Misc;
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Converter 
{
	/// <summary>
	/// Control for converting asynchron graphic/textur-files in a user special controled file-list and preview-window.
	/// </summary>
	public partial class ConvControl : UserControl
	{

		/// <summary>
		/// Creates a top-level tree node for a fixed folder. Name holds the full path with a
		/// trailing separator and Tag holds the RootNodes value. A non-null Tag later makes
		/// treeFiles_AfterSelect use Name as the directory instead of the node's display path. The
		/// node's subfolders are loaded at once.
		/// </summary>
		private void AddRootNode(String nodeName, RootNodes nodeTag, string nodeFullPath,ShellIcons.DefaultShellIcons imageIndex)
		{
			TreeNode rootNode = new TreeNode(nodeName);
			rootNode.Name = nodeFullPath + Torvolio.PrilaZo.Configuration.CyConfig.DefaultPathSeparator;
			rootNode.Tag = nodeTag;

			this.treeFiles.Nodes.Add(rootNode);
			
			rootNode.ImageIndex = (int) imageIndex;

			// Load the Path for the node
			fileHandler.GetSubDirs(rootNode, true, wildcards, true);

			rootNode.SelectedImageIndex = rootNode.ImageIndex;
		}

        private void toolbarFiles_ButtonClick ( object sender, ToolStripItemClickedEventArgs e)
		{
            // The action is chosen by the clicked item's position, in the order of the Action
            // enum, so reordering tbExplorer changes what each button does.
            switch (tbExplorer.Items.IndexOf(e.ClickedItem))
			{
                case 0:
					//Refresh
					updateListView(false, System.IO.Path.GetFileName(strPathSelected));
					break;
                case 1:
                    //back-button
                    btnBack_Click();
					break;
                case 2:
                    //forward-button
                    btnForward_Click();
					break;
				case 3:
					this.listFiles.View = View.Details;
					break;
				case 4:
					this.listFiles.View = View.List;
					break;
				case 5:
					this.listFiles.View = View.LargeIcon;
					break;
				case 6:
					btnFilter_Click();
					break;
				case 7:
					// Catalog looks for the default scene path below the drive root at index 3.
					// Selecting the found node also raises treeFiles_AfterSelect when the
					// selection changes, and the list is then filled again. If the path isn't
					// found, the view stays as it is; any failure is only logged.
					try 
					{
						// Switch the TreeView to the default path
						
						TreeNode defaultNode = this.fileHandler.FindDirectory( 
							this.treeFiles.Nodes[3], 
							Torvolio.PrilaZo.IO.IOManager.IORegistry[Torvolio.PrilaZo.IO.CyFileType.Scene].DefaultPaths.GetDefaultPath() );
						
						if (defaultNode != null)
						{
							this.treeFiles.SelectedNode = defaultNode;

							// Update Listview
							updateListView(true, string.Empty);
						}
					}
					catch( System.Exception error )
					{
						Logging.Log (this, error.Message);
					}
					
					break;
			}
		}

		/// <summary>
		/// Updates the selection from a click in the preview. A plain click replaces the selection
		/// with the hit sub node, or clears it when nothing was hit. Shift adds the hit node and
		/// Control toggles it. The keys are compared for equality, so Shift and Control held
		/// together act like a plain click.
		/// </summary>
		private void TorvolioPreview_ObjectClicked(object sender, IObjectPickedEventArgs e)
		{
			if( System.Windows.Forms.Control.ModifierKeys != Keys.Shift &&
				System.Windows.Forms.Control.ModifierKeys != Keys.Control )
			{
				for (int i=0; i<selectedSceneNodes.Count; i++)
					selectedSceneNodes[i].Selected = false;
				
				selectedSceneNodes.Clear();

				if (e.SubNode != null)
				{
					selectedSceneNodes.Add( e.SubNode );
					e.SubNode.Selected = true;
				}
				
			}
			else
			{
				if (System.Windows.Forms.Control.ModifierKeys == Keys.Shift)
				{
					if (e.SubNode != null && !e.SubNode.Selected)
					{
						e.SubNode.Selected = true;
						selectedSceneNodes.Add( e.SubNode );
					}
				}

				if (System.Windows.Forms.Control.ModifierKeys == Keys.Control)
				{
					if (e.SubNode != null)
					{
						if (e.SubNode.Selected)
							selectedSceneNodes.Remove( e.SubNode );
						else
							selectedSceneNodes.Add( e.SubNode );

						e.SubNode.Selected = ! e.SubNode.Selected;
					}
				}
			}

			// The scene tree gets the new list, then the buttons are enabled or disabled for it
			// and the preview is redrawn to show the highlight.
			sceneGraphTree.SetSelectedNodes( selectedSceneNodes );
			
			EnableDisableMaterialUI();

			TorvolioPreview.Redraw();
		}


		/// <summary>
		/// On the first moving event of a drag the folder tree height is recorded; the flag keeps
		/// later moving events from overwriting it.
		/// </summary>
		private void splitter1_SplitterMoving(object sender, System.Windows.Forms.SplitterEventArgs e)
		{
			if (!treeAboveHalfHeight)
			{
				oldTreeHeight = this.treeFiles.Height;
				treeAboveHalfHeight = true;
			}
		}

		/// <summary>
		/// After the drag the recorded height is restored, so the folder tree ends the drag with
		/// the height it had before.
		/// </summary>
		private void splitter1_SplitterMoved(object sender, System.Windows.Forms.SplitterEventArgs e)
		{
			treeAboveHalfHeight = false;
			this.treeFiles.Height = oldTreeHeight;
		}

		/// <summary>
		/// Tree: Shows the data of the folder / combines selectable and view-link for hd
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void listFiles_SelectedIndexChanged(object sender, System.EventArgs e)
		{
            // previewSelectionIsCleared is set while the Cancel branch below clears the selection,
            // because clearing raises this event again and must not prompt a second time.
            if (previewSelectionIsCleared || listFiles.SelectedItems.Count == 0)
                return;

			lblLoadingResult.Visible = false;
			lblWaitWriting.Visible = false;
            
            // Unsaved edits are settled before switching: Yes saves, No drops the dirty flag, and
            // Cancel clears the new selection and keeps the current object.
            if (sceneGraphTree.Editor != null && sceneGraphTree.Editor.IsDirty)
			{
				DialogResult res = MessageBox.Show(ResourceHelper.GetString("msgSaveObject"), ResourceHelper.GetString("strSaveObjectTitle"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);

				if (res == DialogResult.Yes)
				{
					sceneGraphTree.Editor.ApplyAndSave();
				}
				if (res == DialogResult.No)
				{
					sceneGraphTree.Editor.IsDirty = false;
				}
				if (res == DialogResult.Cancel)
				{
                    previewSelectionIsCleared = true;
                    if (listFiles.SelectedItems.Count > 0)
                        listFiles.SelectedItems.Clear();
                    previewSelectionIsCleared = false;
					return;
				}
                ReleasePreview();
			}
			
			selectedSceneNodes.Clear();

			strPathSelected = String.Copy(listFiles.SelectedItems[0].Text);

			String strDir = currentDir;

            // A name that is a drive once a separator is added is used as the whole path. Any
            // other name is joined to currentDir, e.g. "D:\Models\" and "car.3ds" give
            // "D:\Models\car.3ds".
            if (!FileHandler.IsDrive(new DirectoryInfo(FileHandler.AddPathSeperator(strPathSelected))))
            {
                strDir += strPathSelected;
            }
            else
            {
                strDir = strPathSelected;
            }
            // Whether a directory exists at the path decides folder or file; anything that is not
            // a directory is treated as a file to preview.
            bool isDir = new DirectoryInfo(strDir).Exists;
			if (!isDir)
			{
				// For a file, currentDirectory goes back to the listed folder, undoing an earlier
				// folder selection, and the preview load starts.
				currentDirectory = currentDir;
				LoadPreviewObject(currentDirectory + strPathSelected);
			}
			else
			{
				// For a folder, currentDirectory points into it with a trailing separator, so
				// directory conversion and the context menus act on that folder; the preview is
				// hidden.
				currentDirectory = strDir + System.IO.Path.DirectorySeparatorChar;

				TorvolioPreview.Visible = false;
				EnableDisableMaterialUI();
			}


			// The context menu entries depend on whether a file or a directory is selected
			mnuContextFileViewConvertObject.Visible = !isDir;
			mnuContextFileViewSaveAs.Visible = !isDir;
			mnuContextFileViewConvertDir.Visible = isDir;
		}

		/// <summary>
		/// A double-click launches a file with its registered program, goes up one level for the
		/// ".." entry at index 0, or opens a listed folder by selecting the child tree node with
		/// the same text.
		/// </summary>
		private void listFiles_DoubleClick(object sender, System.EventArgs e)
		{
            if (listFiles.SelectedItems.Count == 0) return;
            int clickedItemIndex = listFiles.SelectedItems[0].Index;

			/* If the object is actually no directory but a file, launch it from
			 * this directory:
			 */
            if (this.treeFiles.SelectedNode.Parent != null &&
                File.Exists(currentDirectory + listFiles.SelectedItems[0].Text))
            {
                this.fileHandler.LaunchRegisteredFile(Path.Combine(this.currentDirectory, this.listFiles.SelectedItems[0].Text));
                return;
            }
            else if (clickedItemIndex == 0 && listFiles.SelectedItems[0].Text == "..")
            {
                treeFiles.SelectedNode = treeFiles.SelectedNode.Parent;
            }
            else
            {
                string selName = this.listFiles.SelectedItems[0].Text;
                // Items up to subDirIndex, as set by AddFilesToView, are matched by text against
                // the children of the selected tree node.
                if (clickedItemIndex <= subDirIndex) // clicked in thfe ListView Header area
                {                                    // but on one of the folders

                    for (int iScan = 0; iScan < this.treeFiles.SelectedNode.Nodes.Count; ++iScan)
                    {
                        if (this.treeFiles.SelectedNode.Nodes[iScan].Text == selName)
                        {
                            this.treeFiles.SelectedNode = this.treeFiles.SelectedNode.Nodes[iScan];
                            break;
                        }
                    }
                }
            }
            // The subfolders of the selected node's children are loaded before the node is
            // expanded.
            GetSubDirs(treeFiles.SelectedNode);
            treeFiles.SelectedNode.Expand();
		}

		/// <summary>
		/// RenameFile takes the new path first and the old one second. When it fails, CancelEdit
		/// keeps the old label; either way the list is refreshed and asked to select the new name.
		/// </summary>
		private void listFiles_AfterLabelEdit( object sender,
			System.Windows.Forms.LabelEditEventArgs e )
		{
			String oldText = listFiles.Items[e.Item].Text;
			String newText = e.Label;

			// the user canceled the renaming
			if ( newText == null )
			{
				e.CancelEdit = true;
				return;
			}

			if( !fileHandler.RenameFile(currentDirectory+newText, currentDirectory+oldText) )
			{
				e.CancelEdit = true;
			}

			updateListView(false, newText);
		}

		/// <summary>
		/// Delete removes every selected item, each path built from currentDirectory and the item
		/// text, then relists. F5 relists and reselects the current file by name.
		/// </summary>
		private void listFiles_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Delete)
            {
                string[] strFiles = new string[listFiles.SelectedItems.Count];
                for (int i = 0; i < listFiles.SelectedItems.Count; i++)
                    strFiles[i] = currentDirectory + listFiles.SelectedItems[i].Text;
                fileHandler.DeleteFiles( strFiles, true );
				updateListView(false,string.Empty);
			}

			if( e.KeyCode == Keys.F5)
			{
				updateListView(false,System.IO.Path.GetFileName(strPathSelected));
			}

		}

		/// <summary>
		/// Same deletion as the Delete key in listFiles_KeyDown.
		/// </summary>
		private void mnuContextFileViewDelete_Click(object sender, System.EventArgs e)
		{
			string[] tmpFiles = new string[listFiles.SelectedItems.Count];
			for(int i = 0;i < listFiles.SelectedItems.Count;i++)
				tmpFiles[i] = currentDirectory+listFiles.SelectedItems[i].Text;

			fileHandler.DeleteFiles( tmpFiles, true );
			updateListView(false,string.Empty);
		}

		private void mnuContextFileViewRename_Click(object sender, System.EventArgs e)
		{
			// Renaming starts only while label editing is on, which updateListView turns off when
			// the computer root is listed.
			if (listFiles.SelectedItems.Count == 0) 
				return;

			if (this.listFiles.LabelEdit == true)
			{
				listFiles.SelectedItems[0].BeginEdit();
			}
		}

		private void mnuContextFlieViewConvertObj_Click(object sender, System.EventArgs e)
		{
            btnConvertObject_Click();
		}

		private void mnuContextFileViewSaveAs_Click(object sender, System.EventArgs e)
		{
            ConvertAndSaveObject();
        }

		/// <summary>
		/// Bound both to the tree's menu and to the file list's convert-directory entry.
		/// </summary>
		private void mnuContextTreeViewConvertObj_Click(object sender, System.EventArgs e)
		{
            ConvertAndSaveDir();
		}

		private void mnuContextTreeViewDelete_Click(object sender, System.EventArgs e)
		{
			string[] tmpFiles = new string[1];
			// Picks the path to delete. If the node text is not part of currentDirectory, it is
			// taken as a subfolder of it, e.g. "D:\Models\" and "Cars" give "D:\Models\Cars".
			// Otherwise the node's own path is used: Name without the trailing separator for a
			// node with a Tag, or FileHandler.LogPath of its display path.
			if(currentDirectory.IndexOf(treeFiles.SelectedNode.Text) == -1)
				tmpFiles[0] = currentDirectory+treeFiles.SelectedNode.Text;
			else
				tmpFiles[0] = treeFiles.SelectedNode.Tag != null ? treeFiles.SelectedNode.Name.TrimEnd(Path.DirectorySeparatorChar) : FileHandler.LogPath(treeFiles.SelectedNode.FullPath);

			fileHandler.DeleteFiles( tmpFiles, true );
			updateListView(false,string.Empty);
		}

		private void mnuContextTreeViewRename_Click(object sender, System.EventArgs e)
		{
			// LabelEdit is switched on in InitializeComponent, so this starts editing the selected
			// node; treeFiles_AfterLabelEdit then renames the folder.
			if( this.treeFiles.LabelEdit == true)
			{
				treeFiles.SelectedNode.BeginEdit();
			}
		}

		/// <summary>
		/// Recomputes the texture coordinates of every selected node with cylindrical mapping, and
		/// InvalidateCaches makes the preview use the changed coordinates. The planar and spherical
		/// handlers below differ only in the mode.
		/// </summary>
		private void mnuItem_TexCylinder_Click(object sender, System.EventArgs e)
		{
			foreach (ISceneNode node in this.selectedSceneNodes)
			{
				node.RecalcTexcoords( TextureMode.Cylinder );
			}
            this.torvolioPreview.InvalidateCaches();
		}	

		private void mnuItem_TexPlanar_Click (object sender, System.EventArgs e)
		{
			foreach (ISceneNode node in this.selectedSceneNodes)
			{
				node.RecalcTexcoords (TextureMode.Planar);
			}
            this.torvolioPreview.InvalidateCaches();
		}

		private void mnuItem_TexSphere_Click (object sender, System.EventArgs e)
		{
			foreach (ISceneNode node in this.selectedSceneNodes)
			{
				node.RecalcTexcoords (TextureMode.Sphere);
			}
            this.torvolioPreview.InvalidateCaches();
        }
        #region TreeView
				/// <summary>
		/// Tree: Changes the name of the directory in new texted
		/// </summary>
		/// <param name="sender"></param>
        private void treeFiles_AfterLabelEdit(object sender, NodeLabelEditEventArgs e)
		{
			string oldText = e.Node.Text;
			string newText = e.Label;

			// the user canceled the renaming
			if ( newText == null )
			{
				e.CancelEdit = true;
				return;
			}
			
			try 
			{
				newText = currentDirectory.Substring(0, currentDirectory.LastIndexOf(oldText))+newText;
			}
			catch 
			{
				e.CancelEdit = true;
				return;
			}

			// RenameFile gets the new path first and the old directory second; the label reverts
			// when it fails.
			if( !fileHandler.RenameFile(newText, currentDirectory) )
			{
				e.CancelEdit = true;
			}
		
			updateListView(false, newText);
		}

		/// <summary>
		/// Tree: If an new treefactor selected, the subdirs and there files will be shown and continued in handler
		/// </summary>
		/// <param name="sender"></param>
		private void treeFiles_AfterExpand(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// Top-level nodes had their children loaded when they were created, so only deeper
			// nodes load the next level when expanded.
			if ( e.Node == null ) return;
			if ( e.Node.Parent != null )
			{
				GetSubDirs(e.Node);
			}
			
			return;
		}

		/// <summary>
		/// Tree: Sets a shadowed treenode border if an treenode will viewed in the list
		/// </summary>
		/// <param name="sender"></param>
		private void treeFiles_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
            // Skipped while back/forward navigation sets the selection (addNodesmode false), so
            // restoring a view adds no history entry.
            if ( addNodesmode && e.Node != null)
			{
				treeFiles.Nodes.IndexOf(e.Node);
				lblDirectoryError.Visible = false;

				// Root nodes with a Tag keep their directory in Name. Other nodes map their
				// display path through FileHandler.LogPath, and the computer root itself maps to
				// null.
				if (e.Node.Tag != null)
				{
					currentDirectory = e.Node.Name;
				}
				else
				{
					if (FileHandler.LogPath(e.Node.FullPath + System.IO.Path.DirectorySeparatorChar) == strRootNode + System.IO.Path.DirectorySeparatorChar)
						currentDirectory = null;
					else
						currentDirectory = FileHandler.LogPath(e.Node.FullPath) + System.IO.Path.DirectorySeparatorChar;
				}

				// currentDir keeps the last real directory, so selecting the computer root doesn't
				// lose the base used for list item paths.
				if (currentDirectory != null)
					currentDir = currentDirectory;
    
				// Passing true records this folder in the history at bufferingIndex.
				updateListView(true, string.Empty);
			}
			return;
		}
        #endregion
		private void lblLoadingResult_Resize(object sender, System.EventArgs e)
		{
            // Centres the label in the preview panel, e.g. a 400 pixel wide panel and a 100 pixel
            // wide label give Left 150.
            lblLoadingResult.Left = this.panelPreview.Width / 2 - lblLoadingResult.Width / 2;
            lblLoadingResult.Top = this.panelPreview.Height / 2 - lblLoadingResult.Height / 2;
		}

		private void lblDirectoryError_TextChanged(object sender, System.EventArgs e)
		{
			// Centres the error message over the file list whenever its text changes.
			lblDirectoryError.Left = listFiles.Left  + listFiles.Width / 2 - lblDirectoryError.Width / 2;
			lblDirectoryError.Top = listFiles.Top + listFiles.Height / 2 - lblDirectoryError.Height / 2;
		}
        private void ConvControl_Click(object sender, System.EventArgs e)
        {
            // Clicking the control itself stops a running preview load.
            ConvertControl_Stop();
        }

        private void previewStop_Click(object sender, System.EventArgs e)
        {
            ConvertControl_Stop();
        }

        private void sceneGraphTree_ObjectChanged(object sender)
        {
            // Only an editor working on a .cyg file, in any letter case, turns the save button on.
            if (Path.GetExtension(sceneGraphTree.Editor.FilePath).ToLower() == ".cyg")
                btnSaveObject.Enabled = true;
        }

        private void panelTreeAndProp_SizeChanged(object sender, EventArgs e)
        {
            // When the preview is hidden, the folder tree takes the whole panel. A tree height of
            // zero, or one at least the control's height, is reset to two thirds of it with
            // integer division, e.g. Height 700 gives 700 / 3 * 2 = 466.
            if (this.TorvolioPreview == null) return;
            if (this.TorvolioPreview.Visible == false)
                treeFiles.Height = panelTreeAndProp.Height;
            if (treeFiles.Height >= Height || treeFiles.Height == 0)
                treeFiles.Height = Height / 3 * 2;
}
        private void tbConvert_ButtonClick(object sender, ToolStripItemClickedEventArgs e)
        {

            // Starts at -1 and becomes the clicked item's position in tbAppearenceStyle, which
            // equals its PreviewButton value.
            PreviewButton buttonClicked = (PreviewButton)(-1);

            for (int i = 0; i < tbAppearenceStyle.Items.Count; i++)
            {
                if (e.ClickedItem == tbAppearenceStyle.Items[i])
                {
                    buttonClicked = (PreviewButton)i;
                }
            }

            // Check if display style button was clicked

            if (buttonClicked < PreviewButton.Seperator1)
            {
                // Display mode buttons sit before the first separator. Clicking one clears the
                // check marks of the strip's buttons, so only the new mode ends up checked.
                for (int i = 0; i < tbAppearenceStyle.Items.Count; i++)
                {
                    ToolStripButton btn = tbAppearenceStyle.Items[i] as ToolStripButton;

                    if (btn != null)
                        btn.Checked = false;
                }
            }

            
            // Drop-down items such as the light source and texture coordinate buttons are not
            // ToolStripButtons and do nothing here; their menu entries have their own Click
            // handlers.
            ToolStripButton crtButton = e.ClickedItem as ToolStripButton;

            if (crtButton != null)
            {

                switch (buttonClicked)
                {
                    case PreviewButton.GouroudTextured:
                        TorvolioPreview.DisplayMode = DisplayMode.GouraudShaded;
                        crtButton.Checked = true;
                        break;
                    case PreviewButton.FlatTextured:
                        TorvolioPreview.DisplayMode = DisplayMode.FlatShadedTextured;
                        crtButton.Checked = true;
                        break;
                    case PreviewButton.FlatShaded:
                        TorvolioPreview.DisplayMode = DisplayMode.FlatShaded;
                        crtButton.Checked = true;
                        break;

                    case PreviewButton.DisplayModeWire:
                        TorvolioPreview.DisplayMode = DisplayMode.WireFrame;
                        crtButton.Checked = true;
                        break;

                    case PreviewButton.DisplayModeHiddenWire:
                        TorvolioPreview.DisplayMode = DisplayMode.HiddenWireFrame;
                        crtButton.Checked = true;
                        break;
                    case PreviewButton.ShowFaceNormals:
                        // The normals display is toggled on the preview and the check mark is read
                        // back from it, so both agree.
                        TorvolioPreview.ShowFaceNormals = !TorvolioPreview.ShowFaceNormals;
                        crtButton.Checked = TorvolioPreview.ShowFaceNormals;
                        break;
                    case PreviewButton.ShowVertexNormals:
                        TorvolioPreview.ShowVertexNormals = !TorvolioPreview.ShowVertexNormals;
                        crtButton.Checked = TorvolioPreview.ShowVertexNormals;
                        break;
                    case PreviewButton.SaveObject:
                        // Save and Convert both write the object as a .cyg file through
                        // btnConvertObject_Click.
                        btnConvertObject_Click();
                        break;
                    case PreviewButton.SaveObjectAs:
                        ConvertAndSaveObject();
                        break;
                    case PreviewButton.ConvertFile:
                        btnConvertObject_Click();
                        break;
                    case PreviewButton.ChangeMaterial:
                        this.EditMaterial();
                        break;
                    case PreviewButton.LoadDefaults:
                        if( sceneGraphTree.Editor != null )
                        {
                            // The settings are edited on converterSettings, and on OK the editor
                            // receives a new ConverterSettings built from them rather than the
                            // shared instance.
                            if( this.converterSettings.ShowDialog(this) == DialogResult.OK )
                            {
                                sceneGraphTree.Editor.Settings = new ConverterSettings(converterSettings);
                            }
                        }
                        break;
                    case PreviewButton.RevertFaces:
                        RevertFaces();
                        break;
                    case PreviewButton.RecalcNormals:
                        RecalcNormals();
                        break;
                    case PreviewButton.ApplyTransform:
                        ApplyTransform();
                        break;
                    case PreviewButton.CombineMaterials:
                        CombineMaterials();
                        break;
                    case PreviewButton.CombineObjects:
                        CombineObjects();
                        break;
                    case PreviewButton.RotateLeft:
                        // Turns the current object a quarter turn about Z (PI/2 = 90 degrees) and
                        // repaints; Rotate right turns by -PI/2.
                        TorvolioPreview.CurrentObject.TransformControl.RotateZ(Math.PI / 2);
                        this.TorvolioPreview.Refresh();
                        break;
                    case PreviewButton.RotateRight:
                        TorvolioPreview.CurrentObject.TransformControl.RotateZ(-Math.PI / 2);
                        this.TorvolioPreview.Refresh();
                        break;

                }
            }
        }

		/// <summary>
		/// The object will loaded, converted, transformed and saved in special location
		/// </summary>
		public void ConvertAndSaveObject()
		{
            // Needs an object bound to the scene tree.
            if (sceneGraphTree.VisuPreview == null)
                return;
            CySaveFileDialog SaveObject = new CySaveFileDialog(CyFileType.Scene, IOManager.IORegistry[CyFileType.Scene].Writers);
            // The dialog starts in the last used save folder, or in the current directory when
            // none is stored or the stored one no longer exists. The chosen folder is written to
            // the settings for the next start.
            if(lastSaveFileAsPath == string.Empty || !Directory.Exists(lastSaveFileAsPath))
                lastSaveFileAsPath = CurrentDir;
            SaveObject.InitialFolder = new Torvolio.PrilaZo.IO.FileSystemFolder(lastSaveFileAsPath);
            if (SaveObject.ShowDialog(this.ParentForm) == System.Windows.Forms.DialogResult.OK)
            {
                sceneGraphTree.Editor.FilePath = SaveObject.ChosenFile;
                string ext = Path.GetExtension(SaveObject.ChosenFile);
                lastSaveFileAsPath = Path.GetDirectoryName(SaveObject.ChosenFile);
                Converter.Settings["LastPathes", "SaveAs"] = lastSaveFileAsPath;
                ISceneNodeWriter sceneNodeWriter = null;
                // A matching writer without asynchronous support is remembered but the scan goes
                // on, and the first matching asynchronous writer ends it. Writers [sync .obj,
                // async .obj] for "car.obj" pick the second; if none matches, nothing is saved.
                foreach (Torvolio.PrilaZo.IO.IWriter writer in IOManager.IORegistry[CyFileType.Scene].Writers)
                {
                    Torvolio.CyVisu.Public.ISceneNodeWriter sceneNodeWriterSearch = writer as ISceneNodeWriter;

                    if (sceneNodeWriterSearch.SupportedFileTypes.IncludesExtension(ext))
                    {
                        if (!sceneNodeWriterSearch.AsynchronousSupport)
                        {
                            sceneNodeWriter = sceneNodeWriterSearch;
                        }
                        else
                        {
                            sceneNodeWriter = sceneNodeWriterSearch;
                            break;
                        }
                    }
                }
                if (sceneNodeWriter == null)
                    return;
                // Synchronous writers and .cyg files take the editor path. With no current object,
                // the scene is saved directly and IsDirty becomes the inverse of the result. With
                // one, btnConvertObject_Click saves the chosen path with its extension replaced,
                // so "D:\out\car.obj" becomes "D:\out\car.cyg".
                if (!sceneNodeWriter.AsynchronousSupport || ext == ".cyg")
                {
                    /* Saving a cyg can't be made asynchronously because its problem
                     * is a wave4 bug with asynchronous writing activated. The same
                     * problem might occur in other cases. For now this means that
                     * we have to catch it here.
                     */

                    if (torvolioPreview.CurrentObject == null)
                    {
                        sceneGraphTree.Editor.IsDirty = !TorvolioPreview.Scene.SaveAsObject(SaveObject.ChosenFile);
                        sceneGraphTree.Editor.RefreshEmbeddedChunks();
                    }
                    else
                    {
                        btnConvertObject_Click();
                        return;
                    }
                }
                else
                {
                    // An asynchronous writer works on a clone from CreateSaveObject while the
                    // preview is hidden behind the wait label.
                    this.lblWaitLoading.Visible = false;
                    this.TorvolioPreview.Visible = false;
                    this.lblWaitWriting.Visible = true;
                    

                    Application.DoEvents();	// Paint the 'Please wait' label

                    try 
                    {
                        bool res = false;
                        currentSaveObject = CreateSaveObject();

                        // Save the file
                        if (sceneNodeWriter != null)
                        {
                            res = sceneNodeWriter.Write(currentSaveObject, SaveObject.ChosenFile);
                        }

                        // A false result is turned into an exception, so it reaches the same log
                        // entry and message as other failures.
                        if (!res)
                            throw new BaseInvalidOperationException("'ISceneNodeWriter.Write' failed.");
                    }
                    catch (Exception error)
                    {
                        Logging.Log(this, "ConvertAndSaveObject", error.Message, LoggingType.Error);
                        System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString("strConversionFailed"), ResourceHelper.GetString("strConvertTitle"),
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    }
                    finally
                    {
                        // The clone is disposed and the preview shown again whether or not writing
                        // succeeded.
                        ReleaseSaveObject();
                        this.lblWaitWriting.Visible = false;
                        this.TorvolioPreview.Visible = true;
                    }
                }
                // Relists so a new file shows up, keeping the previous selection by name.
                updateListView(false, System.IO.Path.GetFileName(strPathSelected));
            }

		}

		/// <summary>
		/// Menuitem: Convert Directory
		/// </summary>
		private void ConvertAndSaveDir()
		{
            // CurrentDir is null while the computer root is selected, so there is no directory to
            // convert.
            if (CurrentDir == null)
            {
                System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString("strPleaseChooseDir"), ResourceHelper.GetString("strCategoryName"),
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }

            // The dialog gets converterData, with the current directory, and converterSettings;
            // any result but OK stops here.
            converterData.CurrentDirectory = currentDirectory;
            CyListDialog convertDlg = new CyListDialog();
            ArrayList dialogData = new ArrayList();
            dialogData.Add(converterData);
            dialogData.Add(converterSettings);
            if (convertDlg.ShowDialog(this, dialogData) != DialogResult.OK)
                return;

            this.Cursor = Cursors.WaitCursor;
            this.Enabled = false;

            string[] filesInDir = GetFilesToConvert();

            this.Enabled = true;
            this.Cursor = Cursors.Default;

            // Convert all files with the progress dialog
            ProgressDialog pControl = new ProgressDialog(filesInDir, true, converterSettings, converterData);
            // ProgressDialog converts every collected file with the same settings and directory
            // data.
            pControl.ShowDialog(this);
        }

		/// <summary>
		/// Collects the files of the current directory that can be loaded as scene
		/// </summary>
		private string[] GetFilesToConvert()
		{
            // With no filter (*.*), the pattern becomes the list of loadable scene extensions:
            // ".3ds" and ".obj" give "*.3ds;*.obj;", and the trailing semicolon is then removed.
            string fileWildcards = Wildcards;
            if (fileWildcards == "*.*")
            {
                FileTypeDescriptionList loadableTypes = IOManager.IORegistry[CyFileType.Scene].LoadableFileTypes;
                fileWildcards = string.Empty;
                foreach (IFileTypeDescription typeDescription in loadableTypes)
                {
                    FileTypeDescription description = (FileTypeDescription)typeDescription;
                    fileWildcards = fileWildcards + "*" + description.DefaultExtension + ";";
                }
                fileWildcards = fileWildcards.Remove(fileWildcards.Length - 1, 1);
            }

            // With subfolders the search starts at CurrentDir. Without them, the trailing
            // separator is cut first, so "D:\Models\" becomes "D:\Models".
            if (converterData.WithSubDirs)
                return (string[])FileHandler.SubDirsAllFiles(new ArrayList(), fileWildcards, CurrentDir).ToArray(typeof(string));

            return (string[])FileHandler.GetTheFiles(fileWildcards, CurrentDir.Remove(CurrentDir.Length - 1, 1)).ToArray(typeof(string));
		}

        //Abbruch laufender Asynchroner Vorgänge
        private void ConvertControl_Stop()
        {
            // Detaches the running load and drops the references to it, so a later ObjectLoaded
            // finds no ioThread and only clears the scene tree's file name. The scene tree is
            // unbound from the preview while readObjectFile is set, and the wait label and the
            // flag are reset. Errors are only logged.
            try
            {
                if (ioThread != null)
                {
                    ioThread.eventStatusTick -= new StatusTickHandler(ioThread_eventStatusTick);
                    ioThread = null;
                    this.asyncSink = null;
                }
                GC.Collect();
                if (readObjectFile && TorvolioPreview != null)
                {
                    sceneGraphTree.VisuPreview = null;
                }

                lblWaitLoading.Visible = false;
                readObjectFile = true;
            }
            catch (Exception error)
            {
                Logging.Log(this, "StopPreviewLoading", error.Message, LoggingType.Error);
            }
        }

        /// <summary>
        /// History entries up to bufferingIndex are the visited folders, and the current one is
        /// buffering[bufferingIndex - 1]. Back steps one down, e.g. index 3 becomes 2 and
        /// buffering[1] is shown. At index 1 Back is disabled, and Forward is always enabled again.
        /// </summary>
        private void btnBack_Click()
		{
			if (bufferingIndex > 1)
			{
				bufferingIndex--;

				if (bufferingIndex == 1)
					tbExplorer.Items[1].Enabled = false;
				tbExplorer.Items[2].Enabled = true;

				FileView tmpFileView = (FileView)buffering[bufferingIndex-1];

				// addNodesmode false keeps treeFiles_AfterSelect from relisting and adding a
				// history entry while the node is selected.
				addNodesmode = false;
				this.treeFiles.SelectedNode = tmpFileView.CurrentNode;
				subDirIndex = tmpFileView.SubDirIndex;
				updateListView(false, string.Empty);

				listFiles.SelectedIndices.Clear();
				// The stored list selection is restored; a negative index means nothing was
				// selected.
				if (tmpFileView.SelectedIndex >= 0)
					listFiles.SelectedIndices.Add(tmpFileView.SelectedIndex);

				addNodesmode = true;
			}
		}

        /// <summary>
        /// Saves the edited object as a .cyg file next to the file it was loaded from.
        /// </summary>
        private void btnConvertObject_Click()
		{
            if (sceneGraphTree.VisuPreview == null)
                return;
            // Nothing happens when the target folder can't be written.
            if (!Torvolio.PrilaZo.IO.IOManager.IsDirWriteable(
                              Path.GetDirectoryName(sceneGraphTree.Editor.FilePath), true, null))
                return;
            try
            {
                this.Cursor = Cursors.WaitCursor;
                string tmpStr = sceneGraphTree.Editor.FilePath;
                    // Cuts the path at its last dot and adds .cyg; the length expression equals
                    // LastIndexOf("."), so "D:\m\car.3ds" gives "D:\m\car.cyg". For a path without
                    // a dot, Substring throws, which ends in the conversion-failed message.
                    sceneGraphTree.Editor.FilePath = tmpStr.Substring(0, tmpStr.Length - (tmpStr.Length - tmpStr.LastIndexOf("."))) + ".cyg"; 


				if (File.Exists(sceneGraphTree.Editor.FilePath))
                {

					DialogResult res = MessageBox.Show(ResourceHelper.GetString("strObjectFileExists"), ResourceHelper.GetString("strTitleObjectFileExists"), MessageBoxButtons.YesNo);
                    // Declining to overwrite puts the original path back.
                    if (res == DialogResult.No)
                    {
                        sceneGraphTree.Editor.FilePath = tmpStr;
                        return;
                    }
                }

                // torvolioPreview is also locked while a loader is chosen and started, so saving and
                // starting a load cannot overlap.
                lock (torvolioPreview)
                {
                    // On success, strPathSelected holds the full .cyg path and the list is
                    // refreshed with that file selected.
                    if (sceneGraphTree.Editor.ApplyAndSave())
                    {
						System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString("strConvertedObjectHasBeenSaved1") + sceneGraphTree.Editor.FilePath +
							ResourceHelper.GetString("strConvertedObjectHasBeenSaved2"), 
							ResourceHelper.GetString("strConvertTitle"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        strPathSelected = sceneGraphTree.Editor.FilePath;
                        EnableDisableMaterialUI();
                        updateListView(false, System.IO.Path.GetFileName(strPathSelected));
                    }
                    else
                        throw new BaseException ("Saving of object failed!");
                    
                }

            }
            catch
            {
                 System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString("strConversionFailed"), ResourceHelper.GetString("strConvertTitle"),
                     MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

		/// <summary>
		/// Forward shows buffering[bufferingIndex], the entry after the current one, and then
		/// advances. With 3 entries and index 2, buffering[2] is shown, the index becomes 3 and
		/// Forward is disabled.
		/// </summary>
		private void btnForward_Click()
        {
			if (bufferingIndex <= buffering.Count-1)
			{
				FileView tmpview = (FileView)buffering[bufferingIndex];
				addNodesmode = false;
				this.treeFiles.SelectedNode = tmpview.CurrentNode;
				subDirIndex = tmpview.SubDirIndex;
				updateListView(false, string.Empty);

				listFiles.SelectedIndices.Clear();
				if (tmpview.SelectedIndex >= 0)
					listFiles.SelectedIndices.Add(tmpview.SelectedIndex);

				if (bufferingIndex++ == buffering.Count-1)
					tbExplorer.Items[2].Enabled = false;
				tbExplorer.Items[1].Enabled = true;

				addNodesmode = true;
			}
			return;
		}

		/// <summary>
		/// The old drive flags are cloned first, so the code can detect which drive kinds the
		/// dialog switched on or off. Cancel leaves everything unchanged.
		/// </summary>
		private void btnFilter_Click()
		{  
            //Saving the old Drives
            bool[] oldDrives = (bool[])bDrives.Clone();

            // Activate filter dialog
            FilterDialog filterDlg = new FilterDialog();
			if ( filterDlg.ShowDialog() == DialogResult.Cancel ) return;

            // Saving the Drives
            bDrives = filterDlg.Drives;
            // Drive flags are stored as Local, Removable, Remote, the order in which the
            // constructor reads them.
            Converter.Settings["Drives", "Local"] = bDrives[0];
            Converter.Settings["Drives", "Removable"] = bDrives[1];
            Converter.Settings["Drives", "Remote"] = bDrives[2];
            

            // Saving the Filter
			wildcards = filterDlg.Wildcards;

			// Check if dialog has changed filter or not
            // If checkbox filteractive is disabled set Filter active to false! +
			if (!filterDlg.FilterActive)
			{
                Converter.Settings["Filter", "Enabled"] = false;
                ((Torvolio.PrilaZo.Configuration.CyConfigBase)Converter.Settings).Configuration.PersistChanges();
			}
			else
			{
				// Save current filter name
                Converter.Settings["Filter", "Enabled"] = true;
                Converter.Settings["Filter", "Name"] = filterDlg.FilterName;
                Converter.Settings["Filter", "Wildcards"] = wildcards;
                ((Torvolio.PrilaZo.Configuration.CyConfigBase)Converter.Settings).Configuration.PersistChanges();
			}

            // Testing if new or old drive!
            bool reloadNewDrive = false;
            bool cullOldDrive = false;
            // Old [on, on, off] and new [on, off, on] set both flags, so remote drives are added
            // to the drive root and removable ones hidden.
            for (int i = 0; i < oldDrives.Length; i++)
                if (!oldDrives[i] && bDrives[i])
                    reloadNewDrive = true;   
                else if (oldDrives[i] && !bDrives[i]) 
                    cullOldDrive = true;

            /* Reload all drives to reflect changes that were caused by
             * the filter (if filter active).
             */
            if (reloadNewDrive) // New drives added
                this.fileHandler.FindDrives(this.treeFiles.Nodes[3], this.wildcards, this.bDrives);
            if (cullOldDrive)
                this.fileHandler.UpdateVisibleDrives(this.treeFiles.Nodes[3], this.bDrives);


			updateListView(false, System.IO.Path.GetFileName(strPathSelected));
		}

		/// <summary>
		/// Loads the subfolders of each child of the node, one level below it; the last argument
		/// marks the children of a node with a Tag.
		/// </summary>
		private void GetSubDirs(TreeNode rootNode)
		{
			
			Cursor = Cursors.WaitCursor;
			int subNodesCount = rootNode.Nodes.Count;
			for ( int i = 0; i < subNodesCount; i++)
				fileHandler.GetSubDirs(rootNode.Nodes[i], false, wildcards, rootNode.Tag != null);
			Cursor = Cursors.Default;
		}

		/// <summary>
		/// Searches for subdirs and populates the files in the list
		/// </summary>
		/// <param name="addToView">true: add the files to the view and the back buffering</param>
		/// <param name="selectedFileName">file to select in the list</param>
		private void updateListView(Boolean addToView, string selectedFileName)
		{
			// subDirIndex is reset here, then set by AddFilesToView.
			subDirIndex = -1;

			if (addToView)
			{
				// A new visit is inserted at bufferingIndex, which then moves past it; entries
				// after it stay in the list. A null FileView means the folder couldn't be read,
				// and the error label shows the folder's name.
				FileView tmpFileView = fileHandler.AddFilesToView(treeFiles.SelectedNode, listFiles, 
					ref subDirIndex, wildcards, selectedFileName);

				if (tmpFileView != null)
				{
					tmpFileView.CurrentNode = treeFiles.SelectedNode;

					buffering.Insert(bufferingIndex++, tmpFileView);
				}
				else
				{
					lblDirectoryError.Visible = true;
					lblDirectoryError.Text = string.Format(ResourceHelper.GetString("msgDirectoryError"), treeFiles.SelectedNode.Text);
				}
			}
			else
			{
				// Without a history entry, the subfolders of the selected node are loaded again
				// before the list is refilled.
				if (treeFiles.SelectedNode == null) return;
				fileHandler.GetSubDirs(treeFiles.SelectedNode, false, wildcards, treeFiles.SelectedNode.Tag != null);
				fileHandler.AddFilesToView(treeFiles.SelectedNode, listFiles, ref subDirIndex, wildcards, 
					selectedFileName);
			}

			// Files can only be renamed inside a real directory
			if (currentDirectory == null)
			{
				listFiles.LabelEdit = false;
				return;
			}
			listFiles.LabelEdit = true;
		}	

		/// <summary>
		/// Clears the preview and loads the given file into it
		/// </summary>
		/// <param name="file">path with the file</param>
		private void LoadPreviewObject(string file)
		{
			// Any running load is stopped, and the preview is cleared and hidden before the new
			// file is loaded.
			ConvertControl_Stop();
			TorvolioPreview.CurrentObject = null;
			EnableDisableMaterialUI();
			this.Cursor = Cursors.AppStarting;
			TorvolioPreview.ClearScene();
			TorvolioPreview.Visible = false;

			// .aco files are added straight to the preview and bound to the scene tree, without a
			// loader.
			if (string.Compare(System.IO.Path.GetExtension(file).ToLower(), ".aco", true) == 0)
			{
				TorvolioPreview.ClearScene();
				TorvolioPreview.CurrentObject = TorvolioPreview.AddObject(file);
				TorvolioPreview.ShowAll();
				EnableDisableMaterialUI();
				sceneGraphTree.Filename = file;
				sceneGraphTree.VisuPreview = TorvolioPreview;
				return;
			}

			LoaderType loaderType = AsyncLoadAndShowObj(file);
			// DoEvents processes pending messages, such as painting, before the result is handled.
			Application.DoEvents();
			// An error goes through ObjectLoaded, which with no ioThread resets the cursor, the
			// wait label and the scene tree's file name. An asynchronous load is finished later by
			// the status tick, and None does nothing more.
			if (loaderType == LoaderType.Error)
				ObjectLoaded();
			// A synchronous load has finished here, so its object is shown at once.
			if (loaderType == LoaderType.NotAsynchrone)
			{
				lblWaitLoading.Visible = false;
				TorvolioPreview.ShowAll();
				EnableDisableMaterialUI();
			}
		}
		
		/// <summary>
		/// The library is loaded and converts the file asynchron.
		/// </summary>
		/// <param name="file">path with the file</param>
		/// <returns></returns>
		private LoaderType AsyncLoadAndShowObj(string file)	
		{
			// Locking torvolioPreview keeps choosing and starting a loader apart from the save in
			// btnConvertObject_Click.
			lock (torvolioPreview)
			{
				string extension = System.IO.Path.GetExtension(file);
            
				// Build type filter and look which loader can be used
				ISceneNodeLoader loader = null;

				
				// The first pass takes the first loader that supports the extension and loads
				// asynchronously. The second pass, run only if none does, takes any loader for the
				// extension. With both a synchronous and an asynchronous .obj loader, the
				// asynchronous one wins.
				foreach (ILoader loadersearchalone in 
					IOManager.IORegistry[CyFileType.Scene].Loaders)
				{
					ISceneNodeLoader loaderSearch = loadersearchalone as ISceneNodeLoader;
						if (loaderSearch.SupportedFileTypes.IncludesExtension(extension) 
							&& loaderSearch.AsynchronousSupport)
					{
						loader = loaderSearch;
						break;
					}
				}

				// Only look for a loader for synchronous loading if no loader was found for asynchronous loading.
				if (loader == null)
				{
					foreach (ILoader curLoader in 
						IOManager.IORegistry[CyFileType.Scene].Loaders)
					{
						ISceneNodeLoader tmpLoader = curLoader as ISceneNodeLoader;

						if (tmpLoader.SupportedFileTypes.IncludesExtension(extension))
						{
							loader = tmpLoader;
							break;
						}
					}
				}
				
				if (loader == null)
					return LoaderType.None;

				this.lblWaitLoading.Visible = true;

				try 
				{ 
					if (!loader.AsynchronousSupport)
					{
						// Synchronously load the 3D file
						this.TorvolioPreview.Scene.AddObject(
							loader.Load(file) );

						// The loaded node was added last, so the last scene object becomes
						// CurrentObject.
						this.TorvolioPreview.CurrentObject = 
							this.TorvolioPreview.Scene.Objects[this.TorvolioPreview.Scene.Objects.Count-1];

						return LoaderType.NotAsynchrone;
					}
					else
					{
						// Asynchronously load the 3D file
						Torvolio.CyVisu.Files.AsyncIoData ld 			= new Torvolio.CyVisu.Files.AsyncIoData();
						ld.FileName 		= file;
						// The loader object itself is the thread. The handler is attached before
						// Start, so a tick raised right after starting reaches ObjectLoaded.
						this.ioThread = loader as Torvolio.CyVisu.Files.AsyncIoBase;
						this.ioThread.eventStatusTick += new StatusTickHandler( ioThread_eventStatusTick );

						this.asyncSink = loader.AsyncLoad( ld );
						this.asyncSink.Start();

						return LoaderType.Asynchrone;
					}
				}
				catch
				{
					// Any exception while loading or starting shows a message and reports Error.
					MessageBox.Show(ResourceHelper.GetString("strObjectInvalid"));
					return LoaderType.Error;
				}
			}			
		}

		private void ConvControl_ParentChanged(object sender, System.EventArgs e) 
		{
			// The save prompt is hooked to the owning form's Closing event when the control is
			// placed directly on a form.
			Form parentForm = this.Parent as Form;
			if (parentForm != null)
				parentForm.Closing += new CancelEventHandler(ConvControl_Closing);
		}

		/// <summary>
		/// Runs on the UI thread after a load ends or after an error. While a load exists, the
		/// scene is read from the sink's thread data; a null scene shows the error label, unbinds
		/// the editor and hides the preview.
		/// </summary>
		private void ObjectLoaded()
		{
			try 
			{ 
                if( ioThread != null )
                {
                    ioThread.eventStatusTick -= new StatusTickHandler( ioThread_eventStatusTick );

                    // With readObjectFile false, the result is not shown and the flag is set back
                    // to true.
                    if( this.readObjectFile )
                    {
                        ISceneNode newNode = (asyncSink.BaseThread as Torvolio.CyVisu.Files.AsyncIoBase).Data.Scene;

                        if (newNode != null)
                        {
                            this.TorvolioPreview.Scene.AddObject(newNode);

                            // The node just added is the last scene object, so it becomes
                            // CurrentObject.
                            this.TorvolioPreview.CurrentObject =
                                this.TorvolioPreview.Scene.Objects[this.TorvolioPreview.Scene.Objects.Count - 1];

                            
                            // The scene tree is bound to the loaded file and to the preview;
                            // ConvertControl_Stop and the error path below unbind it.
                            this.sceneGraphTree.Filename = currentDirectory + strPathSelected;
                            this.sceneGraphTree.VisuPreview = TorvolioPreview;

                            this.sceneGraphTree.Filename = currentDirectory + strPathSelected;
							// Correct the zoom level so that the object fits into the view completely.
							
							this.TorvolioPreview.ShowAll( );

							this.TorvolioPreview.Refresh();
                        }
                        else
                        {
							this.lblLoadingResult.Visible = true;
                            lblLoadingResult.Text = ResourceHelper.GetString("strErrorLoadingObject");
							sceneGraphTree.Filename = null;
                            sceneGraphTree.Editor = null;
							TorvolioPreview.Visible = false;

                        }
                        EnableDisableMaterialUI();
                    }
                    else
                    {	
                        readObjectFile = true;
                    }

                    // ioThread is released on every path, so a second call takes the else branch.
                    if (ioThread != null)
                    {
                        ioThread.eventStatusTick -= new StatusTickHandler(ioThread_eventStatusTick);
                        ioThread = null;
                    }

                    GC.Collect();

                }
                else
                    this.sceneGraphTree.Filename = null;

                if (ioThread != null)
                {
                    ioThread.eventStatusTick -= new StatusTickHandler(ioThread_eventStatusTick);
                    ioThread = null;
                }
                
                // Reset cursor
                this.Cursor = Cursors.Default;
    
                lblWaitLoading.Visible = false;
                
            }
            catch (Exception error)
            {
                Logging.Log(this, "ObjectLoaded", error.Message, LoggingType.Error);
            }
		}

		private void panelPreview_SizeChanged(object sender, System.EventArgs e)
		{
            // Centres the three status labels in the preview panel; each Left is half the panel
            // width minus half the label width.
            int left = panelPreview.Width/2;
            lblLoadingResult.Left = left - lblLoadingResult.Width / 2;
            lblLoadingResult.Top = panelPreview.Height / 2 - lblLoadingResult.Height / 2;

            lblWaitLoading.Left = left - lblWaitLoading.Width / 2;
            lblWaitLoading.Top = panelPreview.Height /2 - lblWaitLoading.Height / 2;

            lblWaitWriting.Left = left - lblWaitWriting.Width / 2;
            lblWaitWriting.Top = panelPreview.Height /2 - lblWaitWriting.Height/2;
		}

        private void ReleasePreview()
        {
            EnableDisableMaterialUI();
        }
        
        private void ConvControl_Closing ( object sender, System.ComponentModel.CancelEventArgs e )
		{
            // On closing, unsaved edits are saved on Yes and discarded on No; there is no Cancel,
            // and this handler never cancels the close.
            if (sceneGraphTree.Editor != null &&  sceneGraphTree.Editor.IsDirty )
            {
                DialogResult res = MessageBox.Show(ResourceHelper.GetString("msgSaveObject"), ResourceHelper.GetString("strSaveObjectTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (res == DialogResult.Yes)
                {
                    sceneGraphTree.Editor.ApplyAndSave();
                }
                if (res == DialogResult.No)
                {
                    sceneGraphTree.Editor.IsDirty = false;
                }
            }
            }

        /// <summary>
        /// Selects the nodes again when the texture transform popup closes; selectedSceneNodes
        /// itself is left unchanged.
        /// </summary>
        private void textureTransformSelector_PopupClosed( object sender, EventArgs e )
		{
			// Update scene
			foreach (ISceneNode curSelNode in this.selectedSceneNodes)
				curSelNode.Selected = true;

			TorvolioPreview.Refresh();
		}

		/// <summary>
		/// Shows the selected nodes as unselected while the popup is open, then repaints.
		/// </summary>
		private void textureTransformSelector_PopupOpening( object sender, EventArgs e )
		{
			// Update scene
			foreach (ISceneNode curSelNode in this.selectedSceneNodes)
				curSelNode.Selected = false;

			TorvolioPreview.Refresh();
		}

		private void textureTransformSelector_TextureTransformed(object sender, EventArgs e)
		{
            // The selector edits the first selected node's transform (see
            // EnableDisableMaterialUI), and its values are copied to the rest. For nodes [0..2],
            // [0] is copied into [1] and [2]; with one node or none, the loop doesn't run.
            for (int counter = 1; counter < this.selectedSceneNodes.Count; counter++)
            {
                this.selectedSceneNodes[0].TextureTransform.CopyValuesTo(
                    selectedSceneNodes[counter].TextureTransform);
            }
            this.TorvolioPreview.Refresh();
		}

		private void mnuContextConvTexToMat_Click(object sender, EventArgs e)
		{
            // Both directories are set to currentDirectory, and on OK SceneExporter exports
            // materials from the dialog's choices.
            MatSettings myDialog = new MatSettings();
            myDialog.CurrentDirectory = currentDirectory;
            myDialog.BaseDirectory = currentDirectory;

            if (myDialog.ShowDialog() == DialogResult.OK)
            {
                SceneExporter MatProp = new SceneExporter();
                MatProp.ExportMaterials(myDialog);
            }
        }

		private void mnuContextConvTexToObj_Click(object sender, EventArgs e)
		{
            // Same as the material export, but ExportScenes is called with the object dialog.
            ObjSettings objectDialog = new ObjSettings();
            objectDialog.CurrentDirectory = currentDirectory;
            objectDialog.BaseDirectory = currentDirectory;

            if (objectDialog.ShowDialog() == DialogResult.OK)
            {
                SceneExporter objProp = new SceneExporter();
                objProp.ExportScenes(objectDialog);
            }

        }

		/// <summary>
		/// Builds the object to write. Each non-camera scene object is cloned and its transform
		/// baked into the geometry. No clones gives null, and several clones go under a new group.
		/// A single clone is descended while it has exactly one child, so A with one child B
		/// holding two children yields B.
		/// </summary>
		private ISceneNode CreateSaveObject() 
		{ 
			// The previous save object is disposed first; the new one is kept in currentSaveObject
			// for ReleaseSaveObject.
			ReleaseSaveObject();

			SceneNodeList newSceneNodeList = new SceneNodeList();

			/* Collect all nodes from the current scene, it is up to the user/client application
			 * what is part of the scene, the nodes are cloned */
			foreach (ISceneNode tmpNode in this.TorvolioPreview.Scene.Objects)
			{
				if (!(tmpNode is ICameraNode))
				{
					ISceneNode newSceneNode =  tmpNode.Clone( false, false );

					newSceneNode.ApplyTransformToGeometry();

					newSceneNodeList.Add( newSceneNode );

				}
			}

			if (newSceneNodeList.Count <= 0)
				return null;

			if (newSceneNodeList.Count > 1)
			{
				currentSaveObject = this.TorvolioPreview.CreateGroup();

				foreach (ISceneNode tmpNode in newSceneNodeList)
				{
					currentSaveObject.AddChild( tmpNode );
				}
			}
			else
			{
				currentSaveObject = newSceneNodeList[0];

				while (currentSaveObject.ChildCount == 1)
				{
					currentSaveObject = currentSaveObject.GetChild(0);
				};
			}
			return currentSaveObject;
		}

		private void ReleaseSaveObject()
		{
			if( currentSaveObject != null )
			{
				SceneManager.DisposeSceneNode( currentSaveObject );
				currentSaveObject = null;
			}
		}

		/// <summary>
		/// The last selected node's material is edited. On OK, every other selected node gets its
		/// own clone of it, so with three nodes [2] is edited and [0] and [1] receive clones.
		/// </summary>
		private void EditMaterial()
		{
			// There has to be at least one object to edit a material:
			if (this.selectedSceneNodes.Count == 0)
				return;

            MaterialHandler d = new MaterialHandler(selectedSceneNodes[selectedSceneNodes.Count-1].Material);

            CyListDialog dlgp = new CyListDialog(DialogCreateFlags.Ok | DialogCreateFlags.Cancel | DialogCreateFlags.Apply |
                Torvolio.CyGUI.Base.DialogCreateFlags.ForceApply | Torvolio.CyGUI.Base.DialogCreateFlags.ForceCancel);
            DialogResult result = dlgp.ShowDialog(this, d);
            if (result == DialogResult.OK)
            {
                for (int i = 0; i < selectedSceneNodes.Count-1; i++)
                    selectedSceneNodes[i].Material = (IMaterial)selectedSceneNodes[selectedSceneNodes.Count - 1].Material.Clone();
                btnSaveObject.Enabled = true;
            }
		}
        
		/// <summary>
		/// Applies a dropped path to the node under the mouse: a material file replaces the
		/// material and a bitmap replaces the base texture. If the hit node is selected, every
		/// selected node gets the change; otherwise only the hit node does. Non-string data, an
		/// empty path or a miss do nothing.
		/// </summary>
		private void TorvolioPreview_DragDrop(object sender, DragEventArgs e)
		{
			object objData = e.Data.GetData(DataFormats.StringFormat);
			if (objData == null)
				return;

			Vector3 pos;
			ISceneNode objectHit;
			ISceneNode subHit;
			Point p = Control.MousePosition;
			p = TorvolioPreview.PointToClient(p);
			// The screen mouse position is converted to preview coordinates for picking.
			this.TorvolioPreview.PickObject(p.X, p.Y, out pos, out objectHit, out subHit);
			if (subHit == null)
				return;
	
			string strPath = objData as string;
			if (strPath == null || strPath == string.Empty)
				return;

			CyFileType fileType = IOManager.GetTypeOfFile(strPath);

			if (subHit.Selected)
            {
                foreach (ISceneNode sceneNode in this.selectedSceneNodes)
                {
                    if (fileType == CyFileType.Material)
                        sceneNode.Material = SceneManager.LoadMaterial(strPath);
                    if (fileType == CyFileType.Bitmap)
                        sceneNode.Material.BaseTexture = SceneManager.LoadTexture(strPath);
                }
            }
			
			else
			{
                if (fileType == CyFileType.Material)
                    subHit.Material = SceneManager.LoadMaterial(strPath);
                if (fileType == CyFileType.Bitmap)
                    subHit.Material.BaseTexture = SceneManager.LoadTexture(strPath);
			}
			TorvolioPreview.Redraw();
		}

		private void sceneGraphTree_SelectionChanged(ISceneNodeList list)
		{
			// A new list is filled, so selectedSceneNodes doesn't share the list object the scene
			// tree passed in.
			ISceneNodeList sceneNodes = new SceneNodeList();
			foreach (ISceneNode sceneNode in list)
				sceneNodes.Add(sceneNode);

			selectedSceneNodes = sceneNodes;

			// Show/hide all relevant windows and selectors for the selected material
			EnableDisableMaterialUI();
		}

        private void EnableDisableMaterialUI()
        {
            // Without a current object, the buttons are disabled and the preview is hidden.
            if (this.TorvolioPreview.CurrentObject == null)
            {
                panelButtons.Enabled = false;
                TorvolioPreview.Visible = false;
                return;
            }

            bool selected = this.selectedSceneNodes.Count > 0;
            panelButtons.Enabled = true;
            TorvolioPreview.Visible = true;

            // Can't assign a property of an object to the property of a selector directly!
            textureTransformSelector.TextureTransform =
                selected ? this.selectedSceneNodes[0].TextureTransform : null;
            textureTransformSelector.Enabled = selected;

            // Buttons that work on the selected scene nodes
            tbAppearenceStyle.Items[13].Enabled = selected;
            // Positions follow PreviewButton: 13 ChangeMaterial, 18 RevertFaces, 19 RecalcNormals
            // and 20 RecalcTexcoords need a selection. Positions 21 to 23 (ApplyTransform,
            // CombineMaterials, CombineObjects) work on CurrentObject and stay enabled.
            tbAppearenceStyle.Items[18].Enabled = selected;
            tbAppearenceStyle.Items[19].Enabled = selected;
            tbAppearenceStyle.Items[20].Enabled = selected;
            tbAppearenceStyle.Items[21].Enabled = true;
            tbAppearenceStyle.Items[22].Enabled = true;
            tbAppearenceStyle.Items[23].Enabled = true;

            ((ToolStripButton)tbAppearenceStyle.Items[10]).Checked = false;

            // The save button follows the editor's dirty flag.
            if (sceneGraphTree.Editor != null)
                btnSaveObject.Enabled = sceneGraphTree.Editor.IsDirty;
           
        }

        /// <summary>
        /// Edits on the selected nodes mark the editor dirty, so switching files or closing asks to
        /// save; InvalidateCaches updates the preview. RecalcNormals below works the same way.
        /// </summary>
        private void RevertFaces()
        {
            foreach (ISceneNode sceneNode in selectedSceneNodes)
                sceneNode.RevertFaces();
            this.torvolioPreview.InvalidateCaches();
            this.sceneGraphTree.Editor.IsDirty = true;
        }

        private void RecalcNormals()
        {
            foreach (ISceneNode sceneNode in selectedSceneNodes)
                sceneNode.RecalcNormals();
            this.torvolioPreview.InvalidateCaches();
            this.sceneGraphTree.Editor.IsDirty = true;
        }

        /// <summary>
        /// Bakes the current object's transform into its geometry, then rebuilds the scene tree and
        /// the preview caches. CombineMaterials and CombineObjects below follow the same steps with
        /// WeldMaterials and WeldGeometry.
        /// </summary>
        private void ApplyTransform()
        {
            if (this.TorvolioPreview.CurrentObject != null)
            {
                this.TorvolioPreview.CurrentObject.ApplyTransformToGeometry();

                this.sceneGraphTree.Editor.IsDirty = true;
                this.sceneGraphTree.BuildSceneTree();
                this.torvolioPreview.InvalidateCaches();
            }
        }

        private void CombineMaterials()
        {
            if (this.TorvolioPreview.CurrentObject != null)
            {
                this.TorvolioPreview.CurrentObject.WeldMaterials(true);

                this.sceneGraphTree.Editor.IsDirty = true;

                this.sceneGraphTree.BuildSceneTree();
                this.torvolioPreview.InvalidateCaches();
            }
        }

        private void CombineObjects()
        {
            // Welding is a very time consuming task!
            if (this.TorvolioPreview.CurrentObject != null)
            {
                this.TorvolioPreview.CurrentObject.WeldGeometry();

                this.sceneGraphTree.Editor.IsDirty = true;

                this.sceneGraphTree.BuildSceneTree();
                this.torvolioPreview.InvalidateCaches();
            }
        }

        /// <summary>
        /// Adds a light to the current object after the user sets it up. The dialog previews on a
        /// clone of the object with a clone of the new light attached, and PreviewIndex is that
        /// light's position among the lights extracted from the clone. Only on OK are the settings
        /// copied to the real light and the light parented to the object; otherwise it is disposed.
        /// </summary>
        private void LightSource_Click(object sender, EventArgs e)
        {
            // Create a new LightSource with default properties and display
            // type in Listbox
            if (this.TorvolioPreview.CurrentObject == null) return;

            ILightNode light;
            // The clicked menu entry picks the light type; any sender other than the first three
            // entries gives a spot light.
            if (sender == this.menuItemAmbientLight)
                light = SceneManager.CreateAmbientLight();
            else if (sender == this.menuItemDirectionalLight)
                light = SceneManager.CreateDirectionalLight();
            else if (sender == this.menuItemPointLight)
                light = SceneManager.CreatePositionalLight();
            else
                light = SceneManager.CreateSpotLight();

            light.Enabled = true;
            light.Name = ResourceHelper.GetString("strDefaultLightName");

            LightSourceProperties properties = new LightSourceProperties();
            properties.CopyValuesFrom(light);

            // Class clone's TorvolioPreview.CurrentObject's property 'ExternalPreviewNode'
            // so that internal lights are ignored.
            properties.ExternalPreviewNode = this.TorvolioPreview.CurrentObject.Clone(false, false);
            properties.PreviewNode = properties.ExternalPreviewNode;

            ILightNode tempLight = (ILightNode) light.Clone( false, false );
            tempLight.Parent = properties.PreviewNode;

            SceneNodeList listLights = new SceneNodeList();
            properties.ExternalPreviewNode.ExtractLights( listLights );

            properties.PreviewIndex = listLights.IndexOf( tempLight );

            // Now show dialog for all available light source options
            CyListDialog dlgList = new CyListDialog(
                DialogCreateFlags.Ok | DialogCreateFlags.Cancel | DialogCreateFlags.ForceCancel);
            
            if (dlgList.ShowDialog(this, properties) == DialogResult.OK)
            {
                properties.CopyValuesTo(light);

                // Add a new light source
                light.Parent = this.TorvolioPreview.CurrentObject;

                // Toggle kernel structure to initiate reconstruction
                this.TorvolioPreview.Scene.RemoveObject(this.TorvolioPreview.CurrentObject);
                this.TorvolioPreview.Scene.AddObject(this.TorvolioPreview.CurrentObject);

                this.TorvolioPreview.Redraw();

                // Replenish tree
                this.sceneGraphTree.BuildSceneTree();
            }
            else
                SceneManager.DisposeSceneNode(light);
        }

	}
}
