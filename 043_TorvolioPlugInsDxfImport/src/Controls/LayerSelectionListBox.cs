using System;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.PlugIns.DxfImport.Entities;

namespace Torvolio.PlugIns.DxfImport.Controls
{
  /// <summary>
  /// A <see cref="CheckedListBox"/> for displaying and selecting layer names info of an <see cref="AcadImportLayerList"/>.
  /// </summary>
  [ToolboxItem( true )]
  public class LayerSelectionListBox : CheckedListBox
  {
    #region Private fields
    // ---------------------------------------------------------

    /// <summary>
    /// Stores the layer selection collection.
    /// </summary>
    private AcadImportLayerList layerSelection;

    /// <summary>
    /// Used internally.
    /// </summary>
    private bool isInternal;
    // ---------------------------------------------------------
    #endregion Private fields

    #region Construction/Destruction
    // ---------------------------------------------------------

    /// <summary>
    /// Creates a new instance of the <see cref="LayerSelectionListBox"/> class.
    /// </summary>
    public LayerSelectionListBox()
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
    [Description( "Occurs when the checked-state of an item changed." ), Category( "LayerSelectionListBox" )]
    public event EventHandler LayerSelectionChanged;

    /// <summary>
    /// Selects all items.
    /// </summary>
    public void SelectAll()
    {
      // Needs LayerSelection to have been set. The flags change in the list first and the reload
      // then shows them; isInternal keeps the reload from writing back item by item, and one event
      // is raised at the end.
      foreach ( AcadImportLayer o in layerSelection )
        o.Selected = true;
      isInternal = true;
      reloadItems();
      isInternal = false;
      FireLayerSelectionChanged( EventArgs.Empty );
    }

    /// <summary>
    /// De-selects all items.
    /// </summary>
    public void SelectNone()
    {
      foreach ( AcadImportLayer o in layerSelection )
        o.Selected = false;
      isInternal = true;
      reloadItems();
      isInternal = false;
      FireLayerSelectionChanged( EventArgs.Empty );
    }

    /// <summary>
    /// Inverts the item selection.
    /// </summary>
    public void SelectionInvert()
    {
      foreach ( AcadImportLayer o in layerSelection )
        o.Selected = !o.Selected;
      isInternal = true;
      reloadItems();
      isInternal = false;
      FireLayerSelectionChanged( EventArgs.Empty );
    }

    /// <summary>
    /// Gets or sets the source <see cref="AcadImportLayerList"/>.
    /// If set to null clears the entire list.
    /// </summary>
    [DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ), Browsable( false )]
    public AcadImportLayerList LayerSelection
    {
      get
      {
        return layerSelection;
      }
      set
      {
        // Null drops the layer list and clears the displayed items.
        if ( value == null )
        {
          layerSelection = null;
          Items.Clear();
        }
        else
        {
          layerSelection = value;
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
    /// Raises the <see cref="LayerSelectionChanged"/> event handler.
    /// </summary>
    /// <param name="e">The data to pass to an event handler.</param>
    protected virtual void FireLayerSelectionChanged( EventArgs e )
    {
      if ( LayerSelectionChanged != null )
        LayerSelectionChanged( this, e );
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
      // Items are added in list order, so an item's index equals its index in layerSelection.
      foreach ( AcadImportLayer o in layerSelection )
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
      if ( ( e.Index >= 0 ) && ( e.Index < layerSelection.Count ) )
      {
        layerSelection[ e.Index ].Selected = ( e.NewValue == CheckState.Checked );
        FireLayerSelectionChanged( e );
      }
    }
    // ---------------------------------------------------------
    #endregion Private methods
  }
}
