// Stand-in for the Infragistics.Win.UltraWinToolbars event arguments and handlers the program subscribes to.
using System;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinToolbars
{
    public class ToolEventArgs : EventArgs
    {
        public ToolEventArgs(ToolBase tool) { Tool = tool; }
        public ToolBase Tool { get; }
    }

    public delegate void ToolEventHandler(object sender, ToolEventArgs e);

    public class ToolClickEventArgs : ToolEventArgs
    {
        public ToolClickEventArgs(ToolBase tool, ListToolItem listToolItem) : base(tool) { ListToolItem = listToolItem; }

        /// <summary>The clicked entry when the tool is a list tool, else null.</summary>
        public ListToolItem ListToolItem { get; }
    }

    public delegate void ToolClickEventHandler(object sender, ToolClickEventArgs e);

    public class BeforeToolbarListDropdownEventArgs : CancelEventArgs
    {
        public bool ShowToolbarMenuItems { get; set; } = true;
        public bool ShowLockToolbarsMenuItem { get; set; } = true;
    }

    public delegate void BeforeToolbarListDropdownEventHandler(object sender, BeforeToolbarListDropdownEventArgs e);

    public class ToolbarModifiedEventArgs : EventArgs
    {
        public ToolbarModifiedEventArgs(UltraToolbar toolbar, ToolbarChangeType changeType) { Toolbar = toolbar; ToolbarChangeType = changeType; }
        public UltraToolbar Toolbar { get; }
        public ToolbarChangeType ToolbarChangeType { get; }
    }

    public delegate void ToolbarModifiedEventHandler(object sender, ToolbarModifiedEventArgs e);
}
