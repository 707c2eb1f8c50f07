// Stand-in for the Infragistics.Win enumerations: the members the program sets.
namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }
    public enum Alpha { Default, Opaque, UseAlphaLevel }
    public enum DropDownStyle { Default, DropDown, DropDownList }
    public enum EmbeddableElementDisplayStyle { Default, Office2007 }
    public enum GradientAlignment { Default, Element, Form }
    public enum GradientStyle { Default, None, Vertical, Horizontal, ForwardDiagonal, VerticalBump }
    public enum HAlign { Default, Left, Center, Right }
    public enum VAlign { Default, Top, Middle, Bottom }
    public enum HeaderStyle { Default, Standard }
    public enum ScaleImage { Default, Never, OnlyWhenNeeded, Always }
    public enum TextFlowDirection { Horizontal }
    public enum TextTrimming { Default, EllipsisCharacter }
    public enum ToolTipDisplayStyle { Default, Office2007, WindowsVista }
    public enum ToolTipImage { Default, Custom }
    public enum UIElementBorderStyle { Default, None, Solid, Etched, Rounded1, Rounded4 }
    public enum UIElementButtonStyle { Default, Flat, Button, FlatBorderless, WindowsXPCommandButton, Office2003ToolbarButton, Office2007Button, Office2007RibbonButton, WindowsVistaButton, WindowsVista, Office2013 }
    public enum ValueListSortStyle { None, Ascending, Descending }
}
