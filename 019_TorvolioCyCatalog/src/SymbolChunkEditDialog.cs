/*
 * Lets the user view a symbol file and add, replace or remove its data chunks. On init the file is
 * read into memory and duplicate chunk IDs are offered for pruning. Each chunk page is then loaded
 * with its matching chunk, if one exists, and wrapped in a combo box item that records the chosen
 * operation. Nothing reaches the file until OK, when the operations are resolved, applied to the
 * in-memory chunk list and written back to the same path. Load separately draws the symbol's
 * graphics in the preview control.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

using Infragistics.Win.Misc;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.V2D;

using Torvolio.CyCatalog.ChunkData;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCatalog
  {
  public class SymbolChunkEditDialog : CyDialog
    {
    #region Private Data

    /// <summary>
    /// Path of the symbol file; it is read on init, shown in the path label and overwritten on OK.
    /// </summary>
    private readonly string strSymbolFileName;
    private TorvolioFile torvolioFile;
    private Panel symbolPanel;
    private UltraGroupBox grpObject;
    private NumericEditor numHeight;
    private NumericEditor numWidth;
    private PathLabel lblPathValue;
    private Label lblPath;
    private Label lblHeight;
    private Label lblWidth;
    private Panel chunkEditPanel;
    private Label lblChunkType;
    private ComboBox cboOperation;
    private Label lblOperation;
    private Label lblStatusTitle;
    private Label lblStatus;
    private GroupBox grpDivider;
    private View2DControl view2dControl;
    private ComboBox cboChunkType;

    private System.ComponentModel.IContainer components = null;

    #endregion

    #region SymbolChunkEditDialog()

    /// <summary>
    /// Passes an empty path, which OnInitDialog then reads and displays.
    /// </summary>
    public SymbolChunkEditDialog()
      : this( string.Empty )
      {
      }

    #endregion
    #region SymbolChunkEditDialog(string path)

    public SymbolChunkEditDialog( string path )
      : base( DialogCreateFlags.Buttons_OkCancel | DialogCreateFlags.Maximizable | DialogCreateFlags.Resizable )
      {
      this.InitializeComponent();

      this.Icon = VersionResources.AppIcon;
      
      this.strSymbolFileName = path;
      
      // initialize the operation combo box
      this.cboOperation.Items.Clear();
      // Items are added in Enum.GetValues order, which sorts by value. The later casts between
      // SelectedIndex and the enum hold only while the values run 0, 1, 2 without gaps.
      foreach( ChunkDataOperationType operationType in Enum.GetValues( typeof( ChunkDataOperationType ) ) )
        {
        this.cboOperation.Items.Add( ResourceHelper.GetString( string.Format( "strChunkOperation{0}", operationType ) ) );
        }
      // This fires cboOperation_SelectedIndexChanged, but no chunk item exists yet, so
      // SelectedItem is null and nothing is stored.
      this.cboOperation.SelectedIndex = 0;
      }
    #endregion

    #region Dispose

    protected override void Dispose( bool disposing )
      {
      if( disposing && ( this.components != null ) )
        {
        this.components.Dispose();
        }
      base.Dispose( disposing );
      }

    #endregion

    #region OnInitDialog event

    /// <summary>
    /// Static, so a handler subscribed once runs for every dialog opened. It is raised with null
    /// event args, and handlers can add pages through the public AddChunkDataPage.
    /// </summary>
    [Category( "Common" ), Description( "Occurs during initialization when the dialog adds the data pages." )]
    public static event EventHandler AddingChunkDataPages;

    protected override void OnInitDialog( object sender, CyInitDialogEventArgs e )
      {
      // read the .sym file
      this.torvolioFile = new TorvolioFile();
      this.torvolioFile.Read( this.strSymbolFileName );

      // display the file name
      this.lblPathValue.Text = this.strSymbolFileName;
      this.ToolTips.SetToolTip( this.lblPathValue, this.lblPathValue.Text );

      // Runs before any page is added, so duplicates the user chose to drop are gone before the
      // pages look up their chunks.
      this.DisplayChunkComboBox();

      // initialize the chunk type combobox
      this.cboChunkType.Items.Clear();

      // create the chunk data pages and add them to the combo box
      this.AddChunkDataPage( new InfoChunkPage() );
      // Passing this lets the PDF page delete its temp file when the dialog closes.
      this.AddChunkDataPage( new PDFChunkPage( this ) );

      // raise the AddingChunkDataPages event and let other classes add new chunk data pages to the list
      // IMPORTANT: these new pages must inherit from ChunkDataPage class and must implement all
      // the mandatory methods
      if( SymbolChunkEditDialog.AddingChunkDataPages != null )
        SymbolChunkEditDialog.AddingChunkDataPages( this, null );

      // find out the maximum size of the data pages
      Size maxSize = new Size();
      foreach( ChunkDataComboBoxItem item in this.cboChunkType.Items )
        {
        // Initialize runs after ReadChunk, which AddChunkDataPage has already called for pages
        // whose chunk exists.
        item.Page.Initialize();

        if( maxSize.Height < item.Page.Size.Height )
          {
          maxSize.Height = item.Page.Size.Height;
          }
        if( maxSize.Width < item.Page.Size.Width )
          {
          maxSize.Width = item.Page.Size.Width;
          }
        }

      // make the first item as current
      this.cboChunkType.SelectedIndex = 0;

      // resize the dialog to the maximum size
      this.Height = this.Height + (maxSize.Height - this.chunkEditPanel.Height);
      // Height was adjusted by the same difference above. The two 8s cancel out: with Width 600,
      // panel 400 and widest page 500, diffW is 184 and the new Width is 700.
      int diffW = this.Width - 8 - this.chunkEditPanel.Width - 8;
      this.Width = 8 + maxSize.Width + 8 + diffW;
      }

    #endregion

    #region OnFinishingDialog event

    /// <summary>
    /// Applies each page's chosen operation to the in-memory file, then writes the file. If the
    /// user cancels the duplicate-add prompt, e.Cancel keeps the dialog open. The prompts come
    /// first, so a cancel leaves the file in memory unchanged.
    /// </summary>
    protected override void OnFinishingDialog( object sender, CyFinishDialogEventArgs e )
      {
      // get out if the user has cancelled
      if( e.Result != DialogResult.OK )
        return;

      // first resolve the operations, then perform the chunk operations
      ChunkDataOperationType[] operationTypes = new ChunkDataOperationType[ this.cboChunkType.Items.Count ];
      // Operations are stored by position, so the second pass must walk the items in the same
      // order.
      int index = 0;
      foreach( ChunkDataComboBoxItem item in this.cboChunkType.Items )
        {
        // get the operation
        ChunkDataOperationType operationType = item.Operation;

        // check if the chunk exists but the user wants to create a new one
        if( operationType == ChunkDataOperationType.Add && item.Existing )
          {
          // ask user what to do
          DialogResult result = MessageBox.Show( this, string.Format( ResourceHelper.GetString( "msgConfirmChunkAdd" ), Environment.NewLine ), string.Format( ResourceHelper.GetString( "msgConfirmChunkAddTitle" ), item.Text ), MessageBoxButtons.YesNoCancel );

          // cancel
          if( result == DialogResult.Cancel )
            {
            // Cancel stops the whole commit and leaves the dialog open. No item has been
            // changed in memory yet.
            e.Cancel = true;
            return;
            }
          // convert operation
          if( result == DialogResult.No )
            {
            // Yes keeps Add, which appends a second chunk with the same ID. No turns it into
            // AddReplace, which overwrites the existing chunk's data.
            operationType = ChunkDataOperationType.AddReplace;
            }
          }

        operationTypes[ index++ ] = operationType;
        }

      index = 0;
      foreach( ChunkDataComboBoxItem item in this.cboChunkType.Items )
        {
        ChunkDataOperationType operationType = operationTypes[ index++ ];

        // create the chunk
        FileChunk chunk = null;

        // None and Remove need no data. Every other operation asks the page to build its chunk,
        // which may come back null.
        switch( operationType )
          {
          case ChunkDataOperationType.None:
          case ChunkDataOperationType.Remove:
            break;

          default:
            chunk = item.Page.WriteChunk();
            break;
          }
        // commit data
        switch( operationType )
          {
          // With add set and replace clear, the chunk is appended without checking for an existing
          // one.
          case ChunkDataOperationType.Add:
            // add just when it does not exist! (see above)
            this.WriteChunkToObject( chunk, true, false );
            break;

          case ChunkDataOperationType.AddReplace:
            this.WriteChunkToObject( chunk, true, true );
            break;

          case ChunkDataOperationType.Remove:
            // Removes only the first chunk with this ID.
            this.RemoveChunkFromObject( item.Page.ChunkID );
            break;

          // Replace overwrites data in place and adds nothing if the chunk is absent.
          case ChunkDataOperationType.Replace:
            this.WriteChunkToObject( chunk, false, true );
            break;
          }
        }

      // re-read the file from disk as we may have changed the chunk database
      TorvolioFile torvolioFile = new TorvolioFile();
      torvolioFile.Read( this.strSymbolFileName );

      // save the .sym file
      this.torvolioFile.Write( this.SymbolFileName );
      }

    #endregion

    #region cboChunkType_SelectedIndexChanged

    /// <summary>
    /// Each page stays alive inside its item, so edits on one page survive a switch to another;
    /// only the panel's child is swapped. Setting cboChunkType.SelectedIndex to 0 during init runs
    /// this handler and shows the first page.
    /// </summary>
    private void cboChunkType_SelectedIndexChanged( object sender, EventArgs e )
      {
      // remove all controls from the symbol panel
      this.chunkEditPanel.Controls.Clear();
      // add the current one
      this.chunkEditPanel.Controls.Add( this.SelectedPage );

      // display if this chunk already exists in the object
      if( this.SelectedItem.Existing )
        {
        this.lblStatus.Text = ResourceHelper.GetString( "strChunkExisting" );
        }
      else
        {
        this.lblStatus.Text = ResourceHelper.GetString( "strChunkNotExisting" );
        }
      // NOTE: we don't have to ask for saving current changes when we select a new item in this combobox because we don't store any
      // data until we close the dialog

      // select the corresponding chunk operation in the chunk operation combobox
      this.updatingDialogData = true;
      // The flag makes the operation handler ignore this programmatic change. The cast assumes the
      // enum values match the combo indices.
      this.cboOperation.SelectedIndex = (int)this.SelectedItem.Operation;
      this.updatingDialogData = false;
      }

    #endregion

    #region cboOperation_SelectedIndexChanged

    private void cboOperation_SelectedIndexChanged( object sender, EventArgs e )
      {
      // don't do anything if the user is still populating the dialog
      if( this.updatingDialogData )
        return;

      // get the the chunk of the currently selected item
      ChunkDataComboBoxItem selItem = this.SelectedItem;
      if( selItem != null )
        {
        // Stores the choice on the item; it is read only when the dialog finishes with OK.
        selItem.Operation = (ChunkDataOperationType)this.cboOperation.SelectedIndex;
        }
      }

    #endregion

    #region AddChunkDataPage

    /// <summary>
    /// Registers a page, loads it from the first chunk with its ID if the in-memory file has one,
    /// and returns the new item's index. Throws for a null page. With no file loaded, the page is
    /// marked as not existing.
    /// </summary>
    public int AddChunkDataPage( ChunkDataPage dataPage )
      {
      #region Check Arguments

      if( dataPage == null )
        throw new BaseArgumentNullException( "dataPage" );

      #endregion

      // look for an existing chunk
      FileChunk chunk = this.FindChunkInFile( dataPage.ChunkID );

      // check if such a chunk already exists
      bool exist = ( chunk != null );

      // read it so that we can initialize the data page
      if( exist )
        dataPage.ReadChunk( chunk );

      if( dataPage is InfoChunkPage )
        ( dataPage as InfoChunkPage ).InitGraphics2D();

      // add the data page to the combobox
      ChunkDataComboBoxItem item = new ChunkDataComboBoxItem( dataPage, exist );
      return this.cboChunkType.Items.Add( item );
      }

    #endregion

    #region Public Properties

    #region View2dControl

    public View2DControl View2dControl
      {
      [System.Diagnostics.DebuggerStepThrough]
      get
        {
        return this.view2dControl;
        }
      }

    #endregion
    #region SymbolFileName

    public string SymbolFileName
      {
      [System.Diagnostics.DebuggerStepThrough]
      get
        {
        return this.strSymbolFileName;
        }
      }

    #endregion

    #endregion
    #region Private Properties

    #region SelectedItem

    /// <summary>
    /// Returns null when nothing is selected (index -1) or when the index is out of range.
    /// </summary>
    private ChunkDataComboBoxItem SelectedItem
      {
      [System.Diagnostics.DebuggerStepThrough]
      get
        {
        int selIndex = this.cboChunkType.SelectedIndex;
        if( ( selIndex < 0 ) || ( selIndex >= this.cboChunkType.Items.Count ) )
          return null;

        return (ChunkDataComboBoxItem)this.cboChunkType.Items[selIndex];
        }
      }

    #endregion
    #region SelectedPage

    private ChunkDataPage SelectedPage
      {
      [System.Diagnostics.DebuggerStepThrough]
      get
        {
        ChunkDataComboBoxItem item = this.SelectedItem;
        if( item != null )
          {
          return item.Page;
          }
        return null;
        }
      }

    #endregion

    #endregion

    #region FindChunkInFile

    /// <summary>
    /// Returns the first chunk whose ID matches, or null when no file is loaded or no chunk
    /// matches.
    /// </summary>
    private FileChunk FindChunkInFile( FourCC chunkId )
      {
      // check arguments
      if( this.torvolioFile == null )
        return null;

      // get chunks
      foreach( FileChunk chunk in this.torvolioFile.Chunks )
        {
        if( chunk.ChunkID == chunkId )
          {
          return chunk;
          }
        }
      return null;
      }

    #endregion
    #region RemoveChunkFromObject

    /// <summary>
    /// Removes at most one chunk, the first match. The break ends the loop right after Remove, so
    /// enumeration does not continue over the changed list. Returns true also when no chunk
    /// matched, and false on missing input or a logged exception.
    /// </summary>
    private bool RemoveChunkFromObject( FourCC chunkId )
      {
      // check arguments
      if( this.torvolioFile == null || this.torvolioFile.Chunks == null || chunkId == null )
        return false;

      try
        {
        // remove the chunk
        foreach( FileChunk each in this.torvolioFile.Chunks )
          {
          if( each.ChunkID == chunkId )
            {
            this.torvolioFile.Chunks.Remove( each );
            break;
            }
          }
        return true;
        }
      catch( Exception ex )
        {
        Logging.Log( this, "RemoveChunkFromObject", ex.ToString(), LoggingType.Error );
        }

      return false;
      }

    #endregion
    #region WriteChunkToObject

    /// <summary>
    /// The flags select the mode. Add alone appends, even beside an existing chunk with the same
    /// ID. Replace alone copies the new data into the first match and adds nothing otherwise. Both
    /// together overwrite the first match, or append when none exists. Returns false for a null
    /// chunk, so a page whose WriteChunk failed changes nothing.
    /// </summary>
    private bool WriteChunkToObject( FileChunk chunk, bool add, bool replace )
      {
      // check arguments
      if( this.torvolioFile == null || this.torvolioFile.Chunks == null || chunk == null )
        return false;

      try
        {
        bool exists = false;

        // remove existing chunk
        if( replace )
          {
          foreach( FileChunk each in this.torvolioFile.Chunks )
            {
            if( each.ChunkID == chunk.ChunkID )
              {
              // The existing chunk object keeps its place in the list; only its data is swapped.
              each.ChunkData = chunk.ChunkData;
              exists = true;
              break;
              }
            }
          }

        // add the chunk
        if( add )
          {
          if( ( replace && !exists ) || ( !replace ) )
            this.torvolioFile.Chunks.Add( chunk );
          }

        return true;
        }
      catch( Exception ex )
        {
        Logging.Log( this, "WriteChunkToObject", ex.ToString(), LoggingType.Error );
        }

      return false;
      }

    #endregion

    #region DisplayChunkComboBox

    /// <summary>
    /// Finds chunk IDs that occur more than once and, for each such ID, asks whether to delete the
    /// extras; the first occurrence is kept. With chunks A, B, A, A, the user is asked once about A
    /// with a count of 3, and Yes queues the second and third A.
    /// </summary>
    private void DisplayChunkComboBox()
      {
      // check arguments
      if( this.torvolioFile == null || this.torvolioFile.Chunks == null )
        return;

      try
        {
        BaseList<FourCC> listChunkIds = new BaseList<FourCC>( this.torvolioFile.Chunks.Count );
        FileChunkList listDupsToDelete = new FileChunkList();

        foreach( FileChunk chunk in this.torvolioFile.Chunks )
          {
          // already checked
          if( listChunkIds.Contains( chunk.ChunkID ) )
            continue;

          // count how many chunks with the same FourCC we have
          int count = 0;
          foreach( FileChunk each in this.torvolioFile.Chunks )
            {
            if( chunk.ChunkID == each.ChunkID )
              {
              count++;
              }
            }
          // if more than one, ask the user what to do
          if( count > 1 )
            {
            listChunkIds.Add( chunk.ChunkID );

            if( MessageBox.Show( string.Format( ResourceHelper.GetString( "msgDuplicateChunks" ), count, chunk.ChunkID ), this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1 ) == DialogResult.Yes )
              {
              // resolve the called "multiply chunks" error and remove the found chunks
              count = 0;
              foreach( FileChunk each in this.torvolioFile.Chunks )
                {
                if( chunk.ChunkID == each.ChunkID )
                  {
                  count++;
                  if( count > 1 )
                    {
                    listDupsToDelete.Add( each );
                    }
                  }
                }
              }
            }
          }
        // remove the chunks
        foreach( FileChunk chunk in listDupsToDelete )
          {
          // Deletion waits until the scan is over, since removing inside the foreach would alter
          // the list being enumerated.
          this.torvolioFile.Chunks.Remove( chunk );
          }
        }
      catch( Exception ex )
        {
        // An exception during the scan is logged and skips all removal.
        Logging.Log( this, "Chunks", ex.ToString(), LoggingType.Error );
        }
      }

    #endregion

    #region InitializeComponent

    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SymbolChunkEditDialog));
      this.symbolPanel = new System.Windows.Forms.Panel();
      this.view2dControl = new Torvolio.CyCore.V2D.View2DControl();
      this.grpObject = new Infragistics.Win.Misc.UltraGroupBox();
      this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblPathValue = new Torvolio.CyGUI.Controls.PathLabel();
      this.lblPath = new System.Windows.Forms.Label();
      this.lblHeight = new System.Windows.Forms.Label();
      this.lblWidth = new System.Windows.Forms.Label();
      this.chunkEditPanel = new System.Windows.Forms.Panel();
      this.lblChunkType = new System.Windows.Forms.Label();
      this.cboOperation = new System.Windows.Forms.ComboBox();
      this.lblOperation = new System.Windows.Forms.Label();
      this.lblStatusTitle = new System.Windows.Forms.Label();
      this.lblStatus = new System.Windows.Forms.Label();
      this.grpDivider = new System.Windows.Forms.GroupBox();
      this.cboChunkType = new System.Windows.Forms.ComboBox();
      this.symbolPanel.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.view2dControl)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.grpObject)).BeginInit();
      this.grpObject.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
      this.SuspendLayout();
      // 
      // symbolPanel
      // 
      resources.ApplyResources(this.symbolPanel, "symbolPanel");
      this.symbolPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
      this.symbolPanel.Controls.Add(this.view2dControl);
      this.symbolPanel.Name = "symbolPanel";
      // 
      // view2dControl
      // 
      this.view2dControl.BackColor = System.Drawing.Color.White;
      resources.ApplyResources(this.view2dControl, "view2dControl");
      this.view2dControl.Name = "view2dControl";
      // 
      // grpObject
      // 
      resources.ApplyResources(this.grpObject, "grpObject");
      this.grpObject.BackColorInternal = System.Drawing.Color.Transparent;
      this.grpObject.Controls.Add(this.numHeight);
      this.grpObject.Controls.Add(this.numWidth);
      this.grpObject.Controls.Add(this.lblPathValue);
      this.grpObject.Controls.Add(this.lblPath);
      this.grpObject.Controls.Add(this.lblHeight);
      this.grpObject.Controls.Add(this.lblWidth);
      this.grpObject.Name = "grpObject";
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
      // cboOperation
      // 
      resources.ApplyResources(this.cboOperation, "cboOperation");
      this.cboOperation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboOperation.Name = "cboOperation";
      this.cboOperation.SelectedIndexChanged += new System.EventHandler(this.cboOperation_SelectedIndexChanged);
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
      // cboChunkType
      // 
      resources.ApplyResources(this.cboChunkType, "cboChunkType");
      this.cboChunkType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboChunkType.Name = "cboChunkType";
      this.cboChunkType.SelectedIndexChanged += new System.EventHandler(this.cboChunkType_SelectedIndexChanged);
      // 
      // SymbolChunkEditDialog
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
      this.Controls.Add(this.symbolPanel);
      this.Name = "SymbolChunkEditDialog";
      this.Load += new System.EventHandler(this.SymbolChunkEditDialog_Load);
      this.Controls.SetChildIndex(this.symbolPanel, 0);
      this.Controls.SetChildIndex(this.grpObject, 0);
      this.Controls.SetChildIndex(this.chunkEditPanel, 0);
      this.Controls.SetChildIndex(this.lblChunkType, 0);
      this.Controls.SetChildIndex(this.cboChunkType, 0);
      this.Controls.SetChildIndex(this.cboOperation, 0);
      this.Controls.SetChildIndex(this.lblOperation, 0);
      this.Controls.SetChildIndex(this.lblStatusTitle, 0);
      this.Controls.SetChildIndex(this.lblStatus, 0);
      this.Controls.SetChildIndex(this.grpDivider, 0);
      this.symbolPanel.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.view2dControl)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.grpObject)).EndInit();
      this.grpObject.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();

    }

    /// <summary>
    /// Draws the symbol in the preview only when the loader registered for the file's extension is
    /// a SymbolLoader; other loaders leave the preview empty.
    /// </summary>
    private void SymbolChunkEditDialog_Load( object sender, EventArgs e )
      {
      IGraphics2DLoader loader = IOManager.IORegistry[CyFileType.Symbol].FindLoaderByExtension( strSymbolFileName ) as IGraphics2DLoader;
      if( loader != null )
        {
        SymbolLoader symbolLoader = loader as SymbolLoader;
        if( symbolLoader != null )
          {
          PersistentSymbol ps = symbolLoader.LoadSymbol( this.strSymbolFileName );
          this.view2dControl.Add( ps.V2DObjects, true, false );
          }
        }
      }

    #endregion
    }
  }
