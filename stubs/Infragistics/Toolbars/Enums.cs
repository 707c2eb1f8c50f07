// Stand-in for the Infragistics.Win.UltraWinToolbars enumerations: the members the program uses.
namespace Infragistics.Win.UltraWinToolbars
{
    public enum DockedPosition { Top, Bottom, Left, Right, Floating }
    public enum DropDownArrowStyle { Default, None, Standard, Segmented, SegmentedStateButton }
    public enum MdiWindowListCommandDisplayStyle { Default, Hide }
    public enum PopupStyle { Menu }
    public enum RuntimeCustomizationOptions { None = 0, AllowImageEditing = 1 }
    public enum StateButtonMenuDisplayStyle { DisplayCheckmark, DisplayToolImage }
    public enum ToolDisplayStyle { Default, ImageOnlyOnToolbars, TextOnlyAlways, ImageAndText }
    public enum ToolbarStyle { Default, OfficeXP, Office2007 }
    public enum ToolbarEventIds { ToolClick, ToolValueChanged, AfterToolCloseup, BeforeToolCloseup, ToolVisibleChanged, AfterCategoryCollapsedChanged, ToolbarModified }
    public enum ToolbarChangeType { Created, PositionChanged, ShowDropShadowsChanged, ToolCreated, ToolDeleted, ToolVisibleInstanceChanged, ToolVisibleInstanceReset, ToolbarChanged, ToolbarDocked, ToolbarDockedStandalone, ToolbarFloating, VisibilityChanged }
}
