/*
 * Loads an object file into a 3D preview, shows its extents and path, and lets the user pick, for
 * each chunk type, an operation on the object's non-visual chunks. OnInitDialog loads the object,
 * offers to drop duplicate chunks, fills the chunk-type combo with one page per chunk type (three
 * built-in ones plus any added by handlers of AddingChunkDataPages), and sizes the dialog to the
 * largest page. Selecting a chunk type shows its page and syncs the operation combo, and changing
 * the operation stores it on that item. On OK, OnFinishingDialog first resolves every operation,
 * asking about overwrites, then applies them and saves the file. m_ObjectNode is the shared state;
 * the chunk helpers do nothing when it is null.
 */
using System;
using System.Windows.Forms;

using Infragistics.Win.Misc;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.IO;
using Torvolio.CyCore.Serialization;
using Torvolio.CyVisu.Public;
using Torvolio.CyMath;
using Torvolio.Preview;
using Torvolio.CyCatalog.ChunkData;

namespace Torvolio.CyCatalog
{
	public class ChunkEditDialog : CyDialog
	{
		#region Construction

		/// <summary>
		/// Uses an empty path, so no file name is shown and OnInitDialog passes an empty string to
		/// the preview's AddObject.
		/// </summary>
		public ChunkEditDialog() : this(string.Empty)
		{
		}

		public ChunkEditDialog(string path) : base(DialogCreateFlags.AppFlags)
		{
			InitializeComponent();

			// set the dialog icon
			this.Icon = VersionResources.AppIcon;

			// Set only here because the field is readonly; OnInitDialog and OnFinishingDialog both
			// read it for loading and saving.
			m_ObjectFile = path;

			// initialize the torvolio preview
			m_Preview.SnapEnabled = true;
			// Runs after InitializeComponent, so these snap settings override the ones set there
			// (for example radius 10 instead of 16, and visible instead of hidden).
			m_Preview.SnapPointsVisible = true;
			m_Preview.SnapPointRadius = 10;
			m_Preview.SnapPointColor = System.Drawing.Color.Blue;
			m_Preview.SnapPointHighlightColor = System.Drawing.Color.Red;

			// initialize the operation combo box items
			m_operationCombobox.Items.Clear();
			// Adds one item per enum value, in enum order; OnSelectChunkType and
			// OnSelectOperationType cast between item index and ChunkDataOperationType, so each
			// index must equal the numeric value of its operation.
			foreach(ChunkDataOperationType opType in Enum.GetValues(typeof(ChunkDataOperationType)))
				m_operationCombobox.Items.Add(ResourceHelper.GetString(string.Format("strChunkOperation{0}", opType)));
			// The chunk-type combo is still empty here, so ActiveDataItem is null and
			// OnSelectOperationType stores nothing.
			m_operationCombobox.SelectedIndex = 0;
		}

		#endregion

		#region Methods

		protected override void Dispose(bool disposing)
		{
			// m_components owns the tooltip component created in InitializeComponent.
			if(disposing && (m_components != null)) m_components.Dispose();
			base.Dispose(disposing);
		}

		/// <summary>
		/// Occurs during initialization when the dialog adds the data pages.
		/// </summary>
#pragma warning disable 1591
		[System.ComponentModel.Category("Common")]
		[System.ComponentModel.Description("Occurs during initialization when the dialog adds the data pages.")]
		public static event System.EventHandler AddingChunkDataPages;
#pragma warning restore 1591

		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			// open the object file and add object to preview
			if(System.IO.Path.GetExtension(m_ObjectFile) == ".cyo")
			{
				// If no loader is registered, or the loader is not an ObjectGroupLoader, the cast
				// yields null, pog stays null and m_ObjectNode stays null.
				ObjectGroupLoader pogLoader = IOManager.IORegistry[CyFileType.ObjectGroup].FindLoaderByExtension(m_ObjectFile) as ObjectGroupLoader;
				PersistentObjectGroup pog = null;
				if(pogLoader != null)
				{
					pog = pogLoader.Load(m_ObjectFile, true);
				}
				if(pog != null)
				{
					m_Preview.Scene.AddObject(pog.SceneNode);
					m_Preview.CurrentObject = pog.SceneNode;
					m_ObjectNode = pog.SceneNode;
				}
			}
			else m_ObjectNode = m_Preview.AddObject(ObjectFile);

