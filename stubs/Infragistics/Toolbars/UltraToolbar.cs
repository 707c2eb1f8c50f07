// Stand-in for Infragistics.Win.UltraWinToolbars.UltraToolbar: a toolbar (or the main menu bar) shown as a WinForms ToolStrip/MenuStrip.
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// BuildStrip and the manager's layout read none of these settings, so AllowFloating,
    /// AllowHiding, AllowCustomize, ShowToolTips and ToolDisplayStyle change nothing shown in this
    /// stub, whereas Infragistics applies them to the toolbar.
    /// </summary>
    public class ToolbarSettings
    {
        public DefaultableBoolean AllowCustomize { get; set; }
        public DefaultableBoolean AllowDockBottom { get; set; }
        public DefaultableBoolean AllowDockLeft { get; set; }
        public DefaultableBoolean AllowDockRight { get; set; }
        public DefaultableBoolean AllowDockTop { get; set; }
        public DefaultableBoolean AllowFloating { get; set; }
        public DefaultableBoolean AllowHiding { get; set; }
        public DefaultableBoolean ShowToolTips { get; set; }
        public ToolDisplayStyle ToolDisplayStyle { get; set; }
        public Appearance Appearance { get; set; }
    }

    public class UltraToolbar : KeyedSubObjectBase
    {
        private readonly ToolsCollection tools;
        private UltraToolbarsManager manager;
        private bool visible = true;
        private DockedPosition dockedPosition = DockedPosition.Top;
        private string text = "";
        internal ToolStrip strip;

        public UltraToolbar(string key)
        {
            Key = key;
            tools = new ToolsCollection(this);
        }

        public ToolsCollection Tools { get { return tools; } }
        public ToolsCollection NonInheritedTools { get { return tools; } }
        public ToolbarSettings Settings { get; } = new ToolbarSettings();
        public UltraToolbarsManager ToolbarsManager { get { return manager; } }

        public string Text { get { return text; } set { text = value ?? ""; if (strip != null) strip.Text = text; } }
        public bool Visible { get { return visible; } set { if (visible != value) { visible = value; Changed(ToolbarChangeType.VisibilityChanged); } } }
        public DockedPosition DockedPosition { get { return dockedPosition; } set { if (dockedPosition != value) { dockedPosition = value; Changed(ToolbarChangeType.ToolbarDocked); } } }
        public int DockedRow { get; set; }
        public int DockedColumn { get; set; }
        /// <summary>
        /// FloatingLocation and FloatingSize are only stored in this stub: the manager's layout
        /// puts a floating toolbar in the top dock area instead of the separate floating window
        /// that Infragistics shows at this location and size.
        /// </summary>
        public Point FloatingLocation { get; set; }
        public Size FloatingSize { get; set; }
        public bool IsMainMenuBar { get; set; }
        public bool IsStockToolbar { get; set; }
        public bool ShowInToolbarList { get; set; } = true;
        public int Index { get { return manager == null ? -1 : manager.Toolbars.IndexOf(this); } }

        internal void Attach(UltraToolbarsManager newManager)
        {
            manager = newManager;
            tools.SetManager(newManager);
        }

        internal void Detach()
        {
            if (strip != null) { strip.Dispose(); strip = null; }
            manager = null;
        }

        private void Changed(ToolbarChangeType change)
        {
            if (manager == null) return;
            manager.OnToolbarsChanged();
            manager.OnToolbarModified(this, change);
        }

        /// <summary>Makes the strip that shows this toolbar.</summary>
        internal ToolStrip BuildStrip()
        {
            ToolStrip result = IsMainMenuBar ? new MenuStrip() : new ToolStrip();
            result.Text = Text;
            result.Tag = this;
            result.GripStyle = IsMainMenuBar || (manager != null && manager.LockToolbars) ? ToolStripGripStyle.Hidden : ToolStripGripStyle.Visible;
            if (manager != null && manager.ImageSizeSmall != Size.Empty) result.ImageScalingSize = manager.ImageSizeSmall;
            bool first = true;
            foreach (ToolBase tool in tools)
            {
                if (tool.InstanceProps.IsFirstInGroup && !first) result.Items.Add(new ToolStripSeparator());
                if (IsMainMenuBar) { foreach (ToolStripItem item in tool.CreateMenuItems()) result.Items.Add(item); }
                else result.Items.Add(tool.CreateItem(false));
                first = false;
            }
            strip = result;
            return result;
        }

        public override string ToString() { return Key; }
    }
}
