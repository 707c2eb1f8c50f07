// Stand-in for Infragistics.Win.UltraWinTabbedMdi: shows the MDI children of a form as tabs (a WinForms TabControl strip
// above the MDI client area); choosing a tab activates the child, children are maximized while it is enabled.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTabbedMdi
{
    public class TabGroupSettings
    {
        public int MaxTabWidth { get; set; }
    }

    public class TabSettings
    {
        public Appearance TabAppearance { get; set; } = new Appearance();
    }

    public class UltraTabbedMdiManager : Component, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { Update(); }

        private Form mdiParent;
        private bool enabled = true;
        private TabControl strip;
        private bool syncing;

        public UltraTabbedMdiManager() { }
        public UltraTabbedMdiManager(IContainer container) { container?.Add(this); }

        public TabGroupSettings TabGroupSettings { get; } = new TabGroupSettings();
        public TabSettings TabSettings { get; } = new TabSettings();
        public UIElementBorderStyle SplitterBorderStyle { get; set; }
        public int SplitterWidth { get; set; }
        public bool UseAppStyling { get; set; }

        public Form MdiParent
        {
            get { return mdiParent; }
            set
            {
                if (mdiParent == value) return;
                if (mdiParent != null) mdiParent.MdiChildActivate -= OnChildActivate;
                mdiParent = value;
                if (mdiParent != null) mdiParent.MdiChildActivate += OnChildActivate;
                Update();
            }
        }

        public bool Enabled
        {
            get { return enabled; }
            set { if (enabled != value) { enabled = value; Update(); } }
        }

        private void OnChildActivate(object sender, EventArgs e) { Update(); }

        private void Update()
        {
            if (mdiParent == null || mdiParent.IsDisposed || syncing) return;
            if (!enabled)
            {
                if (strip != null) strip.Visible = false;
                return;
            }
            if (strip == null)
            {
                strip = new TabControl { Dock = DockStyle.Top, Height = 22 };
                strip.SelectedIndexChanged += (s, e) =>
                {
                    if (!syncing && strip.SelectedTab?.Tag is Form child && !child.IsDisposed) child.Activate();
                };
                mdiParent.Controls.Add(strip);
            }
            syncing = true;
            try
            {
                // the tabs of children that are closed or hidden go (disposed, with their windows); the others stay
                Form[] children = mdiParent.MdiChildren;
                foreach (TabPage gone in strip.TabPages.Cast<TabPage>().Where(p => !(p.Tag is Form f) || !f.Visible || Array.IndexOf(children, f) < 0).ToList()) gone.Dispose();
                foreach (Form child in children)
                {
                    if (!child.Visible) continue;
                    // a tab shows the child's title as it changes
                    child.TextChanged -= OnChildActivate;
                    child.TextChanged += OnChildActivate;
                    string caption = TabCaption(child.Text);
                    TabPage page = strip.TabPages.Cast<TabPage>().FirstOrDefault(p => p.Tag == child);
                    if (page == null) strip.TabPages.Add(page = new TabPage(caption) { Tag = child });
                    else if (page.Text != caption) page.Text = caption;
                    if (!ReferenceEquals(child, mdiParent.ActiveMdiChild)) continue;
                    strip.SelectedTab = page;
                    // Mono activates a child whose window is maximized: only the active child is, the others are maximized by Mono when activated
                    if (child.WindowState != FormWindowState.Maximized) child.WindowState = FormWindowState.Maximized;
                }
                strip.Visible = strip.TabPages.Count > 0;
            }
            finally { syncing = false; }
        }

        /// <summary>
        /// The caption shown on a tab: cut to TabGroupSettings.MaxTabWidth (when set), ending in "..." when the tab
        /// appearance's TextTrimming is EllipsisCharacter.
        /// </summary>
        private string TabCaption(string text)
        {
            text = text ?? "";
            int max = TabGroupSettings.MaxTabWidth;
            if (max <= 0 || strip == null) return text;
            const int padding = 12;
            Font font = strip.Font;
            if (TextRenderer.MeasureText(text, font).Width + padding <= max) return text;
            string tail = TabSettings.TabAppearance.TextTrimming == TextTrimming.EllipsisCharacter ? "\u2026" : "";
            int length = text.Length;
            while (length > 0 && TextRenderer.MeasureText(text.Substring(0, length) + tail, font).Width + padding > max) length--;
            return text.Substring(0, length) + tail;
        }
    }
}