			// HardCenterObject is only called when the file could be loaded.
			if(m_ObjectNode != null) m_ObjectNode.HardCenterObject();
			// Also runs when loading failed, leaving the preview with no current object.
			m_Preview.CurrentObject = m_ObjectNode;
			m_Preview.ShowAll();

			if(m_ObjectNode != null)
			{
				// display the extends
				Vector3 ext = m_ObjectNode.GetWorldExtends();
				// Height is taken from the z extent and depth from y, so the fields are not in x,
				// y, z order.
				m_numWidth.Value = ext.x;
				m_numHeight.Value = ext.z;
				m_numDepth.Value = ext.y;
			}
				
			// display the path in the edit box
			m_lblPathValue.Text = m_ObjectFile;
			ToolTips.SetToolTip(m_lblPathValue, m_lblPathValue.Text);
				
			// check and display the non-visual chunks
			CheckNonVisualChunks();

			// fill the chunk data combo box
			m_chunkTypeCombobox.Items.Clear();

			// add the predefined chunks pages
			AddChunkDataPage(new SymbolChunkPage());
			// This order fixes the combo order, and the first page added is the one shown at
			// start.
			AddChunkDataPage(new InfoChunkPage());
			AddChunkDataPage(new PDFChunkPage(this));

			// add chunk pages set by external callers
			if(AddingChunkDataPages != null)
				AddingChunkDataPages(this, null);

			// find the maximum page size
			System.Drawing.Size maxSize = new System.Drawing.Size();
			// Initialize is only called in this loop, so pages must be added through
			// AddChunkDataPage before it runs. Width and height maxima are tracked separately;
			// pages of 300x200 and 250x400 give 300x400.
			foreach(ChunkDataComboBoxItem item in m_chunkTypeCombobox.Items)
			{
				item.Page.Initialize();
				if(maxSize.Height < item.Page.Size.Height) maxSize.Height = item.Page.Size.Height;
				if(maxSize.Width < item.Page.Size.Width) maxSize.Width = item.Page.Size.Width;
			}

			// adjust the dialog size
			m_chunkTypeCombobox.SelectedIndex = 0;
			// Grows or shrinks the dialog by the gap between the tallest page and the panel; a
			// 200-high panel and a 400-high page add 200.
			this.Height = this.Height + (maxSize.Height - m_chunkEditPanel.Height);
			// Keeps everything right of the panel, with 8-pixel margins on both sides of it. A
			// width of 600 and a 300-wide panel give right = 284; a 350-wide page then gives
			// 8+350+8+284 = 650.
			int right = this.Width - 8 - m_chunkEditPanel.Width - 8;
			this.Width = 8 + maxSize.Width + 8 + right;
		}

		protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
		{
			// only act if we don't cancel
			if(e.Result != DialogResult.OK) return;

			// first resolve the operations, then perform the chunk operations
			ChunkDataOperationType[] opTypes = new ChunkDataOperationType[m_chunkTypeCombobox.Items.Count];
			// Resolving all operations first means Cancel in a prompt returns before any chunk has
			// been changed.
			int index = 0;
			foreach(ChunkDataComboBoxItem item in m_chunkTypeCombobox.Items)
			{
				ChunkDataOperationType opType = item.Operation;

				// check if we want to add a chunk that already exists
				if(opType == ChunkDataOperationType.Add && item.Existing)
				{
					// ask the user to overwrite or keep
					DialogResult r = MessageBox.Show(this, string.Format(ResourceHelper.GetString("msgConfirmChunkAdd"), Environment.NewLine),
						string.Format(ResourceHelper.GetString("msgConfirmChunkAddTitle"), item.Text), MessageBoxButtons.YesNoCancel);

					// Yes keeps Add, which appends another chunk with the same ID; No switches to
					// AddReplace, which overwrites the existing chunk's data.
					if(r == DialogResult.Cancel)
					{
						e.Cancel = true;
						return;
					}
					else if(r == DialogResult.No)
						opType = ChunkDataOperationType.AddReplace;
				}
					
				opTypes[index++] = opType;
			}

			index = 0;
			foreach(ChunkDataComboBoxItem item in m_chunkTypeCombobox.Items)
			{
				// opTypes was filled in the same item order, so the index pairs each item with its
				// resolved operation.
				ChunkDataOperationType opType = opTypes[index++];
				FileChunk chunk = null;
				// Only operations that write data ask the page for a chunk; None matches no case
				// below and does nothing.
				if((opType != ChunkDataOperationType.None) && (opType != ChunkDataOperationType.Remove))
					chunk = item.Page.WriteChunk();

				switch(opType)
				{
					// Add appends without searching; AddReplace overwrites the first match or
					// appends if there is none; Replace only overwrites an existing match.
					case ChunkDataOperationType.Add:
						WriteChunkToObject(chunk, true, false);
						break;
					case ChunkDataOperationType.AddReplace:
						WriteChunkToObject(chunk, true, true);
						break;
					case ChunkDataOperationType.Remove:
						RemoveChunkFromObject(item.Page.ChunkID);
						break;
					case ChunkDataOperationType.Replace:
						WriteChunkToObject(chunk, false, true);
						break;
				}
			}

			// apply transform to geometry (must be done before saving the object!)
			ObjectNode.ApplyTransformToGeometry();

			// save the object file
			m_Preview.SaveObject(ObjectNode, ObjectFile);
		}

