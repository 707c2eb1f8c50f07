using CyG = Torvolio.CyGUI;
using System.Windows.Forms; 
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;  
using CodeDOM     = System.CodeDom; 

namespace Torvolio.CyGUI.Base
{
    /// <summary>
    /// Enumeration to indicate the mouse button the client uses to select an item.
    /// </summary>
    public enum MouseButtonType
    {
        /// <summary>Occurs at any mouse button</summary>
        Any,
        /// <summary>Occurs at left mouse-button</summary>
        Left,
        /// <summary>Occurs at middle mouse-button</summary>
        Middle,
        /// <summary>Occurs at right mouse-button</summary>
        Right
    }

    /// <summary>
    /// Drawing state of an item, each with its own colors in ListItemColorType.
    /// </summary>
    public enum ListBarItemState
    {
        Normal,
        Focus,
        Selected
    }

    /// <summary>
    /// Divider is a separator entry rather than a clickable item.
    /// </summary>
    public enum ListBarItemStyle
    {
        Text,
        Picture,
        TextAndPicture,
        Divider
    }

    /// <summary>
    /// Where the text sits relative to the picture when the style is TextAndPicture.
    /// </summary>
    public enum ListBarItemTextAlign
    {
        Bottom,
        Right,
        Top,
        Left
    }

    public enum ListBarStyle
    {
        Vertical,
        Horizontal
    }

    /// <summary>
    /// One color slot for each item state. Normal, Focus and Selected each have their own
    /// background, border and text entry, and Divider has one.
    /// </summary>
    public enum ListItemColorType
    {
        Background,
        Border,
        Text,
        FocusBackground,
        FocusBorder,
        SelectedBackground,
        SelectedBorder,
        Divider,
        SelectedText,
        FocusText
    }

    /// <summary>
    /// The event-args types named in these delegates define what each handler receives.
    /// </summary>
    public delegate void ImageChangedEventHandler(object sender, ImageChangedEventArgs e);
    public delegate void ItemBorderStyleChangedEventHandler(object sender, ItemBorderStyleChangedEventArgs e);
    public delegate void ItemColorChangedEventHandler(object sender, ItemColorChangedEventArgs e);
}
