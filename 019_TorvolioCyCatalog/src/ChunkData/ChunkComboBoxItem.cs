/*
 * Pairs each chunk editor page with the state the edit dialog keeps for it in a combo box: whether
 * the chunk was found in the file, and which operation the user picked. ChunkDataPage is the base
 * editor. It carries a chunk ID and a description, and offers Initialize, ReadChunk and WriteChunk
 * for subclasses to override. ReadChunk loads an existing chunk into the page, and WriteChunk
 * builds the chunk to store.
 */
using System.Diagnostics;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCatalog.ChunkData
  {
  public class ChunkDataComboBoxItem
    {
    #region Private Data

    /// <summary>
    /// Set only by the constructor; it stays false for items built without arguments.
    /// </summary>
    private bool bExisting = false;
    private ChunkDataPage dataPage;
    private ChunkDataOperationType operationType;
    private object tag;

    #endregion

    #region ChunkDataComboBoxItem()

    public ChunkDataComboBoxItem()
      {
      }

    public ChunkDataComboBoxItem( ChunkDataPage page, bool existing )
      {
      this.dataPage = page;
      this.bExisting = existing;
      }

    #endregion

    #region Public Properties

    #region Text

    /// <summary>
    /// Reads through to the page's description, so the item must have been built with a page.
    /// </summary>
    public string Text
      {
      [DebuggerStepThrough]
      get
        {
        return this.dataPage.ChunkDescription;
        }
      }

    #endregion

    #region Page

    public ChunkDataPage Page
      {
      [DebuggerStepThrough]
      get
        {
        return this.dataPage;
        }
      }

    #endregion

    #region Operation

    public ChunkDataOperationType Operation
      {
      [DebuggerStepThrough]
      get
        {
        return this.operationType;
        }
      [DebuggerStepThrough]
      set
        {
        this.operationType = value;
        }
      }

    #endregion

    #region Existing

    public bool Existing
      {
      [DebuggerStepThrough]
      get
        {
        return this.bExisting;
        }
      }

    #endregion

    #region Tag

    public object Tag
      {
      [DebuggerStepThrough]
      get
        {
        return this.tag;
        }
      [DebuggerStepThrough]
      set
        {
        this.tag = value;
        }
      }
    
    #endregion

    #endregion
    #region Public Methods

    #region ToString

    /// <summary>
    /// The combo box shows each item through ToString, so the list reads as chunk descriptions.
    /// </summary>
    public override string ToString()
      {
      return this.Text;
      }

    #endregion

    #endregion
    }
  
  public class ChunkDataPage : System.Windows.Forms.UserControl
    {
    #region Private Data

    private FourCC fourCC;
    private string chunkDesc;

    #endregion

    public ChunkDataPage()
    {
    }

    #region ChunkDataPage(FourCC chunkID, string chunkDescription)

    public ChunkDataPage( FourCC chunkID, string chunkDescription )
      {
      this.fourCC = chunkID;
      this.chunkDesc = chunkDescription;
      }
    #endregion

    #region Public Properties

    #region ChunkID

    public FourCC ChunkID
      {
      [DebuggerStepThrough]
      get
        {
        return this.fourCC;
        }
      }

    #endregion
    #region ChunkDescription

    public string ChunkDescription
      {
      [DebuggerStepThrough]
      get
        {
        return this.chunkDesc;
        }
      }

    #endregion

    #endregion

    #region Virtual Methods

    public virtual void Initialize()
      {
      }

    public virtual void ReadChunk( FileChunk fileChunk )
      {
      }

    /// <summary>
    /// Returns null unless overridden; the edit dialog's write helper stores nothing for a null
    /// chunk.
    /// </summary>
    public virtual FileChunk WriteChunk()
      {
      return null;
      }

    #endregion
    }
  }
