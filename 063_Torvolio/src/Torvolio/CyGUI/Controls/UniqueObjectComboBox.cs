using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
	#region UniqueObjectComboBox

	/// <summary>
	/// This class represents a <see cref="ComboBox"/> that works exclusively with the
	/// <see cref="UniqueObject"/> class.
	/// </summary>
	[ToolboxItem(true)]
	public class UniqueObjectComboBox<T> : System.Windows.Forms.ComboBox
	{
    #region EmbeddedPropertyGridControls

    /// <summary>
    /// Gets or sets the identifier of the selected item.
    /// </summary>
    [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Browsable(false)]
    public T SelectedIdentifier
    {
      get
      {
        if (SelectedIndex >= 0)
        {
          IUniqueObject<T> obj = this.SelectedItem as IUniqueObject<T>;
          if (obj != null)
          {
            return obj.Identifier;
          }
        }
        return default(T);
      }
      set
      {
        foreach (object item in this.Items)
        {
          IUniqueObject<T> obj = item as IUniqueObject<T>;
          if (obj != null)
          {
            // Items that are not IUniqueObject are skipped; with no matching item the selection is
            // cleared.
            if (value != null && ((T) value).Equals(obj.Identifier))
            {
              this.SelectedItem = obj;
              return;
            }
          }
        }
        SelectedIndex = -1;
      }
    }

    /// <summary>
    /// Gets or sets the selected object.
    /// </summary>
	  [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Browsable(false)]
    public IUniqueObject<T> SelectedObject
	  {
      get
      {
        if (SelectedIndex >= 0)
        {
          return this.SelectedItem as IUniqueObject<T>;
        }
			  return null;
		  }
      set
      {
        foreach (object item in this.Items)
        {
          IUniqueObject<T> obj = item as IUniqueObject<T>;
          // A null value never matches, so setting null clears the selection.
          if (obj != null && value != null)
          {
            // Matching is by identifier, not reference, so an equal-identifier copy selects the
            // instance already in Items.
            if (value.Identifier.Equals(obj.Identifier))
            {
              this.SelectedItem = obj;
              return;
            }
          }
        }
        SelectedIndex = -1;
      }
    }
    #endregion EmbeddedPropertyGridControls

    #region Constructors (1)

    /// <summary>
    /// Creates a new default <see cref="UniqueObjectComboBox"/> instance.
    /// </summary>
		public UniqueObjectComboBox()
		{
    }

    #endregion Constructors (1)
  }

	#endregion UniqueObjectComboBox
}