		#endregion

		#region Events

		/// <summary>
		/// The edit panel holds only the active page; the previous page is removed and keeps its
		/// own state.
		/// </summary>
		private void OnSelectChunkType(object sender, System.EventArgs e)
		{
			m_chunkEditPanel.Controls.Clear();
			m_chunkEditPanel.Controls.Add(ActiveDataPage);

			if(ActiveDataItem.Existing)
				m_lblStatus.Text = ResourceHelper.GetString("strChunkExisting");
			else
				m_lblStatus.Text = ResourceHelper.GetString("strChunkNotExisting");

			// The flag makes OnSelectOperationType ignore this programmatic change, so showing the
			// item's operation does not write it back.
			updatingDialogData = true;
			m_operationCombobox.SelectedIndex = (int)ActiveDataItem.Operation;
			updatingDialogData = false;
		}

		/// <summary>
		/// Stores the user's choice on the active item; it is read later in OnFinishingDialog.
		/// </summary>
		private void OnSelectOperationType(object sender, System.EventArgs e)
		{
			if(updatingDialogData) return;

			ChunkDataComboBoxItem item = ActiveDataItem;
			if(item != null)
				item.Operation = (ChunkDataOperationType)m_operationCombobox.SelectedIndex;
		}

		private void OnRotateLeft(object sender, System.EventArgs e)
		{
			if(m_ObjectNode != null)
			{
				// Turns the object 90 degrees about Z. Rotations add up on the transform and are
				// baked into the geometry on OK.
				m_ObjectNode.TransformControl.RotateZ(Math.PI/2);
				m_Preview.Refresh();
			}
		}

		private void OnRotateRight(object sender, System.EventArgs e)
		{
			if(m_ObjectNode != null)
			{
				m_ObjectNode.TransformControl.RotateZ(-Math.PI/2);
				m_Preview.Refresh();
			}
		}

		private void OnShowAll(object sender, System.EventArgs e)
		{
			m_Preview.ShowAll();
		}

		#endregion

		#region Public F/P

		/// <summary>
		/// Reads the first existing chunk with the page's ID into the page and returns the new
		/// combo index. It throws on null.
		/// </summary>
		public int AddChunkDataPage(ChunkDataPage dataPage)
		{
			if(dataPage == null)
				throw new BaseArgumentNullException("dataPage");

			// try to find the first occurence of the chunk type
			FileChunk existingChunk = FindChunkInObject(dataPage.ChunkID);
			bool exists = (existingChunk != null);

			// only read the chunk if it already exists
			if(exists) dataPage.ReadChunk(existingChunk);

			// add the chunk information to the combo box
			ChunkDataComboBoxItem newItem = new ChunkDataComboBoxItem(dataPage, exists);
			return m_chunkTypeCombobox.Items.Add(newItem);
		}

		#endregion

		#region Public P

		public TorvolioPreview PreviewControl
		{
			get { return m_Preview; }
		}

		public string ObjectFile
		{
			get { return m_ObjectFile; }
		}

		public ISceneNode ObjectNode
		{
			get { return m_ObjectNode; }
		}

		#endregion

		#region Private P

		ChunkDataComboBoxItem ActiveDataItem
		{
			get
			{
				// Guards the -1 index that is reported when nothing is selected.
				int index = m_chunkTypeCombobox.SelectedIndex;
				if((index < 0) || (index >= m_chunkTypeCombobox.Items.Count))
					return null;

				return (ChunkDataComboBoxItem)m_chunkTypeCombobox.Items[index];
			}
		}

		ChunkDataPage ActiveDataPage
		{
			get
			{
				ChunkDataComboBoxItem item = ActiveDataItem;
				if(item != null) return item.Page;
				return null;
			}
		}

