using System;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.PlugIns.DxfImport.Entities;

namespace Torvolio.PlugIns.DxfImport.Controls
{
  /// <summary>
  /// A <see cref="CheckedListBox"/> for displaying and selecting block names info of an <see cref="AcadImportBlockList"/>.
  /// </summary>
  [ToolboxItem( true )]
  public class BlockSelectionListBox : CheckedListBox
  {
    #region Private fields
    // ---------------------------------------------------------

    /// <summary>
    /// Stores the block selection collection.
    /// </summary>
    private AcadImportBlockList blockSelection;

    /// <summary>
    /// Used internally.
    /// </summary>
    private bool isInternal;
    // ---------------------------------------------------------
    #endregion Private fields

    #region Construction/Destruction
    // ---------------------------------------------------------

    /// <summary>
    /// Creates a new instance of the <see cref="BlockSelectionListBox"/> class.
    /// </summary>
    public BlockSelectionListBox()
    {
      // A single click toggles the check box instead of first selecting the item.
      CheckOnClick = true;
    }
    // ---------------------------------------------------------
    #endregion Construction/Destruction

    #region Auxiliary methods
    // ---------------------------------------------------------

    /// <summary>
    /// Occurs when the checked-state of an item changed.
    /// </summary>
    [Description( "Occurs when the checked-state of an item changed." ), Category( "BlockSelectionListBox" )]
    public event EventHandler BlockSelectionChanged;

    /// <summary>
    /// Selects all items.
    /// </summary>
    public void SelectAll()
    {
      // Needs BlockSelection to have been set. The flags change in the list first and the reload
      // then shows them; isInternal keeps the reload from writing back item by item, and one event
      // is raised at the end.
      foreach ( AcadImportBlock o in blockSelection )
        o.Selected = true;
      isInternal = true;
      reloadItems();
      isInternal = false;
      FireFoilSelectionChanged( EventArgs.Empty );
    }

    /// <summary>
    /// De-selects all items.
    /// </summary>
    public void SelectNone()
    {
      foreach ( AcadImportBlock o in blockSelection )
        o.Selected = false;
      isInternal = true;
      reloadItems();
      isInternal = false;
      FireFoilSelectionChanged( EventArgs.Empty );
    }

    /// <summary>
    /// Inverts the item selection.
    /// </summary>
    public void SelectionInvert()
    {
      foreach ( AcadImportBlock o in blockSelection )
        o.Selected = !o.Selected;
      isInternal = true;
      reloadItems();
      isInternal = false;
      FireFoilSelectionChanged( EventArgs.Empty );
    }

    /// <summary>
    /// Gets or sets the source <see cref="AcadImportBlockList"/>.
    /// If set to null clears the entire list.
    /// </summary>
    [DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ), Browsable( false )]
    public AcadImportBlockList BlockSelection
    {
      get
      {
        return blockSelection;
      }
      set
      {
        // Null drops the block list and clears the displayed items.
        if ( value == null )
        {
          blockSelection = null;
          Items.Clear();
        }
        else
        {
          blockSelection = value;
          isInternal = true;
          reloadItems();
          isInternal = false;
        }
      }
    }

    /// <summary>
    /// Raises the <see cref="OnItemCheck"/> method.
    /// </summary>
    /// <param name="ice">A <see cref="ItemCheckEventArgs"/> that contains the event data.</param>
    protected override void OnItemCheck( ItemCheckEventArgs ice )
    {
      base.OnItemCheck( ice );
      // ItemCheck fires before the state changes, so NewValue carries the new state. Checks raised
      // during a reload are ignored here.
      if ( isInternal )
        return;
      ItemChecked( ice );
    }

    /// <summary>
    /// Raises the <see cref="BlockSelectionChanged"/> event handler.
    /// </summary>
    /// <param name="e">The data to pass to an event handler.</param>
    protected virtual void FireFoilSelectionChanged( EventArgs e )
    {
      if ( BlockSelectionChanged != null )
        BlockSelectionChanged( this, e );
    }
    // ---------------------------------------------------------
    #endregion Auxiliary methods

    #region Private methods
    // ---------------------------------------------------------

    /// <summary>
    /// Reloads the item list.
    /// </summary>
    private void reloadItems()
    {
      Items.Clear();
      // Items are added in list order, so an item's index equals its index in blockSelection.
      foreach ( AcadImportBlock o in blockSelection )
      {
        Items.Add( o, o.Selected );
      }
    }

    /// <summary>
    /// Handles the 'ItemCheck'.
    /// </summary>
    /// <param name="e">The data to pass to an event handler.</param>
    private void ItemChecked( ItemCheckEventArgs e )
    {
      // Ignores indexes outside the list.
      if ( ( e.Index >= 0 ) && ( e.Index < blockSelection.Count ) )
      {
        blockSelection[ e.Index ].Selected = ( e.NewValue == CheckState.Checked );
        FireFoilSelectionChanged( e );
      }
    }
    // ---------------------------------------------------------
    #endregion Private methods
  }
}
