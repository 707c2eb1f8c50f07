// Stand-in for Infragistics.Win.UltraWinTabControl: a tab control whose pages are panels (UltraTabPageControl); a WinForms
// TabControl strip shows the tab captions and the selected tab's page fills the rest.
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTabControl
{
    public enum UltraTabControlStyle { Default, Office2003 }
    public enum ViewStyle { Default, Office2007, VisualStudio2005 }

    public class UltraTab : KeyedSubObjectBase
    {
        private string text = "";
        private bool visible = true;
        private bool enabled = true;
        private UltraTabPageControl tabPage;
        internal UltraTabControlBase control;

        public UltraTab() { }
        public UltraTab(string key, string text) { Key = key; this.text = text ?? ""; }

        public string Text { get { return text; } set { text = value ?? ""; control?.RefreshTabs(); } }
        public bool Visible { get { return visible; } set { visible = value; control?.RefreshTabs(); } }
        public bool Enabled { get { return enabled; } set { enabled = value; control?.RefreshTabs(); } }
        public string ToolTipText { get; set; }
        /// <summary>
        /// The tab's Appearance is only stored and never drawn, unlike the Infragistics tab.
        /// </summary>
        public Appearance Appearance { get; set; } = new Appearance();
        public int Index { get { return control == null ? -1 : control.Tabs.IndexOf(this); } }
        public bool Selected { get { return control != null && ReferenceEquals(control.SelectedTab, this); } }
        public UltraTabControlBase TabControl { get { return control; } }

        public UltraTabPageControl TabPage
        {
            get { return tabPage; }
            set { tabPage = value; if (value != null) value.Tab = this; control?.RefreshTabs(); }
        }
    }

    public class UltraTabsCollection : KeyedList<UltraTab>
    {
        private readonly UltraTabControlBase owner;

        internal UltraTabsCollection(UltraTabControlBase owner) { this.owner = owner; }

        public UltraTab Add(string key, string text)
        {
            var tab = new UltraTab(key, text);
            var page = new UltraTabPageControl();
            tab.TabPage = page;
            owner.Controls.Add(page);
            Add(tab);
            return tab;
        }

        public UltraTab Add(string key) { return Add(key, key); }

        protected override void OnAdded(UltraTab item) { item.control = owner; if (item.TabPage != null && item.TabPage.Parent == null) owner.Controls.Add(item.TabPage); }
        protected override void OnRemoved(UltraTab item) { item.control = null; }
        protected override void OnChanged() { owner.RefreshTabs(); }
    }

    public class SelectedTabChangedEventArgs : EventArgs
    {
        public SelectedTabChangedEventArgs(UltraTab tab) { Tab = tab; }
        public UltraTab Tab { get; }
    }

    public delegate void SelectedTabChangedEventHandler(object sender, SelectedTabChangedEventArgs e);

    /// <summary>Space between the tab control's edge and its pages.</summary>
    public class Margins
    {
        private readonly Action changed;
        private int left, top, right, bottom;

        internal Margins(Action changed) { this.changed = changed; }

        public int Left { get { return left; } set { left = value; changed(); } }
        public int Top { get { return top; } set { top = value; changed(); } }
        public int Right { get { return right; } set { right = value; changed(); } }
        public int Bottom { get { return bottom; } set { bottom = value; changed(); } }
    }

    public abstract class UltraTabControlBase : Control, ISupportInitialize
    {
        private readonly TabControl header = new TabControl { Dock = DockStyle.Top, Height = 22 };
        private UltraTab selectedTab;
        private UltraTabSharedControlsPage sharedPage;
        private int initCount;
        private bool refreshing;

        protected UltraTabControlBase()
        {
            Tabs = new UltraTabsCollection(this);
            TabPageMargins = new Margins(() => Padding = new Padding(TabPageMargins.Left, TabPageMargins.Top, TabPageMargins.Right, TabPageMargins.Bottom));
            header.SelectedIndexChanged += (s, e) => { if (!refreshing && header.SelectedTab?.Tag is UltraTab tab) SelectedTab = tab; };
            Controls.Add(header);
        }

        public event SelectedTabChangedEventHandler SelectedTabChanged;

        public UltraTabsCollection Tabs { get; }
        public Margins TabPageMargins { get; }
        /// <summary>
        /// Appearance, ViewStyle, Style and UseAppStyling are only stored; the strip stays a plain
        /// WinForms TabControl whatever they hold, where Infragistics draws its tabs by them.
        /// </summary>
        public Appearance Appearance { get; set; } = new Appearance();
        public ViewStyle ViewStyle { get; set; }
        public UltraTabControlStyle Style { get; set; }
        public bool UseAppStyling { get; set; }

        public UltraTabSharedControlsPage SharedControlsPage
        {
            get { return sharedPage; }
            set { sharedPage = value; RefreshTabs(); }
        }

        public UltraTab ActiveTab { get { return SelectedTab; } set { SelectedTab = value; } }

        public UltraTab SelectedTab
        {
            get { return selectedTab != null && Tabs.Contains(selectedTab) ? selectedTab : FirstVisible(); }
            set
            {
                UltraTab previous = SelectedTab;
                if (ReferenceEquals(previous, value)) return;
                selectedTab = value;
                RefreshTabs();
                SelectedTabChanged?.Invoke(this, new SelectedTabChangedEventArgs(value));
            }
        }

        public int SelectedIndex
        {
            get { UltraTab tab = SelectedTab; return tab == null ? -1 : Tabs.IndexOf(tab); }
            set { SelectedTab = value >= 0 && value < Tabs.Count ? Tabs[value] : null; }
        }

        private UltraTab FirstVisible()
        {
            foreach (UltraTab tab in Tabs) if (tab.Visible) return tab;
            return null;
        }

        /// <summary>Lays out the tab strip and the pages once shown: a designer's ResumeLayout(false) leaves them at
        /// their default place and size.</summary>
        protected override void OnCreateControl() { base.OnCreateControl(); PerformLayout(); }

        public void BeginInit() { initCount++; }
        public void EndInit() { if (initCount > 0) initCount--; RefreshTabs(); }

        /// <summary>Shows the captions of the visible tabs and only the selected tab's page.</summary>
        internal void RefreshTabs()
        {
            if (initCount > 0 || refreshing) return;
            refreshing = true;
            SuspendLayout();
            try
            {
                UltraTab selected = SelectedTab;
                while (header.TabPages.Count > 0) header.TabPages[0].Dispose();
                foreach (UltraTab tab in Tabs)
                {
                    if (!tab.Visible) continue;
                    var page = new TabPage(tab.Text) { Tag = tab, ToolTipText = tab.ToolTipText ?? "" };
                    header.TabPages.Add(page);
                    if (ReferenceEquals(tab, selected)) header.SelectedTab = page;
                }
                foreach (UltraTab tab in Tabs)
                {
                    if (tab.TabPage == null) continue;
                    tab.TabPage.Dock = DockStyle.Fill;
                    tab.TabPage.Visible = ReferenceEquals(tab, selected);
                    tab.TabPage.Enabled = tab.Enabled;
                }
                // The shared page is kept hidden, so its controls show on no tab, whereas
                // Infragistics shows the shared page's controls on every tab.
                if (sharedPage != null) sharedPage.Visible = false;
                foreach (Control page in Controls)
                    if (page is UltraTabPageControl && !Tabs.Cast<UltraTab>().Any(tab => tab.TabPage == page)) page.Visible = false;
                header.SendToBack();
            }
            finally { ResumeLayout(true); refreshing = false; }
        }
    }

    public class UltraTabControl : UltraTabControlBase
    {
    }

    public class UltraTabPageControl : Panel
    {
        public UltraTab Tab { get; internal set; }
    }

    public class UltraTabSharedControlsPage : UltraTabPageControl
    {
    }
}
