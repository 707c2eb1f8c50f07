// Stand-in for the Infragistics tool property holders: SharedProps (all instances of a tool) and InstanceProps (one placement).
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    public class AppearancesHolder
    {
        private readonly SharedProps owner;
        private Appearance appearance;
        private Appearance appearanceOnToolbar;

        internal AppearancesHolder(SharedProps owner) { this.owner = owner; }

        public Appearance Appearance
        {
            get { return appearance ?? (appearance = new Appearance()); }
            set { appearance = value; owner.Changed(); }
        }

        public Appearance AppearanceOnToolbar
        {
            get { return appearanceOnToolbar ?? (appearanceOnToolbar = new Appearance()); }
            set { appearanceOnToolbar = value; owner.Changed(); }
        }

        internal Appearance ForToolbar { get { return appearanceOnToolbar != null && appearanceOnToolbar.Image != null ? appearanceOnToolbar : appearance; } }
    }

    public class SharedProps
    {
        private readonly ToolBase owner;
        private string caption = "";
        private bool enabled = true;
        private bool visible = true;
        private ToolDisplayStyle displayStyle;
        private Shortcut shortcut = Shortcut.None;
        private string toolTipText;
        private int width;

        internal SharedProps(ToolBase owner)
        {
            this.owner = owner;
            AppearancesSmall = new AppearancesHolder(this);
            AppearancesLarge = new AppearancesHolder(this);
        }

        public string Caption { get { return caption; } set { caption = value ?? ""; Changed(); } }
        public string CustomizerCaption { get; set; }
        public string Category { get; set; }
        public string StatusText { get; set; }
        public bool Enabled { get { return enabled; } set { if (enabled != value) { enabled = value; Changed(); } } }
        public bool Visible { get { return visible; } set { if (visible != value) { visible = value; Changed(); } } }
        public ToolDisplayStyle DisplayStyle { get { return displayStyle; } set { displayStyle = value; Changed(); } }
        public Shortcut Shortcut { get { return shortcut; } set { shortcut = value; Changed(); } }
        public string ToolTipText { get { return toolTipText; } set { toolTipText = value; Changed(); } }
        public object Tag { get; set; }
        public int Width { get { return width; } set { width = value; Changed(); } }
        /// <summary>
        /// MinWidth and MaxWidth are only stored in this stub, and an item's width comes from Width
        /// alone, whereas Infragistics keeps a resizable tool's width between these limits.
        /// </summary>
        public int MinWidth { get; set; }
        public int MaxWidth { get; set; }
        public AppearancesHolder AppearancesSmall { get; }
        public AppearancesHolder AppearancesLarge { get; }

        internal void Changed() { owner.OnSharedPropsChanged(); }
    }

    public class InstanceProps
    {
        private readonly ToolBase owner;
        private DefaultableBoolean visible;
        private bool isFirstInGroup;
        private int width;

        internal InstanceProps(ToolBase owner) { this.owner = owner; }

        public DefaultableBoolean Visible { get { return visible; } set { visible = value; owner.OnInstancePropsChanged(); } }
        public bool IsFirstInGroup { get { return isFirstInGroup; } set { isFirstInGroup = value; owner.OnInstancePropsChanged(); } }
        public object Tag { get; set; }
        public int Width { get { return width; } set { width = value; owner.OnInstancePropsChanged(); } }
        /// <summary>
        /// This is only stored in this stub, and items take their text from the shared Caption,
        /// unlike Infragistics, where an instance caption overrides it for that one placement.
        /// </summary>
        public string Caption { get; set; }
    }
}