		#endregion

		#region Private F/P

		/// <summary>
		/// Finds the specified chunk in the object's nonvisual chunk collection.
		/// </summary>
		/// <param name="chunkId">Specifies the chunk identifier of the chunk to read.</param>
		/// <returns>Returns the chunk if found, else <b>null</b>.</returns>
		private FileChunk FindChunkInObject(FourCC chunkId)
		{
			// Linear search that returns the first chunk with a matching ID.
			if(m_ObjectNode == null)
				return null;

			foreach(FileChunk chunk in m_ObjectNode.NonVisualChunks)
				if(chunk.ChunkID == chunkId)
					return chunk;

			return null;
		}

		/// <summary>
		/// Removes only the first chunk with the ID. It returns true even if none matched, and
		/// false on null input or on a logged exception.
		/// </summary>
		private bool RemoveChunkFromObject(FourCC chunkId)
		{
			if((m_ObjectNode == null) || (m_ObjectNode.NonVisualChunks == null) || (chunkId == null))
				return false;

			try
			{
				// check if the chunk is already there
				foreach(FileChunk chunk in m_ObjectNode.NonVisualChunks)
				{
					if(chunk.ChunkID == chunkId)
					{
						m_ObjectNode.NonVisualChunks.Remove(chunk);
						// Leaves the loop right after Remove, so the enumeration does not go on
						// over the changed list.
						break;
					}
				}

				return true;
			}
			catch(Exception exc)
			{
				Logging.Log(this, "RemoveChunkFromObject", exc.ToString(), LoggingType.Error);
			}

			return false;
		}

		/// <summary>
		/// The add and replace flags decide what happens. With replace, the data of the first
		/// matching chunk is overwritten in place. With add, the chunk is appended when replace is
		/// off or found no match.
		/// </summary>
		private bool WriteChunkToObject(FileChunk chunk, bool add, bool replace)
		{
			if((m_ObjectNode == null) || (m_ObjectNode.NonVisualChunks == null) || (chunk == null))
				return false;

			try
			{
				bool wasReplaced = false;
				if(replace)
				{
					// check if the chunk is already there
					foreach(FileChunk foundChunk in m_ObjectNode.NonVisualChunks)
					{
						if(foundChunk.ChunkID == chunk.ChunkID)
						{
							// Copies the data into the existing chunk object, so its position in
							// the list is kept.
							foundChunk.ChunkData = chunk.ChunkData;
							wasReplaced = true;
							break;
						}
					}
				}

				// add it to the list if it wasn't added already
				if(add && ((replace && !wasReplaced) || !replace))
					m_ObjectNode.NonVisualChunks.Add(chunk);

				return true;
			}
			catch(Exception exc)
			{
				Logging.Log(this, "WriteChunkToObject", exc.ToString(), LoggingType.Error);
			}

			return false;
		}
		
