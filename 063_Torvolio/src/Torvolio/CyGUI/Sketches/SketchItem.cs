/*
 * A sketch entry that ties either a drawing primitive or a plain text label to an optional Windows
 * Forms control, a combo-box entry index and a tag. Element items come from
 * SketchDynamic.AddPrimitive; label items carry a position, text and font that SketchDynamic.Draw
 * paints directly, storing the measured size back. The copy constructor clones the element,
 * position, size and font but keeps the same control, so copied views stay independent yet drive
 * the same controls.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using Torvolio.CyMath;
namespace Torvolio.CyGUI.Sketches
{
    public class SketchItem
    {
        /// <summary>
        /// Raised by FireClickedEvent with null event args when SketchDynamic reports a click on
        /// this item.
        /// </summary>
        public event EventHandler ItemClicked;

        private readonly SketchPrimitive sketchElement;
        private readonly Control itemControl;
        /// <summary>
        /// -1 means the item is not tied to a combo entry.
        /// </summary>
        private int listIndex                      = -1;
        private object itemTag;
        /// <summary>
        /// For label items these are pixel values; SketchDynamic.Draw overwrites the size with the
        /// measured text size.
        /// </summary>
        private Vector2 itemPosition = new Vector2();
        private Vector2 itemSize = new Vector2();
        private string itemText;
        private Color itemColor = Color.Transparent;
        /// <summary>
        /// Default font; the control and copy constructors dispose it before replacing it.
        /// </summary>
        private Font itemFont     = new Font(Torvolio.CyGUI.ResourceHelper.GetString("strSketchItemFontDefault"),10,FontStyle.Bold);
        
        /// <summary>
        /// Label constructors chain here, so each starts by sharing the control's font; overloads
        /// that assign another font replace the shared reference without disposing it.
        /// </summary>
        public SketchItem(Control control, Vector2 position, string text)
        {
            itemControl = control;
            itemPosition = position;
            itemText = text;
            // Shares the control's font object; setting Font later leaves the control's own font
            // undisposed.
            itemFont.Dispose();
            itemFont = control.Font;
        }
        public SketchItem(Control control, Vector2 position, string text, float fontSize) : this(control, position, text)
        {
            itemFont = new Font(control.Font.Name, fontSize);
        }
        public SketchItem(Control control, Vector2 position, string text, Font font) : this(control, position, text)
        {
            itemFont = font;
        }
        public SketchItem(Control control, Vector2 position, string text, Font font, Color clr) : this(control, position, text, font)
        {
            itemColor = clr;
        }
        public SketchItem(Control control, Vector2 position, string text, Vector2 size, Color clr) : this(control, position, text)
        {
            itemSize = size;
			itemColor = clr;
		}
        public SketchItem(SketchPrimitive element, Control control) : this(element, control, -1, null) {}
        /// <summary>
        /// Keeps the default bold font and leaves position, size and text at their defaults.
        /// </summary>
        public SketchItem (SketchPrimitive element, Control control, int controlListIndex, object tag)
        {
            sketchElement = element;
            itemControl = control;
            listIndex = controlListIndex;
            itemTag = tag;
        }
        /// <summary>
        /// The element is cloned only when present; the default font from the field initializer is
        /// disposed before the source font is cloned.
        /// </summary>
        public SketchItem(SketchItem sourceItem)
        {
            if (sourceItem.sketchElement != null)
                sketchElement = (SketchPrimitive)sourceItem.Element.Clone();
            itemControl = sourceItem.Control;
            listIndex = sourceItem.ControlListIndex;
            itemTag = sourceItem.itemTag;
            itemPosition = (Vector2)sourceItem.Position.Clone();
            itemSize = (Vector2)sourceItem.Size.Clone();
            itemText = sourceItem.Text;
            itemFont.Dispose();
            itemFont = (Font)sourceItem.Font.Clone();
            itemColor = sourceItem.Color;
		}
		#region Events
		protected internal void FireClickedEvent()
        {
            if (this.ItemClicked != null)
                ItemClicked(this, null);
        }
        #endregion
        #region Properties
        public Control Control { get { return itemControl; } }
        /// <summary>
        /// Null for label items, which SketchDynamic draws as text instead.
        /// </summary>
        public SketchPrimitive Element { get { return sketchElement; } }

        public Vector2 Position 
        { 
            get 
            { 
                return itemPosition;
            } 
            set
            {
                itemPosition = value;
            }
        }

        public Vector2 Size 
        { 
            get 
            { 
                return itemSize; 
            } 
            set 
            { 
                itemSize = value; 
            } 
        }

        public Font Font 
        { 
            set 
            { 
                // The old font is disposed when a new one is set, unless it is the font shared
                // with the control.
                if (itemFont != null && (itemControl == null || itemFont != itemControl.Font)) 
                    itemFont.Dispose(); 
                itemFont = value; 
            }
            get 
            { 
                return itemFont; 
            } 
        }

        public Color Color 
        { 
            get 
            { 
                return itemColor; 
            } 

            set
            {
                itemColor = value;
            }
        }

        public string Text
        {
            get
            {
                return itemText;
            }
            set
            {
                // Only a value differing from the current text is taken.
                if (value != itemText)
                    itemText = value;
            }
        }

        public int ControlListIndex
        {
            get
            {
                return listIndex;
            }
            set
            {
                listIndex = value;
            }
        }

        /// <summary>
        /// Meaningful only for ComboBox controls: other controls read -1 and ignore writes. Setting
        /// it changes the combo's selected entry, e.g. a click on an item with list index 2 makes
        /// the combo show entry 2.
        /// </summary>
        public int ControlSelectedIndex
        {
            get
            {
                if (itemControl is ComboBox)
                    return (itemControl as ComboBox).SelectedIndex;
                return -1;

            }
            set
            {
                if (itemControl is ComboBox)
                    (itemControl as ComboBox).SelectedIndex = value;
            }
        }

        public object Tag
        {
            get
            {
                return itemTag;
            }
            set
            {
                itemTag = value;
            }
        }
        #endregion
    }
}
