// Stand-in for the Infragistics ribbon (tabs, groups, quick access toolbar): shown as a WinForms ToolStrip with one drop-down per tab.
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinToolbars
{
    public class RibbonGroup : KeyedSubObjectBase
    {
        private readonly ToolsCollection tools;
        private bool visible = true;
        private string caption = "";

        public RibbonGroup(string key) { Key = key; tools = new ToolsCollection(this); }
        public RibbonGroup(string key, string caption) : this(key) { this.caption = caption ?? ""; }

        public ToolsCollection Tools { get { return tools; } }
        public string Caption { get { return caption; } set { caption = value ?? ""; Tab?.Changed(); } }
        public bool Visible { get { return visible; } set { visible = value; Tab?.Changed(); } }
        public RibbonTab Tab { get; internal set; }

        internal void Attach(UltraToolbarsManager manager, RibbonTab tab) { Tab = tab; tools.SetManager(manager); }
    }

    public class RibbonGroupCollection : KeyedList<RibbonGroup>
    {
        private readonly RibbonTab tab;

        internal RibbonGroupCollection(RibbonTab tab) { this.tab = tab; }

        public RibbonGroup Add(string key) { var group = new RibbonGroup(key); Add(group); return group; }
        public RibbonGroup Add(string key, string caption) { var group = new RibbonGroup(key, caption); Add(group); return group; }

        protected override void OnAdded(RibbonGroup item) { item.Attach(tab.Manager, tab); }
        protected override void OnChanged() { tab.Changed(); }
    }

    public class RibbonTab : KeyedSubObjectBase
    {
        private string caption = "";
        private bool visible = true;

        public RibbonTab(string key) { Key = key; Groups = new RibbonGroupCollection(this); }
        public RibbonTab(string key, string caption) : this(key) { this.caption = caption ?? ""; }

        public RibbonGroupCollection Groups { get; }
        public string Caption { get { return caption; } set { caption = value ?? ""; Changed(); } }
        public bool Visible { get { return visible; } set { visible = value; Changed(); } }
        internal UltraToolbarsManager Manager { get; private set; }

        internal void Attach(UltraToolbarsManager manager)
        {
            Manager = manager;
            foreach (RibbonGroup group in Groups) group.Attach(manager, this);
        }

        internal void Changed() { if (Manager != null) Manager.OnToolbarsChanged(); }
    }

    public class RibbonTabCollection : KeyedList<RibbonTab>
    {
        private readonly Ribbon ribbon;

        internal RibbonTabCollection(Ribbon ribbon) { this.ribbon = ribbon; }

        public RibbonTab Add(string key) { var tab = new RibbonTab(key); Add(tab); return tab; }
        public RibbonTab Add(string key, string caption) { var tab = new RibbonTab(key, caption); Add(tab); return tab; }

        protected override void OnAdded(RibbonTab item) { item.Attach(ribbon.Manager); }
        protected override void OnChanged() { ribbon.Manager.OnToolbarsChanged(); }
    }

    public class QuickAccessToolbar
    {
        internal QuickAccessToolbar(UltraToolbarsManager manager) { Tools = new ToolsCollection(this, manager); }

        public ToolsCollection Tools { get; }
        /// <summary>
        /// This is ignored by this stub, since BuildStrip adds the quick access tools whatever it
        /// says, while Infragistics hides the quick access toolbar when it is false.
        /// </summary>
        public bool Visible { get; set; } = true;
    }

    public class Ribbon
    {
        private bool visible;
        private RibbonTab selectedTab;

        internal Ribbon(UltraToolbarsManager manager)
        {
            Manager = manager;
            Tabs = new RibbonTabCollection(this);
            QuickAccessToolbar = new QuickAccessToolbar(manager);
        }

        internal UltraToolbarsManager Manager { get; }
        public RibbonTabCollection Tabs { get; }
        public QuickAccessToolbar QuickAccessToolbar { get; }
        public Image ApplicationMenuButtonImage { get; set; }
        public string Caption { get; set; }
        public bool Visible { get { return visible; } set { if (visible != value) { visible = value; Manager.OnToolbarsChanged(); } } }

        public RibbonTab SelectedTab
        {
            get { return selectedTab ?? (Tabs.Count > 0 ? Tabs[0] : null); }
            set { selectedTab = value; }
        }

        /// <summary>Makes the strip that shows the ribbon: quick access tools, then a drop-down per tab listing its groups' tools.</summary>
        internal ToolStrip BuildStrip()
        {
            // Unlike the Infragistics ribbon, which draws tabs above groups of buttons, this stub
            // shows each visible tab as a menu whose drop-down lists its groups' tools.
            var strip = new MenuStrip { Tag = this };
            foreach (ToolBase tool in QuickAccessToolbar.Tools) strip.Items.Add(tool.CreateItem(false));
            foreach (RibbonTab tab in Tabs)
            {
                if (!tab.Visible) continue;
                RibbonTab current = tab;
                var tabItem = new ToolStripMenuItem(string.IsNullOrEmpty(tab.Caption) ? tab.Key : tab.Caption);
                FillTab(tabItem, current);
                tabItem.DropDownOpening += (s, e) => { selectedTab = current; FillTab(tabItem, current); };
                strip.Items.Add(tabItem);
            }
            return strip;
        }

        private static void FillTab(ToolStripMenuItem tabItem, RibbonTab tab)
        {
            tabItem.DropDownItems.Clear();
            foreach (RibbonGroup group in tab.Groups)
            {
                if (!group.Visible) continue;
                // Group captions are not shown here, only separators between visible groups,
                // whereas Infragistics labels each ribbon group with its caption.
                if (tabItem.DropDownItems.Count > 0) tabItem.DropDownItems.Add(new ToolStripSeparator());
                foreach (ToolBase tool in group.Tools)
                    foreach (ToolStripItem item in tool.CreateMenuItems()) tabItem.DropDownItems.Add(item);
            }
        }
    }
}