		/// <summary>
		/// Asks once for each chunk ID that occurs more than once. A yes keeps the first occurrence
		/// and removes the rest; for IDs A, B, A, A, a yes removes the second and third A.
		/// </summary>
		private void CheckNonVisualChunks()
		{
			if((m_ObjectNode == null) || (m_ObjectNode.NonVisualChunks == null))
				return;

			try
			{
				// find duplicate chunks (these cannot be added from the import, so
				// we have to ask the user if multiple chunks should be removed)
				BaseList<FourCC> foundArr = new BaseList<FourCC>(m_ObjectNode.NonVisualChunks.Count);
				FileChunkList removeList = new FileChunkList();

				for(int i = 0; i < m_ObjectNode.NonVisualChunks.Count; i++)
				{
					FileChunk current = m_ObjectNode.NonVisualChunks[i];
					if(!foundArr.Contains(current.ChunkID))
					{
						// count the number of occurrences
						int count = 0;
						// Counts every occurrence, including current itself, so count > 1 means a
						// real duplicate.
						for(int j = 0; j < m_ObjectNode.NonVisualChunks.Count; j++)
							if(current.ChunkID == m_ObjectNode.NonVisualChunks[j].ChunkID)
								count++;

						// ask if each chunk should be removed
						if(count > 1)
						{
							// Recorded before the prompt, so a No answer is not asked again for
							// later copies.
							foundArr.Add(current.ChunkID);
							if(MessageBox.Show(string.Format(ResourceHelper.GetString("msgDuplicateChunks"),
								count, current.ChunkID), this.Text, MessageBoxButtons.YesNo,
								MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
							{
								// remove the chunks
								count = 0;
								for(int j = 0; j < m_ObjectNode.NonVisualChunks.Count; j++)
								{
									FileChunk toRemove = m_ObjectNode.NonVisualChunks[j];
									if(current.ChunkID == toRemove.ChunkID)
									{
										count++;
										// Skips the first match, so one chunk of each ID always
										// stays.
										if(count > 1) removeList.Add(toRemove);
									}
								}
							}
						}
					}
				}

				// remove all marked chunks
				foreach(FileChunk toRemove in removeList)
					m_ObjectNode.NonVisualChunks.Remove(toRemove);
			}
			catch(Exception exc)
			{
				// Errors are logged and the dialog keeps loading with the chunks as they are.
				Logging.Log(this, "CheckNonVisualChunks", exc.ToString(), LoggingType.Error);
			}
		}

		#endregion

        #region INITIALIZATION

        #region Fields

        /// <summary>
        /// Path of the file that is loaded, shown and saved.
        /// </summary>
        private readonly string m_ObjectFile = string.Empty;
        /// <summary>
        /// Null when the file could not be loaded; every use either checks for null or is in a
        /// helper that does.
        /// </summary>
        private ISceneNode m_ObjectNode = null;

        #endregion

        #region Control variables

        private TorvolioPreview m_Preview;
        private System.Windows.Forms.Panel m_RenderPanel;
        private Infragistics.Win.Misc.UltraGroupBox m_grpObject;
        private NumericEditor m_numDepth;
        private NumericEditor m_numHeight;
        private NumericEditor m_numWidth;
        private PathLabel m_lblPathValue;
        private System.Windows.Forms.Label m_lblPath;
        private System.Windows.Forms.Label m_lblDepth;
        private System.Windows.Forms.Label m_lblHeight;
        private System.Windows.Forms.Label m_lblWidth;
        private System.Windows.Forms.Panel m_chunkEditPanel;
        private System.Windows.Forms.Label m_lblChunkType;
        private System.Windows.Forms.ComboBox m_chunkTypeCombobox;
        private System.Windows.Forms.ComboBox m_operationCombobox;
        private System.Windows.Forms.Label m_lblOperation;
        private System.Windows.Forms.Label m_lblStatusTitle;
        private System.Windows.Forms.Label m_lblStatus;
        private System.Windows.Forms.GroupBox m_grpDivider;
        private Infragistics.Win.Misc.UltraButton m_btnRotateLeft;
        private Infragistics.Win.Misc.UltraButton m_btnRotateRight;

        private System.Windows.Forms.ToolTip m_toolTips;
        private Infragistics.Win.Misc.UltraButton m_btnShowAll;

        #endregion

        // Required designer variable.
        private System.ComponentModel.IContainer m_components;

        /// <summary>
        /// Sets control defaults, layout and event wiring. The preview's snap settings here are
        /// overwritten by the constructor, and the two combo SelectedIndexChanged handlers are
        /// attached here.
        /// </summary>
        private void InitializeComponent()
        {
	        this.m_components = new System.ComponentModel.Container();
	        System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChunkEditDialog));
	        Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
	        Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
	        this.m_RenderPanel = new System.Windows.Forms.Panel();
	        this.m_Preview = new Torvolio.Preview.TorvolioPreview();
	        this.m_grpObject = new Infragistics.Win.Misc.UltraGroupBox();
	        this.m_numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
	        this.m_numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
	        this.m_numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
	        this.m_lblPathValue = new Torvolio.CyGUI.Controls.PathLabel();
	        this.m_lblPath = new System.Windows.Forms.Label();
	        this.m_lblDepth = new System.Windows.Forms.Label();
	        this.m_lblHeight = new System.Windows.Forms.Label();
	        this.m_lblWidth = new System.Windows.Forms.Label();
	        this.m_btnRotateLeft = new Infragistics.Win.Misc.UltraButton();
	        this.m_btnRotateRight = new Infragistics.Win.Misc.UltraButton();
	        this.m_btnShowAll = new Infragistics.Win.Misc.UltraButton();
	        this.m_chunkEditPanel = new System.Windows.Forms.Panel();
	        this.m_lblChunkType = new System.Windows.Forms.Label();
	        this.m_chunkTypeCombobox = new System.Windows.Forms.ComboBox();
	        this.m_operationCombobox = new System.Windows.Forms.ComboBox();
	        this.m_lblOperation = new System.Windows.Forms.Label();
	        this.m_lblStatusTitle = new System.Windows.Forms.Label();
	        this.m_lblStatus = new System.Windows.Forms.Label();
	        this.m_grpDivider = new System.Windows.Forms.GroupBox();
	        this.m_toolTips = new System.Windows.Forms.ToolTip(this.m_components);
	        this.m_RenderPanel.SuspendLayout();
	        ((System.ComponentModel.ISupportInitialize)(this.m_grpObject)).BeginInit();
	        this.m_grpObject.SuspendLayout();
	        ((System.ComponentModel.ISupportInitialize)(this.m_numDepth)).BeginInit();
	        ((System.ComponentModel.ISupportInitialize)(this.m_numHeight)).BeginInit();
	        ((System.ComponentModel.ISupportInitialize)(this.m_numWidth)).BeginInit();
	        this.SuspendLayout();
	        // 
	        // m_RenderPanel
	        // 
	        resources.ApplyResources(this.m_RenderPanel, "previewPanel");
	        this.m_RenderPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
	        this.m_RenderPanel.Controls.Add(this.m_Preview);
	        this.m_RenderPanel.Name = "previewPanel";
	        // 
	        // m_Preview
	        // 
	        this.m_Preview.AllowTorvolioTransfer = false;
	        this.m_Preview.AllowDrop = true;
	        this.m_Preview.BackgroundBottomColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))), ((int)(((byte)(127)))));
	        this.m_Preview.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(236)))), ((int)(((byte)(233)))), ((int)(((byte)(216)))));
	        this.m_Preview.BackgroundHighColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))));
	        this.m_Preview.BackgroundLowColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))), ((int)(((byte)(0)))));
	        this.m_Preview.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.VerticalColor;
	        this.m_Preview.BackgroundTopColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))));
	        this.m_Preview.BackpicURL = "";
	        this.m_Preview.CurrentObject = null;
	        this.m_Preview.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.ShadedWired;
	        resources.ApplyResources(this.m_Preview, "previewControl");
	        this.m_Preview.DrawSnapGhost = true;
	        this.m_Preview.FixedLineColor = System.Drawing.Color.Black;
	        this.m_Preview.FixedLines = false;
	        this.m_Preview.InternalLightsOn = true;
	        this.m_Preview.MaterialBasePath = "";
	        this.m_Preview.MeasurementFactor = 1;
	        this.m_Preview.MeasurementLabel = "m";
	        this.m_Preview.MeasurementsVisible = true;
	        this.m_Preview.MenuEnabled = true;
	        this.m_Preview.Name = "previewControl";
	        this.m_Preview.ObjectBasePath = "";
	        this.m_Preview.ObjectsLightsOn = false;
	        this.m_Preview.ObjectURL = "";
	        this.m_Preview.Ortho = false;
	        this.m_Preview.PhiPsiLocked = false;
	        this.m_Preview.PickRadius = 7.5;
	        this.m_Preview.RayAntialias = Torvolio.Preview.AntialiasMode.Mode2X;
	        this.m_Preview.ShowFaceNormals = false;
	        this.m_Preview.ShowVertexNormals = false;
	        this.m_Preview.SnapEditing = false;
	        this.m_Preview.SnapEnabled = true;
	        this.m_Preview.SnapPointColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
	        this.m_Preview.SnapPointHighlightColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(0)))));
	        this.m_Preview.SnapPointRadius = 16;
	        this.m_Preview.SnapPointsVisible = false;
	        this.m_Preview.SnapPointTransparency = 0.25;
	        this.m_Preview.SnapRadius = 0.3;
	        this.m_Preview.SnapsOn = Torvolio.CyVisu.Public.SnapFlags.All;
	        this.m_Preview.TextureBasePath = "";
	        this.m_Preview.UIEnabled = true;
	        this.m_Preview.ViewLocked = false;
	        this.m_Preview.Zoom = 100;
	        // 
	        // m_grpObject
	        // 
	        resources.ApplyResources(this.m_grpObject, "grpObject");
	        this.m_grpObject.BackColorInternal = System.Drawing.Color.Transparent;
	        this.m_grpObject.Controls.Add(this.m_numDepth);
	        this.m_grpObject.Controls.Add(this.m_numHeight);
	        this.m_grpObject.Controls.Add(this.m_numWidth);
	        this.m_grpObject.Controls.Add(this.m_lblPathValue);
	        this.m_grpObject.Controls.Add(this.m_lblPath);
	        this.m_grpObject.Controls.Add(this.m_lblDepth);
	        this.m_grpObject.Controls.Add(this.m_lblHeight);
	        this.m_grpObject.Controls.Add(this.m_lblWidth);
	        this.m_grpObject.Controls.Add(this.m_btnRotateLeft);
	        this.m_grpObject.Controls.Add(this.m_btnRotateRight);
	        this.m_grpObject.Controls.Add(this.m_btnShowAll);
	        this.m_grpObject.Name = "grpObject";
	        // 
	        // m_numDepth
	        // 
	        this.m_numDepth.BackColor = System.Drawing.Color.Transparent;
	        this.m_numDepth.Editable = false;
	        this.m_numDepth.LabelWidth = 24;
	        resources.ApplyResources(this.m_numDepth, "numDepth");
	        this.m_numDepth.Name = "numDepth";
	        this.m_numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Float;
	        // 
	        // m_numHeight
	        // 
	        this.m_numHeight.BackColor = System.Drawing.Color.Transparent;
	        this.m_numHeight.Editable = false;
	        this.m_numHeight.LabelWidth = 24;
	        resources.ApplyResources(this.m_numHeight, "numHeight");
	        this.m_numHeight.Name = "numHeight";
	        this.m_numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Float;
	        // 
	        // m_numWidth
	        // 
	        this.m_numWidth.BackColor = System.Drawing.Color.Transparent;
	        this.m_numWidth.Editable = false;
	        this.m_numWidth.LabelWidth = 24;
	        resources.ApplyResources(this.m_numWidth, "numWidth");
	        this.m_numWidth.Name = "numWidth";
	        this.m_numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Float;
	        // 
	        // m_lblPathValue
	        // 
	        this.m_lblPathValue.BackColor = System.Drawing.Color.Transparent;
	        this.m_lblPathValue.ForeColor = System.Drawing.SystemColors.ControlText;
	        resources.ApplyResources(this.m_lblPathValue, "lblPathValue");
	        this.m_lblPathValue.Name = "lblPathValue";
	        // 
	        // m_lblPath
	        // 
	        this.m_lblPath.BackColor = System.Drawing.Color.Transparent;
	        resources.ApplyResources(this.m_lblPath, "lblPath");
	        this.m_lblPath.Name = "lblPath";
	        // 
	        // m_lblDepth
	        // 
	        this.m_lblDepth.BackColor = System.Drawing.Color.Transparent;
	        resources.ApplyResources(this.m_lblDepth, "lblDepth");
	        this.m_lblDepth.Name = "lblDepth";
	        // 
	        // m_lblHeight
	        // 
	        this.m_lblHeight.BackColor = System.Drawing.Color.Transparent;
	        resources.ApplyResources(this.m_lblHeight, "lblHeight");
	        this.m_lblHeight.Name = "lblHeight";
	        // 
	        // m_lblWidth
	        // 
	        this.m_lblWidth.BackColor = System.Drawing.Color.Transparent;
	        resources.ApplyResources(this.m_lblWidth, "lblWidth");
	        this.m_lblWidth.Name = "lblWidth";
	        // 
	        // m_btnRotateLeft
	        // 
	        appearance1.Image = resources.GetObject("appearance1.Image");
	        this.m_btnRotateLeft.Appearance = appearance1;
	        resources.ApplyResources(this.m_btnRotateLeft, "btnRotateLeft");
	        this.m_btnRotateLeft.ImageSize = new System.Drawing.Size(32, 32);
	        this.m_btnRotateLeft.Name = "btnRotateLeft";
	        this.m_toolTips.SetToolTip(this.m_btnRotateLeft, resources.GetString("btnRotateLeft.ToolTip"));
	        this.m_btnRotateLeft.Click += new System.EventHandler(this.OnRotateLeft);
	        // 
	        // m_btnRotateRight
	        // 
	        appearance2.Image = resources.GetObject("appearance2.Image");
	        this.m_btnRotateRight.Appearance = appearance2;
	        resources.ApplyResources(this.m_btnRotateRight, "btnRotateRight");
	        this.m_btnRotateRight.ImageSize = new System.Drawing.Size(32, 32);
	        this.m_btnRotateRight.Name = "btnRotateRight";
	        this.m_toolTips.SetToolTip(this.m_btnRotateRight, resources.GetString("btnRotateRight.ToolTip"));
	        this.m_btnRotateRight.Click += new System.EventHandler(this.OnRotateRight);
	        // 
	        // m_btnShowAll
	        // 
	        resources.ApplyResources(this.m_btnShowAll, "btnShowAll");
	        this.m_btnShowAll.Name = "btnShowAll";
	        this.m_btnShowAll.Click += new System.EventHandler(this.OnShowAll);
	        // 
	        // m_chunkEditPanel
	        // 
	        resources.ApplyResources(this.m_chunkEditPanel, "chunkEditPanel");
	        this.m_chunkEditPanel.Name = "chunkEditPanel";
	        // 
	        // m_lblChunkType
	        // 
	        resources.ApplyResources(this.m_lblChunkType, "lblChunkType");
	        this.m_lblChunkType.Name = "lblChunkType";
	        // 
	        // m_chunkTypeCombobox
	        // 
	        resources.ApplyResources(this.m_chunkTypeCombobox, "cboChunkType");
	        this.m_chunkTypeCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
	        this.m_chunkTypeCombobox.Name = "cboChunkType";
	        this.m_chunkTypeCombobox.SelectedIndexChanged += new System.EventHandler(this.OnSelectChunkType);
	        // 
	        // m_operationCombobox
	        // 
	        resources.ApplyResources(this.m_operationCombobox, "cboOperation");
	        this.m_operationCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
	        this.m_operationCombobox.Name = "cboOperation";
	        this.m_operationCombobox.SelectedIndexChanged += new System.EventHandler(this.OnSelectOperationType);
	        // 
	        // m_lblOperation
	        // 
	        resources.ApplyResources(this.m_lblOperation, "lblOperation");
	        this.m_lblOperation.Name = "lblOperation";
	        // 
	        // m_lblStatusTitle
	        // 
	        resources.ApplyResources(this.m_lblStatusTitle, "lblStatusTitle");
	        this.m_lblStatusTitle.Name = "lblStatusTitle";
	        // 
	        // m_lblStatus
	        // 
	        resources.ApplyResources(this.m_lblStatus, "lblStatus");
	        this.m_lblStatus.Name = "lblStatus";
	        // 
	        // m_grpDivider
	        // 
	        resources.ApplyResources(this.m_grpDivider, "grpDivider");
	        this.m_grpDivider.Name = "grpDivider";
	        this.m_grpDivider.TabStop = false;
	        // 
	        // ChunkEditDialog
	        // 
	        resources.ApplyResources(this, "$this");
	        this.Controls.Add(this.m_grpDivider);
	        this.Controls.Add(this.m_lblStatus);
	        this.Controls.Add(this.m_lblStatusTitle);
	        this.Controls.Add(this.m_lblOperation);
	        this.Controls.Add(this.m_operationCombobox);
	        this.Controls.Add(this.m_chunkTypeCombobox);
	        this.Controls.Add(this.m_lblChunkType);
	        this.Controls.Add(this.m_chunkEditPanel);
	        this.Controls.Add(this.m_grpObject);
	        this.Controls.Add(this.m_RenderPanel);
	        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
	        this.Name = "ChunkEditDialog";
	        this.Controls.SetChildIndex(this.m_RenderPanel, 0);
	        this.Controls.SetChildIndex(this.m_grpObject, 0);
	        this.Controls.SetChildIndex(this.m_chunkEditPanel, 0);
	        this.Controls.SetChildIndex(this.m_lblChunkType, 0);
	        this.Controls.SetChildIndex(this.m_chunkTypeCombobox, 0);
	        this.Controls.SetChildIndex(this.m_operationCombobox, 0);
	        this.Controls.SetChildIndex(this.m_lblOperation, 0);
	        this.Controls.SetChildIndex(this.m_lblStatusTitle, 0);
	        this.Controls.SetChildIndex(this.m_lblStatus, 0);
	        this.Controls.SetChildIndex(this.m_grpDivider, 0);
	        this.m_RenderPanel.ResumeLayout(false);
	        ((System.ComponentModel.ISupportInitialize)(this.m_grpObject)).EndInit();
	        this.m_grpObject.ResumeLayout(false);
	        this.m_grpObject.PerformLayout();
	        ((System.ComponentModel.ISupportInitialize)(this.m_numDepth)).EndInit();
	        ((System.ComponentModel.ISupportInitialize)(this.m_numHeight)).EndInit();
	        ((System.ComponentModel.ISupportInitialize)(this.m_numWidth)).EndInit();
	        this.ResumeLayout(false);
	        this.PerformLayout();
        }
        #endregion

    }

}
