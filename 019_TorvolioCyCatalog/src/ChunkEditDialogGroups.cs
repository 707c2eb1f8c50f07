/*
 * Dialog that edits the data chunks of a group file: it reads the file into memory, shows the
 * loaded group in a 3D preview with its extents, and offers one editor page per chunk type, each
 * with its own chosen operation. OnInitDialog must run before pages can see existing chunks,
 * because AddChunkDataPage looks them up in the objectFile that OnInitDialog reads. Changing the
 * chunk type swaps the shown page and restores that type's operation, and changing the operation
 * stores it on the selected item. On OK, OnFinishingDialog resolves every item's operation,
 * applies it to objectFile through WriteChunkToObject or RemoveChunkFromObject, and writes
 * objectFile back to DataPath.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Drawing;
using System.Windows.Forms;
using System.Text;
using Infragistics.Win.UltraWinToolbars;

using Torvolio.CyCatalog.ChunkData;
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.Preview;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyVisu;
using Infragistics.Win;
using Infragistics.Win.Misc;

namespace Torvolio.CyCatalog
{
	/// <summary>Provides a file event arguments class.</summary>
	public class CatalogFileEventArgs : EventArgs {
		private string filepath;

		/// <summary>Initializes a new file event arguments instance.</summary>
		/// <param name="fileName">The name of the file.</param>
		public CatalogFileEventArgs(string fileName) {
			filepath = fileName;
		}
	}//CatalogFileEventArgs

	/// <summary>Provides a data transfer class for visibility events in a cychd file.</summary>
	public class CatalogVisibilityEventArgs : EventArgs {
		private bool databaseVisible;

		/// <summary>Initializes a new visibility event arguments.</summary>
		/// <param name="databaseVisible">If set to <see langword="true"/> the database visible.</param>
		public CatalogVisibilityEventArgs(bool databaseVisible) {
			this.databaseVisible = databaseVisible;
		}

		/// <summary>Gets a value indicating whether the database is visible.</summary>
		/// <value>
		///   <see langword="true"/> if the database is visible; otherwise, <see langword="false"/>.
		/// </value>
		public bool DatabaseVisible { get { return databaseVisible; } }
	}//CatalogVisibilityEventArgs

	/// <summary>Represents a dialog for editing chunks.</summary>
	public class ChunkEditDialogGroups : CyDialog {
		#region Private Fields
		private TorvolioPreview previewControl;
		private Panel previewPanel;
		private UltraGroupBox grpObject;
		private CyGUI.Controls.NumericEditor numDepth;
		private CyGUI.Controls.NumericEditor numHeight;
		private CyGUI.Controls.NumericEditor numWidth;
		private CyGUI.Controls.PathLabel lblPathValue;
		private Label lblPath;
		private Label lblDepth;
		private Label lblHeight;
		private Label lblWidth;
		private Panel chunkEditPanel;
		private Label lblChunkType;
		private ComboBox cboChunkType;
		private ComboBox cboOperation;
		private Label lblOperation;
		private Label lblStatusTitle;
		private Label lblStatus;
		private GroupBox grpDivider;
		private ToolTip toolTip;
		/// <summary>
		/// Set once in the constructor; the parameterless constructor passes an empty string. It is
		/// used both to read and to write the file.
		/// </summary>
		private readonly string DataPath;
		/// <summary>
		/// The group loaded for the preview; it stays null when no matching loader exists or
		/// loading returns null, and then the size editors are left unset.
		/// </summary>
		private PersistentObjectGroup SelectedObject = null;
		private UltraButton btnShowAll;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// In-memory chunk container that every add, replace and remove works on; nothing reaches
		/// disk until OnFinishingDialog writes it after OK.
		/// </summary>
		private TorvolioFile objectFile;
		#endregion
		#region Constructor

		/// <summary>Initializes a new instance of the <see cref="ChunkEditDialogGroups"/> class.</summary>
		public ChunkEditDialogGroups()
			: this(string.Empty) {
		}//cnstr

		/// <summary>Initializes a new instance of the <see cref="ChunkEditDialogGroups"/> class.</summary>
		/// <param name="path">Thepath to the file that contains the chunks to edit.</param>
		public ChunkEditDialogGroups(string path)
			: base(DialogCreateFlags.Nosearch | DialogCreateFlags.Postop | DialogCreateFlags.Preview) {
			InitializeComponent();
			this.Icon = VersionResources.AppIcon;
			DataPath = path;
			// Set after InitializeComponent, so these snap settings override the designer's values
			// (radius 16, points hidden).
			previewControl.SnapEnabled = true;
			previewControl.SnapPointsVisible = true;
			previewControl.SnapPointRadius = 10;
			previewControl.SnapPointColor = Color.Blue;
			previewControl.SnapPointHighlightColor = Color.Red;
			cboOperation.Items.Clear();
			// One entry per enum value in enum order. OnChunkChanged and OnOperationChanged cast
			// directly between combo index and enum, so this only lines up if the enum's values
			// run 0, 1, 2 and so on without gaps.
			foreach (ChunkDataOperationType op in
				 Enum.GetValues(typeof(ChunkDataOperationType))) {
				cboOperation.Items.Add(ResourceHelper.GetString(
					 string.Format("strChunkOperation{0}", (ChunkDataOperationType)op)));
			}
			// Raises OnOperationChanged, but no chunk type item exists yet, so
			// SelectedChunkDataItem is null and nothing is stored.
			cboOperation.SelectedIndex = 0;
		}//cnstr

		/// <summary>Releases all used resources.</summary>
		protected override void Dispose(bool disposing) {
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}//Dispose

		#endregion
		#region Events and methods

		/// <summary>Occurs during initialization when the dialog adds the data pages.</summary>
		[Category("Common"), Description("Occurs during initialization when the dialog adds the data pages.")]
		public static event EventHandler AddingChunkDataPages;

		/// <summary>Handles the initialization routine.</summary>
		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e) {
			// Read before any page is added, so FindChunk in AddChunkDataPage can see the file's
			// current chunks.
			objectFile = new TorvolioFile();
			objectFile.Read(DataPath);
			// The loader is picked by the path's extension from the group registry; the as-cast
			// gives null when the found loader is not an ObjectGroupLoader, and then no object is
			// previewed.
			ObjectGroupLoader loader = IOManager.IORegistry[CyFileType.CyGroup].FindLoaderByExtension(DataPath) as ObjectGroupLoader;
			PersistentObjectGroup result = null;
			if (loader != null) {
				result = loader.Load(DataPath, true);
			}
			if (result != null) {
				previewControl.Scene.AddObject(result.SceneNode);
				previewControl.CurrentObject = result.SceneNode;
				SelectedObject = result;
			}
			if (SelectedObject != null) previewControl.CurrentObject = SelectedObject.SceneNode;
			previewControl.ShowAll();
			if (SelectedObject != null) {
				// World extents map x to width, z to depth and y to height.
				Vector3 extends = SelectedObject.SceneNode.GetWorldExtends();
				numWidth.Value = extends.x;
				numDepth.Value = extends.z;
				numHeight.Value = extends.y;
			}
			lblPathValue.Text = DataPath;
			ToolTips.SetToolTip(lblPathValue, lblPathValue.Text);
			cboChunkType.Items.Clear();
			//add standard pages
			AddChunkDataPage(new SymbolChunkPage());
			AddChunkDataPage(new InfoChunkPage());
			AddChunkDataPage(new PDFChunkPage(this));
			Size totalChunkSize = new Size();
			// Every page is initialized; the needed size is the largest width and largest height
			// over all pages, not their sum, e.g. pages of 300x200 and 250x260 give 300x260.
			foreach (ChunkDataComboBoxItem cbItem in cboChunkType.Items) {
				cbItem.Page.Initialize();
				if (totalChunkSize.Height < cbItem.Page.Size.Height) totalChunkSize.Height = cbItem.Page.Size.Height;
				if (totalChunkSize.Width < cbItem.Page.Size.Width) totalChunkSize.Width = cbItem.Page.Size.Width;
			}
			// Raises OnChunkChanged, which puts the first page into chunkEditPanel and shows its
			// status and operation.
			cboChunkType.SelectedIndex = 0;
			// Grows or shrinks the dialog by the gap between the tallest page and the panel, e.g.
			// panel 200 and tallest page 260 add 60 pixels.
			this.Height += totalChunkSize.Height - chunkEditPanel.Height;
			// Width taken by everything except the panel and its two 8-pixel margins, e.g. Width
			// 900 and panel 400 give 484; with a widest page of 450 the new Width is 8+450+8+484 =
			// 950.
			int controlSizeX = this.Width - 8 - chunkEditPanel.Width - 8;
			this.Width = 8 + totalChunkSize.Width + 8 + controlSizeX;
		}//OnInitDialog

		/// <summary>Handles the <see cref="E:FinishingDialog"/> event.</summary>
		protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e) {
			// Any result other than OK leaves objectFile and the file on disk unchanged.
			if (e.Result != DialogResult.OK) {
				return;
			}
			// A first pass collects the final operations so that a Cancel answer stops before
			// objectFile is touched.
			ChunkDataOperationType[] operations = new ChunkDataOperationType[cboChunkType.Items.Count];
			int index = 0;
			foreach (ChunkDataComboBoxItem cbItem in cboChunkType.Items) {
				ChunkDataOperationType operation = cbItem.Operation;
				// Only an Add on a chunk type the file already holds asks; Yes keeps the plain
				// Add, which appends another chunk with the same ID.
				if (operation == ChunkDataOperationType.Add && cbItem.Existing) {
					DialogResult existingResult = MessageBox.Show(this,
						 string.Format(ResourceHelper.GetString("msgConfirmChunkAdd"), Environment.NewLine),
						 string.Format(ResourceHelper.GetString("msgConfirmChunkAddTitle"), cbItem.Text),
						 MessageBoxButtons.YesNoCancel);
					if (existingResult == DialogResult.Cancel) {
						e.Cancel = true;
						return;
					} else if (existingResult == DialogResult.No) {
						// Answering No turns the add into an add-or-replace, so the existing
						// chunk's data is overwritten in place instead of a second chunk with the
						// same ID being appended. Cancel keeps the dialog open and stops before
						// any chunk is written.
						operation = ChunkDataOperationType.AddReplace;
					}
				}
				operations[index++] = operation;
			}
			index = 0;
			// Second pass walks the items in the same order as the first, so index picks each
			// item's own resolved operation.
			foreach (ChunkDataComboBoxItem cbItem in cboChunkType.Items) {
				ChunkDataOperationType operation = operations[index++];
				FileChunk fileChunk = null;
				// Only operations that put data into the file ask the page to build a chunk; None
				// and Remove leave fileChunk null.
				switch (operation) {
					case ChunkDataOperationType.None: break;
					case ChunkDataOperationType.Remove: break;
					default:
						fileChunk = cbItem.Page.WriteChunk();
						break;
				}
				// Add always appends, AddReplace overwrites the first chunk with the same ID or
				// appends when there is none, and Replace only overwrites, so it adds nothing when
				// the ID is absent.
				switch (operation) {
					case ChunkDataOperationType.Add:
						WriteChunkToObject(fileChunk, true, false);
						break;
					case ChunkDataOperationType.AddReplace:
						WriteChunkToObject(fileChunk, true, true);
						break;
					case ChunkDataOperationType.Remove:
						RemoveChunkFromObject(cbItem.Page.ChunkID);
						break;
					case ChunkDataOperationType.Replace:
						WriteChunkToObject(fileChunk, false, true);
						break;
					default: break;
				}
			}//foreach
			TorvolioFile checkFile = new TorvolioFile();
			checkFile.Read(DataPath);
			// Writes every chunk objectFile holds, the untouched ones as well as the edited ones,
			// back over the original path.
			objectFile.Write(DataPath);
		}//OnFinishingDialog

		/// <summary>Method that is invoked when the chunk type selection changes.</summary>
		/// <remarks>Change the displayed chunk data editor and operation for the new chunk type.</remarks>
		private void OnChunkChanged(object sender, EventArgs e) {
			// The panel holds only the page of the selected chunk type.
			chunkEditPanel.Controls.Clear();
			chunkEditPanel.Controls.Add(SelectedChunk);
			if (SelectedChunkDataItem.Existing) {
				lblStatus.Text = ResourceHelper.GetString("strChunkExisting");
			} else {
				lblStatus.Text = ResourceHelper.GetString("strChunkNotExisting");
			}
			// Setting SelectedIndex raises OnOperationChanged; the flag keeps that handler from
			// treating this programmatic restore as a user choice.
			updatingDialogData = true;
			cboOperation.SelectedIndex = (int)SelectedChunkDataItem.Operation;
			updatingDialogData = false;
		}//OnChunkChanged

		/// <summary>Method that is invoked when the chunk operation selection changes.</summary>
		/// <remarks>Change the operation for the currently selected chunk type.</remarks>
		private void OnOperationChanged(object sender, EventArgs e) {
			// Skips changes made by OnChunkChanged while it shows the stored operation.
			if (updatingDialogData) return;
			ChunkDataComboBoxItem item = SelectedChunkDataItem;
			if (item != null) {
				// The operation belongs to the chunk type item, so each type keeps its own choice
				// while the user switches between types.
				item.Operation = (ChunkDataOperationType)cboOperation.SelectedIndex;
			}
		}//OnOperationChanged

		/// <summary>Method that is invoked when the<see cref="btnShowAll"/> is clicked.</summary>
		/// <remarks>Calls ShowAll the <see cref="previewControl"/>.</remarks>
		private void OnShowAllClick(object sender, EventArgs e) {
			previewControl.ShowAll();
		}//OnShowAllClick

		/// <summary>Adds the ChunkDataPage to the dialog.</summary>
		/// <param name="dataPage">The ChunkDataPage.</param>
		/// <returns>The index of the added chunk type item.</returns>
		/// <exception cref="ArgumentNullException">When dataPage is <see langword="null"/>.</exception>
		public int AddChunkDataPage(ChunkDataPage dataPage) {
			if (dataPage == null) throw new BaseArgumentNullException("dataPage");
			// Before OnInitDialog has read the file, FindChunk returns null and the page counts as
			// not existing.
			FileChunk chunk = FindChunk(dataPage.ChunkID);
			bool existing = (chunk != null);
			if (existing) {
				// The page fills its editors from the chunk already in the file.
				dataPage.ReadChunk(chunk);
			}
			if (dataPage is InfoChunkPage) {
				(dataPage as InfoChunkPage).InitGoup();
			}
			// The existing flag drives the status text and the add confirmation in
			// OnFinishingDialog.
			ChunkDataComboBoxItem newItem = new ChunkDataComboBoxItem(dataPage, existing);
			return cboChunkType.Items.Add(newItem);
		}//AddChunkDataPage
		#endregion

		#region Properties

		/// <summary>Gets the objects <see cref="TorvolioPreview"/>.</summary>
		/// <value>The <see cref="TorvolioPreview"/>.</value>
		public TorvolioPreview PreviewControl {
			get { return previewControl; }
		}//PreviewControl

		/// <summary>Gets the the path to the cychd file that is edited.</summary>
		/// <value>The path to a valid cychd file.</value>
		public string ObjectFile {
			get { return DataPath; }
		}//ObjectFile

		/// <summary>Gets the selected chunk data item.</summary>
		/// <value>The <see cref="ChunkDataComboBoxItem"/> that is currently selected.</value>
		private ChunkDataComboBoxItem SelectedChunkDataItem {
			get {
				int index = cboChunkType.SelectedIndex;
				// SelectedIndex is -1 when nothing is selected, which yields null here and in
				// SelectedChunk.
				if (index < 0 || index >= cboChunkType.Items.Count) {
					return null;
				}//end if
				return (ChunkDataComboBoxItem)cboChunkType.Items[index];
			}
		}//SelectedChunkDataItem

		/// <summary>Gets the selected chunk.</summary>
		/// <value>The <see cref="ChunkDataPage"/> of the currently selected item.</value>
		private ChunkDataPage SelectedChunk {
			get {
				ChunkDataComboBoxItem item = SelectedChunkDataItem;
				if (item != null) {
					return item.Page;
				} else {
					return null;
				}//end if
			}
		}//SelectedChunk
		#endregion

		#region Utility

		/// <summary>
		/// Linear search that returns the first chunk with the given ID, or null when there is none
		/// or no file has been read.
		/// </summary>
		private FileChunk FindChunk(FourCC chunkId) {
			if (objectFile == null) {
				return null;
			}
			foreach (FileChunk chunk in objectFile.Chunks) {
				if (chunk.ChunkID == chunkId) {
					return chunk;
				}
			}//foreach
			return null;
		}//FindChunk

		/// <summary>
		/// Removes only the first chunk with the ID; stopping right after the removal means the
		/// enumeration never continues over the changed list. It returns true even when no chunk
		/// matched, and false on null input or when an exception is logged.
		/// </summary>
		private bool RemoveChunkFromObject(FourCC chunkId) {
			if (objectFile == null || objectFile.Chunks == null || chunkId == null) {
				return false;
			}//end if
			try {
				foreach (FileChunk chunk in objectFile.Chunks) {
					if (chunk.ChunkID == chunkId) {
						objectFile.Chunks.Remove(chunk);
						break;
					}//end if
				}//end foreach
				return true;
			} catch (Exception exc) {
				Logging.Log(this, "RemoveChunkFromObject", exc.ToString(), LoggingType.Error);
			}//end catch
			return false;
		}//RemoveChunkFromObject

		/// <summary>
		/// new_ allows appending and replace allows overwriting: both true overwrites the first
		/// match or appends when none exists, only new_ always appends, and only replace overwrites
		/// the first match or does nothing. It returns true whenever no exception occurs, and false
		/// for a null chunk or file.
		/// </summary>
		private bool WriteChunkToObject(FileChunk chunk, bool new_, bool replace) {
			if (objectFile == null || chunk == null) {
				return false;
			}//end if
			try {
				bool replaced = false;
				if (replace) {
					foreach (FileChunk ck in objectFile.Chunks) {
						if (ck.ChunkID == chunk.ChunkID) {
							// Only the data is copied onto the existing chunk object, so the chunk
							// keeps its place in the list.
							ck.ChunkData = chunk.ChunkData;
							replaced = true;
							break;
						}//end if
					}//end foreach
				}//end if
				if (new_) {
					// replaced can only be true when replace is, so this condition amounts to
					// appending whenever nothing was overwritten.
					if (replace && !replaced || !replace) {
						objectFile.Chunks.Add(chunk);
					}//end if
				}//end if
				return true;
			} catch (Exception exc) {
				Logging.Log(this, "WriteChunkToObject", exc.ToString(), LoggingType.Error);
			}//end catch
			return false;
		}//WriteChunkToObject

		private void CheckNonVisualChunks() {
			if (objectFile == null || objectFile.Chunks == null) {
				return;
			} try {
				//check for dublicates
				BaseList<FourCC> checkedIds = new BaseList<FourCC>(objectFile.Chunks.Count);
				FileChunkList removeChunks = new FileChunkList();
				foreach (FileChunk check in objectFile.Chunks) {
					if (!checkedIds.Contains(check.ChunkID)) {
						int numDublicates = 0;
						foreach (FileChunk cfind in objectFile.Chunks) {
							if (check.ChunkID == cfind.ChunkID) {
								numDublicates++;
							}
						}
						if (numDublicates > 1) {
							checkedIds.Add(check.ChunkID);
							if (MessageBox.Show(String.Format(ResourceHelper.GetString("msgDuplicateChunks"), numDublicates, check.ChunkID), Text,
								 MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) ==
								DialogResult.Yes) {
								numDublicates = 0;
								foreach (FileChunk cfind in objectFile.Chunks) {
									if (check.ChunkID == cfind.ChunkID) {
										numDublicates++;
										if (numDublicates > 1) {
											removeChunks.Add(cfind);
										}
									}
								}
							}
						}
					}
				}
				foreach (FileChunk rChunk in removeChunks) {
					objectFile.Chunks.Remove(rChunk);
				}
			} catch (Exception exc) {
				Logging.Log(this, "CheckNonVisualChunks", exc.ToString(), LoggingType.Error);
			}//end catch
		}//CheckNonVisualChunks
		#endregion

		#region Component Designer generated code
		/// <summary>Required method for Designer support - do not modify
		/// the contents of this method with the code editor.</summary>
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources
				 = new System.ComponentModel.ComponentResourceManager(typeof(ChunkEditDialogGroups));
			this.previewPanel = new System.Windows.Forms.Panel();
			this.previewControl = new Torvolio.Preview.TorvolioPreview();
			this.grpObject = new Infragistics.Win.Misc.UltraGroupBox();
			this.numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblPathValue = new Torvolio.CyGUI.Controls.PathLabel();
			this.lblPath = new System.Windows.Forms.Label();
			this.lblDepth = new System.Windows.Forms.Label();
			this.lblHeight = new System.Windows.Forms.Label();
			this.lblWidth = new System.Windows.Forms.Label();
			this.btnShowAll = new Infragistics.Win.Misc.UltraButton();
			this.chunkEditPanel = new System.Windows.Forms.Panel();
			this.lblChunkType = new System.Windows.Forms.Label();
			this.cboChunkType = new System.Windows.Forms.ComboBox();
			this.cboOperation = new System.Windows.Forms.ComboBox();
			this.lblOperation = new System.Windows.Forms.Label();
			this.lblStatusTitle = new System.Windows.Forms.Label();
			this.lblStatus = new System.Windows.Forms.Label();
			this.grpDivider = new System.Windows.Forms.GroupBox();
			this.toolTip = new System.Windows.Forms.ToolTip(this.components);
			this.previewPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.grpObject)).BeginInit();
			this.grpObject.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numDepth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
			this.SuspendLayout();
			// 
			// previewPanel
			// 
			resources.ApplyResources(this.previewPanel, "previewPanel");
			this.previewPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.previewPanel.Controls.Add(this.previewControl);
			this.previewPanel.Name = "previewPanel";
			// 
			// previewControl
			// 
			this.previewControl.AllowTorvolioTransfer = false;
			this.previewControl.AllowDrop = true;
			this.previewControl.BackgroundBottomColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))), ((int)(((byte)(127)))));
			this.previewControl.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(236)))), ((int)(((byte)(233)))), ((int)(((byte)(216)))));
			this.previewControl.BackgroundHighColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))));
			this.previewControl.BackgroundLowColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))), ((int)(((byte)(0)))));
			this.previewControl.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.Simple;
			this.previewControl.BackgroundTopColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))));
			this.previewControl.BackpicURL = "";
			this.previewControl.CurrentObject = null;
			this.previewControl.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.SmoothShaded;
			resources.ApplyResources(this.previewControl, "previewControl");
			this.previewControl.DrawSnapGhost = true;
			this.previewControl.FixedLineColor = System.Drawing.Color.Black;
			this.previewControl.FixedLines = false;
			this.previewControl.InternalLightsOn = true;
			this.previewControl.MaterialBasePath = "";
			this.previewControl.MeasurementFactor = 1;
			this.previewControl.MeasurementLabel = "m";
			this.previewControl.MeasurementsVisible = true;
			this.previewControl.MenuEnabled = true;
			this.previewControl.Name = "previewControl";
			this.previewControl.ObjectBasePath = "";
			this.previewControl.ObjectsLightsOn = false;
			this.previewControl.ObjectURL = "";
			this.previewControl.Ortho = false;
			this.previewControl.PhiPsiLocked = false;
			this.previewControl.PickRadius = 7.5;
			this.previewControl.RayAntialias = Torvolio.Preview.AntialiasMode.Medium;
			this.previewControl.ShowFaceNormals = false;
			this.previewControl.ShowVertexNormals = false;
			this.previewControl.SnapEditing = false;
			this.previewControl.SnapEnabled = true;
			this.previewControl.SnapPointColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
			this.previewControl.SnapPointHighlightColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(0)))));
			this.previewControl.SnapPointRadius = 16;
			this.previewControl.SnapPointsVisible = false;
			this.previewControl.SnapPointTransparency = 0.25D;
			this.previewControl.SnapRadius = 0.3D;
			this.previewControl.SnapsOn = Torvolio.CyVisu.Public.SnapFlags.All;
			this.previewControl.TextureBasePath = "";
			this.previewControl.UIEnabled = true;
			this.previewControl.ViewLocked = false;
			this.previewControl.Zoom = 100;
			// 
			// grpObject
			// 
			resources.ApplyResources(this.grpObject, "grpObject");
			this.grpObject.BackColorInternal = System.Drawing.Color.Transparent;
			this.grpObject.Controls.Add(this.numDepth);
			this.grpObject.Controls.Add(this.numHeight);
			this.grpObject.Controls.Add(this.numWidth);
			this.grpObject.Controls.Add(this.lblPathValue);
			this.grpObject.Controls.Add(this.lblPath);
			this.grpObject.Controls.Add(this.lblDepth);
			this.grpObject.Controls.Add(this.lblHeight);
			this.grpObject.Controls.Add(this.lblWidth);
			this.grpObject.Controls.Add(this.btnShowAll);
			this.grpObject.Name = "grpObject";
			// 
			// numDepth
			// 
			this.numDepth.BackColor = System.Drawing.Color.Transparent;
			this.numDepth.Editable = false;
			this.numDepth.LabelWidth = 24;
			resources.ApplyResources(this.numDepth, "numDepth");
			this.numDepth.Name = "numDepth";
			this.numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
			// 
			// numHeight
			// 
			this.numHeight.BackColor = System.Drawing.Color.Transparent;
			this.numHeight.Editable = false;
			this.numHeight.LabelWidth = 24;
			resources.ApplyResources(this.numHeight, "numHeight");
			this.numHeight.Name = "numHeight";
			this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
			// 
			// numWidth
			// 
			this.numWidth.BackColor = System.Drawing.Color.Transparent;
			this.numWidth.Editable = false;
			this.numWidth.LabelWidth = 24;
			resources.ApplyResources(this.numWidth, "numWidth");
			this.numWidth.Name = "numWidth";
			this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
			// 
			// lblPathValue
			// 
			this.lblPathValue.BackColor = System.Drawing.Color.Transparent;
			this.lblPathValue.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this.lblPathValue, "lblPathValue");
			this.lblPathValue.Name = "lblPathValue";
			// 
			// lblPath
			// 
			this.lblPath.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.lblPath, "lblPath");
			this.lblPath.Name = "lblPath";
			// 
			// lblDepth
			// 
			this.lblDepth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.lblDepth, "lblDepth");
			this.lblDepth.Name = "lblDepth";
			// 
			// lblHeight
			// 
			this.lblHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// lblWidth
			// 
			this.lblWidth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// btnShowAll
			// 
			resources.ApplyResources(this.btnShowAll, "btnShowAll");
			this.btnShowAll.Name = "btnShowAll";
			this.btnShowAll.Click += new System.EventHandler(this.OnShowAllClick);
			// 
			// chunkEditPanel
			// 
			resources.ApplyResources(this.chunkEditPanel, "chunkEditPanel");
			this.chunkEditPanel.Name = "chunkEditPanel";
			// 
			// lblChunkType
			// 
			resources.ApplyResources(this.lblChunkType, "lblChunkType");
			this.lblChunkType.Name = "lblChunkType";
			// 
			// cboChunkType
			// 
			resources.ApplyResources(this.cboChunkType, "cboChunkType");
			this.cboChunkType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboChunkType.Name = "cboChunkType";
			this.cboChunkType.SelectedIndexChanged += new System.EventHandler(this.OnChunkChanged);
			// 
			// cboOperation
			// 
			resources.ApplyResources(this.cboOperation, "cboOperation");
			this.cboOperation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboOperation.Name = "cboOperation";
			this.cboOperation.SelectedIndexChanged += new System.EventHandler(this.OnOperationChanged);
			// 
			// lblOperation
			// 
			resources.ApplyResources(this.lblOperation, "lblOperation");
			this.lblOperation.Name = "lblOperation";
			// 
			// lblStatusTitle
			// 
			resources.ApplyResources(this.lblStatusTitle, "lblStatusTitle");
			this.lblStatusTitle.Name = "lblStatusTitle";
			// 
			// lblStatus
			// 
			resources.ApplyResources(this.lblStatus, "lblStatus");
			this.lblStatus.Name = "lblStatus";
			// 
			// grpDivider
			// 
			resources.ApplyResources(this.grpDivider, "grpDivider");
			this.grpDivider.Name = "grpDivider";
			this.grpDivider.TabStop = false;
			// 
			// ChunkEditDialogGroups
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.grpDivider);
			this.Controls.Add(this.lblStatus);
			this.Controls.Add(this.lblStatusTitle);
			this.Controls.Add(this.lblOperation);
			this.Controls.Add(this.cboOperation);
			this.Controls.Add(this.cboChunkType);
			this.Controls.Add(this.lblChunkType);
			this.Controls.Add(this.chunkEditPanel);
			this.Controls.Add(this.grpObject);
			this.Controls.Add(this.previewPanel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
			this.Name = "ChunkEditDialogGroups";
			this.Controls.SetChildIndex(this.previewPanel, 0);
			this.Controls.SetChildIndex(this.grpObject, 0);
			this.Controls.SetChildIndex(this.chunkEditPanel, 0);
			this.Controls.SetChildIndex(this.lblChunkType, 0);
			this.Controls.SetChildIndex(this.cboChunkType, 0);
			this.Controls.SetChildIndex(this.cboOperation, 0);
			this.Controls.SetChildIndex(this.lblOperation, 0);
			this.Controls.SetChildIndex(this.lblStatusTitle, 0);
			this.Controls.SetChildIndex(this.lblStatus, 0);
			this.Controls.SetChildIndex(this.grpDivider, 0);
			this.previewPanel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.grpObject)).EndInit();
			this.grpObject.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numDepth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}//InitializeComponent
		#endregion
	}//ChunkEditDialogGroups
}//Torvolio.CyCatalog
