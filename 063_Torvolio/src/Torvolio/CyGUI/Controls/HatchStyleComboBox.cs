#region Using Directives

using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

#endregion // Using Directives

namespace Torvolio.CyGUI.Controls
{
    /// <summary>
    /// Control that lets the user select a <see cref="HatchStyle"/>.
    /// </summary>
    [ ToolboxItem( true ),
      ToolboxBitmap( typeof( HatchStyleComboBox ), "Torvolio.CyGUI.Controls.HatchStyleComboBox.bmp" ) ]
    public class HatchStyleComboBox : System.Windows.Forms.ComboBox, System.ComponentModel.ISupportInitialize
    {
        #region Ctor

        /// <summary>
        /// Creates a new control
        /// </summary>
        public HatchStyleComboBox()
        {
            // DropDownList keeps the user from typing free text, so every item stays a HatchStyle
            // value that the casts below can rely on.
            this.DropDownStyle = ComboBoxStyle.DropDownList;
            // Owner drawing lets each entry be painted as a swatch of its pattern instead of the
            // enum name.
            this.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
        }

        #endregion
        #region ISupportInitialize

        /// <summary>
        /// Clears the list of items.
        /// </summary>
        public void  BeginInit()
        {
 	        // Clearing here and refilling in EndInit keeps designer-serialized or earlier items
 	        // from doubling up.
 	        Items.Clear();
        }

        /// <summary>
        /// Fills the list of items.
        /// </summary>
        public void EndInit()
        {
        	// Items are only filled when EndInit is called; a control created without BeginInit
        	// and EndInit starts with an empty list.
        	FillItems();
        }
        
        private void FillItems()
        {
            // Enum.GetValues can return one value more than once when names share a value, so
            // values already in the list are skipped.
            foreach (HatchStyle hs in Enum.GetValues(typeof(HatchStyle)))
            {
                if (!this.Items.Contains(hs))
                {
                    this.Items.Add(hs);
                }
            }
        }

        #endregion // ISupportInitialize
        #region Properties

        /// <summary>
        /// Retrieves the currently selected HatchStyle.
        /// </summary>
        [ Browsable(false),
          Description( "Retrieves the currently selected HatchStyle." ),
          DefaultValue( typeof( HatchStyle ), "BackwardDiagonal" ) ]
        public HatchStyle SelectedHatchStyle
        {
            get
            {
                // With nothing selected, BackwardDiagonal is reported, which matches the
                // DefaultValue attribute above.
                if(this.SelectedItem == null)
                { return HatchStyle.BackwardDiagonal; }
                
                return (HatchStyle)this.SelectedItem;
            }
            set
            {
                // The check skips assigning an equal value, so no selection-change event is raised
                // for it.
                if(this.SelectedItem == null || 
                   (HatchStyle)this.SelectedItem != value)
                { this.SelectedItem = value; }
            }
        }

        /// <summary>
        /// See base class for a description.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new ObjectCollection Items
        {
            get 
            {
                return base.Items;
            }
        }

        #endregion // Properties
        
        #region Overrides

        /// <summary>
        /// See base class for a description.
        /// </summary>
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            // An index of -1 is passed when there is no item to paint, as with an empty list.
            if (e.Index > -1)
            {
                HatchBrush brush = null;

                // The selected entry keeps its pattern but gets a LightSteelBlue background so it
                // can be told apart.
                if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
                {
                    brush =
                        new HatchBrush(
                            (HatchStyle)this.Items[e.Index],
                            Color.Black, Color.LightSteelBlue);
                }
                else
                {
                    brush =
                        new HatchBrush(
                            (HatchStyle)this.Items[e.Index],
                            Color.Black, Color.White);
                }

                if (brush != null)
                {
                    // The brush is disposed right after filling, so no GDI brush is left per repaint.
                    e.Graphics.FillRectangle(brush, e.Bounds);
                    brush.Dispose();
                }
            }

            base.OnDrawItem(e);
        }

        #endregion // Overrides
    }
}
