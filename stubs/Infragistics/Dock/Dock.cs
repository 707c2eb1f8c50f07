// Stand-in for Infragistics.Win.UltraWinDock: dockable control panes laid out as WinForms panels docked at the edges of the
// host form (a WindowDockingArea per dock area, a DockableWindow per pane, a tab strip when panes share an area, a splitter
// to resize, and a thin UnpinnedTabArea of buttons for unpinned panes).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinDock
{
    public enum ChildPaneStyle { Default, TabGroup }
    public enum DockedLocation { Floating, DockedLeft, DockedRight, DockedTop, DockedBottom }

    public class PaneSettings
    {
        public Appearance Appearance { get; set; } = new Appearance();
        public DefaultableBoolean AllowClose { get; set; }
        public DefaultableBoolean AllowDockLeft { get; set; }
        public DefaultableBoolean AllowDockRight { get; set; }
        public DefaultableBoolean AllowDockTop { get; set; }
        public DefaultableBoolean AllowDockBottom { get; set; }
        public DefaultableBoolean AllowFloating { get; set; }
    }

    public class ControlPaneEventArgs : EventArgs
    {
        public ControlPaneEventArgs(DockableControlPane pane) { Pane = pane; }
        public DockableControlPane Pane { get; }
    }

    public delegate void ControlPaneEventHandler(object sender, ControlPaneEventArgs e);

    public abstract class DockablePaneBase : KeyedSubObjectBase
    {
        private string text = "";

        public string Text { get { return text; } set { text = value ?? ""; Manager?.Relayout(); } }
        public Size Size { get; set; }
        public PaneSettings Settings { get; } = new PaneSettings();
        public DockAreaPane DockAreaPane { get; internal set; }
        public Guid Id { get; protected set; } = Guid.NewGuid();
        internal virtual UltraDockManager Manager { get { return DockAreaPane?.Manager; } }
    }

    public class DockablePanesCollection : KeyedList<DockablePaneBase>
    {
        private readonly DockableGroupPane owner;

        internal DockablePanesCollection(DockableGroupPane owner) { this.owner = owner; }

        protected override void OnAdded(DockablePaneBase item) { item.DockAreaPane = owner as DockAreaPane ?? owner.DockAreaPane; }
        protected override void OnRemoved(DockablePaneBase item) { if (item is DockableControlPane pane) pane.Detach(); item.DockAreaPane = null; }
        protected override void OnChanged() { owner.Manager?.Relayout(); }
    }

    public class DockableControlPane : DockablePaneBase
    {
        private bool closed;
        private bool pinned = true;
        internal DockableWindow window;

        public DockableControlPane() { }
        /// <summary>
        /// Only the id is kept. The parent, index and floating arguments, which Infragistics uses
        /// to place a restored pane, are ignored here, so the pane sits wherever it is added to a
        /// Panes collection.
        /// </summary>
        public DockableControlPane(Guid id, Guid parentId, int index, Guid floatingParentId, int floatingIndex) { Id = id; }
        public DockableControlPane(string key, string text, Control control) { Key = key; Text = text; Control = control; }

        public Control Control { get; set; }
        public Size FlyoutSize { get; set; }
        public Rectangle OriginalControlBounds { get; set; }
        public bool Closed { get { return closed; } }

        public bool Pinned
        {
            get { return pinned; }
            set { if (pinned != value) { pinned = value; Manager?.Relayout(); } }
        }

        public bool IsSelectedTab { get { return DockAreaPane != null && ReferenceEquals(DockAreaPane.SelectedPane, this); } }

        /// <summary>Hides the pane; it stays in its dock area and Show brings it back.</summary>
        public void Close()
        {
            if (closed) return;
            closed = true;
            Manager?.Relayout();
        }

        public void Show()
        {
            if (!closed) return;
            closed = false;
            Manager?.Relayout();
        }

        /// <summary>Shows and pins the pane, brings it to the front of its area and focuses its control; false when the pane is in no dock manager.</summary>
        public bool Activate()
        {
            closed = false;
            pinned = true;
            if (DockAreaPane != null) DockAreaPane.SelectedPane = this;
            Manager?.Relayout();
            Control?.Focus();
            Manager?.OnPaneActivate(this);
            return Manager != null;
        }

        internal void Detach()
        {
            if (window != null && Control != null && ReferenceEquals(Control.Parent, window)) window.Controls.Remove(Control);
            window?.Dispose();
            window = null;
        }
    }

    /// <summary>A pane that holds other panes (tabbed or split).</summary>
    public class DockableGroupPane : DockablePaneBase
    {
        private DockableControlPane selectedPane;

        public DockableGroupPane() { Panes = new DockablePanesCollection(this); }

        public DockablePanesCollection Panes { get; }
        public ChildPaneStyle ChildPaneStyle { get; set; }
        public PaneSettings DefaultPaneSettings { get; } = new PaneSettings();

        public int SelectedTabIndex
        {
            get { return selectedPane == null ? 0 : Panes.IndexOf(selectedPane); }
            set { if (value >= 0 && value < Panes.Count) SelectedPane = Panes[value] as DockableControlPane; }
        }

        internal DockableControlPane SelectedPane
        {
            get
            {
                if (selectedPane != null && !selectedPane.Closed && Panes.Contains(selectedPane)) return selectedPane;
                foreach (DockablePaneBase pane in Panes)
                    if (pane is DockableControlPane control && !control.Closed && control.Pinned) return control;
                return null;
            }
            set { selectedPane = value; Manager?.Relayout(); }
        }
    }

    /// <summary>The group of panes docked at one edge of the host.</summary>
    public class DockAreaPane : DockableGroupPane
    {
        internal UltraDockManager manager;
        internal WindowDockingArea area;
        internal Splitter splitter;
        internal UnpinnedTabArea unpinned;

        public DockAreaPane(DockedLocation location) { DockedLocation = location; }
        public DockAreaPane(DockedLocation location, Guid id) : this(location) { Id = id; }

        public DockedLocation DockedLocation { get; set; }
        internal override UltraDockManager Manager { get { return manager; } }
    }

    public class DockAreasCollection : KeyedList<DockAreaPane>
    {
        private readonly UltraDockManager manager;

        internal DockAreasCollection(UltraDockManager manager) { this.manager = manager; }

        protected override void OnAdded(DockAreaPane item) { item.manager = manager; }
        protected override void OnRemoved(DockAreaPane item) { manager.RemoveArea(item); item.manager = null; }
        protected override void OnChanged() { manager.Relayout(); }
    }

    /// <summary>All control panes of the manager's dock areas, found by key.</summary>
    public class DockableControlPanesCollection : IEnumerable<DockableControlPane>
    {
        private readonly UltraDockManager manager;

        internal DockableControlPanesCollection(UltraDockManager manager) { this.manager = manager; }

        private List<DockableControlPane> All()
        {
            var list = new List<DockableControlPane>();
            foreach (DockAreaPane area in manager.DockAreas)
                foreach (DockablePaneBase pane in area.Panes)
                    if (pane is DockableControlPane control) list.Add(control);
            return list;
        }

        public int Count { get { return All().Count; } }
        public DockableControlPane this[int index] { get { return All()[index]; } }

        public DockableControlPane this[string key]
        {
            get
            {
                foreach (DockableControlPane pane in All()) if (string.Equals(pane.Key, key, StringComparison.OrdinalIgnoreCase)) return pane;
                throw new KeyNotFoundException("Key not found: " + key);
            }
        }

        public int IndexOf(string key)
        {
            List<DockableControlPane> list = All();
            for (int i = 0; i < list.Count; i++) if (string.Equals(list[i].Key, key, StringComparison.OrdinalIgnoreCase)) return i;
            return -1;
        }

        public bool Exists(string key) { return IndexOf(key) >= 0; }

        public IEnumerator<DockableControlPane> GetEnumerator() { return All().GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>The panel docked at an edge of the host that shows the panes of one dock area.</summary>
    public class WindowDockingArea : Panel
    {
        internal TabControl tabs;
        public UltraDockManager Owner { get; set; }
        public DockAreaPane DockAreaPane { get; internal set; }
    }

    /// <summary>The panel inside a docking area that holds the control of one pane.</summary>
    public class DockableWindow : Panel
    {
        public UltraDockManager Owner { get; set; }
        public DockableControlPane Pane { get; internal set; }
    }

    public class AutoHideControl : Panel
    {
        public UltraDockManager Owner { get; set; }
    }

    /// <summary>The thin strip at an edge that shows one button per unpinned pane; a click pins the pane again.</summary>
    public class UnpinnedTabArea : Panel
    {
        public UltraDockManager Owner { get; set; }
    }

    public class UltraDockManager : Component, ISupportInitialize
    {
        private Control host;
        private int initCount;
        private bool laying;

        public UltraDockManager() { DockAreas = new DockAreasCollection(this); ControlPanes = new DockableControlPanesCollection(this); }
        public UltraDockManager(IContainer container) : this() { container?.Add(this); }

        public event ControlPaneEventHandler PaneActivate;

        public DockAreasCollection DockAreas { get; }
        public DockableControlPanesCollection ControlPanes { get; }
        public ImageList ImageList { get; set; }
        /// <summary>
        /// Stored only. This stub draws no pane captions, so it shows no close or pin buttons, and
        /// the Allow settings of PaneSettings have no effect on what the user can do.
        /// </summary>
        public bool ShowCloseButton { get; set; } = true;
        public PaneSettings DefaultPaneSettings { get; } = new PaneSettings();
        public bool UseAppStyling { get; set; }

        public Control HostControl
        {
            get { return host; }
            set { host = value; Relayout(); }
        }

        public void BeginInit() { initCount++; }
        public void EndInit() { if (initCount > 0) initCount--; Relayout(); }

        internal void OnPaneActivate(DockableControlPane pane) { PaneActivate?.Invoke(this, new ControlPaneEventArgs(pane)); }

        internal void RemoveArea(DockAreaPane area)
        {
            foreach (DockablePaneBase pane in area.Panes) if (pane is DockableControlPane control) control.Detach();
            area.area?.Dispose(); area.area = null;
            area.splitter?.Dispose(); area.splitter = null;
            area.unpinned?.Dispose(); area.unpinned = null;
        }

        /// <summary>Lays out every dock area on the host: shown panes in the docking area, unpinned ones as buttons.</summary>
        internal void Relayout()
        {
            if (initCount > 0 || host == null || host.IsDisposed || laying) return;
            laying = true;
            host.SuspendLayout();
            try { foreach (DockAreaPane area in DockAreas) Layout(area); }
            finally { host.ResumeLayout(true); laying = false; }
        }

        private static DockStyle ToDock(DockedLocation location)
        {
            switch (location)
            {
                case DockedLocation.DockedLeft: return DockStyle.Left;
                case DockedLocation.DockedTop: return DockStyle.Top;
                case DockedLocation.DockedBottom: return DockStyle.Bottom;
                // Infragistics shows a Floating area in a floating window of its own. Here it is
                // docked at the right edge, the same as DockedRight.
                default: return DockStyle.Right;
            }
        }

        private void Layout(DockAreaPane area)
        {
            DockStyle dock = ToDock(area.DockedLocation);
            bool horizontal = dock == DockStyle.Left || dock == DockStyle.Right;
            if (area.area == null) CreateArea(area, dock, horizontal);

            var shown = new List<DockableControlPane>();
            var unpinned = new List<DockableControlPane>();
            foreach (DockablePaneBase paneBase in area.Panes)
            {
                if (!(paneBase is DockableControlPane pane)) continue;
                EnsureWindow(area, pane);
                if (pane.Closed) continue;
                if (pane.Pinned) shown.Add(pane); else unpinned.Add(pane);
            }
            DockableControlPane selected = area.SelectedPane;
            // Both values this enum offers show one pane at a time under a tab strip. Infragistics
            // also has split styles that show the panes of an area side by side, which this stub
            // does not lay out.
            bool tabbed = area.ChildPaneStyle == ChildPaneStyle.TabGroup || area.ChildPaneStyle == ChildPaneStyle.Default;
            foreach (DockablePaneBase paneBase in area.Panes)
                if (paneBase is DockableControlPane pane && pane.window != null)
                    pane.window.Visible = shown.Contains(pane) && (!tabbed || ReferenceEquals(pane, selected) || shown.Count == 1);

            ShowTabs(area, shown, selected);
            area.area.Visible = shown.Count > 0;
            area.splitter.Visible = shown.Count > 0;
            ShowUnpinned(area, unpinned, dock, horizontal);
        }

        private void CreateArea(DockAreaPane area, DockStyle dock, bool horizontal)
        {
            foreach (DockablePaneBase pane in area.Panes)
                if (pane is DockableControlPane control && control.Control?.Parent is DockableWindow window && window.Parent is WindowDockingArea designed && designed.Owner == this)
                {
                    // The form's designer already laid this area out: use its panel, add the tab strip and a splitter.
                    designed.DockAreaPane = area;
                    designed.tabs = new TabControl { Dock = DockStyle.Top, Height = 22, Visible = false };
                    HookTabs(designed, area);
                    designed.Controls.Add(designed.tabs);
                    area.area = designed;
                    area.splitter = new Splitter { Dock = designed.Dock };
                    host.Controls.Add(area.splitter);
                    host.Controls.SetChildIndex(area.splitter, host.Controls.GetChildIndex(designed));
                    return;
                }
            var docking = new WindowDockingArea { Owner = this, DockAreaPane = area, Dock = dock };
            Size size = area.Size;
            foreach (DockablePaneBase pane in area.Panes)
                if (size.IsEmpty || (horizontal ? size.Width : size.Height) <= 0) size = pane.Size;
            if (horizontal) docking.Width = size.Width > 0 ? size.Width : 200; else docking.Height = size.Height > 0 ? size.Height : 150;
            docking.tabs = new TabControl { Dock = DockStyle.Top, Height = 22 };
            HookTabs(docking, area);
            docking.Controls.Add(docking.tabs);
            var splitter = new Splitter { Dock = dock };
            host.Controls.Add(splitter);
            host.Controls.Add(docking);
            // Docked controls added last are laid out first: keep the docking areas outside the MDI client.
            splitter.SendToBack();
            docking.SendToBack();
            area.area = docking;
            area.splitter = splitter;
        }

        private void HookTabs(WindowDockingArea docking, DockAreaPane area)
        {
            docking.tabs.SelectedIndexChanged += (s, e) =>
            {
                if (docking.tabs.SelectedTab?.Tag is DockableControlPane pane && !ReferenceEquals(area.SelectedPane, pane))
                {
                    area.SelectedPane = pane;
                    OnPaneActivate(pane);
                }
            };
        }

        private void EnsureWindow(DockAreaPane area, DockableControlPane pane)
        {
            if (pane.window != null && !pane.window.IsDisposed) return;
            if (pane.Control?.Parent is DockableWindow designed && designed.Owner == this)
            {
                // A window the form's designer already made for this control: use it where it stands.
                pane.window = designed;
                designed.Pane = pane;
                return;
            }
            var window = new DockableWindow { Owner = this, Pane = pane, Dock = DockStyle.Fill };
            if (pane.Control != null)
            {
                pane.Control.Parent?.Controls.Remove(pane.Control);
                pane.Control.Dock = DockStyle.Fill;
                window.Controls.Add(pane.Control);
            }
            area.area.Controls.Add(window);
            window.BringToFront();
            pane.window = window;
        }

        private void ShowTabs(DockAreaPane area, List<DockableControlPane> shown, DockableControlPane selected)
        {
            TabControl tabs = area.area.tabs;
            while (tabs.TabPages.Count > 0) tabs.TabPages[0].Dispose();
            tabs.ImageList = ImageList;
            foreach (DockableControlPane pane in shown)
            {
                var page = new TabPage(pane.Text) { Tag = pane };
                // Only an int index into ImageList gives a tab its icon. An Image object set on
                // Appearance.Image, which Infragistics also accepts, shows nothing here.
                if (pane.Settings.Appearance.Image is int index) page.ImageIndex = index;
                tabs.TabPages.Add(page);
                if (ReferenceEquals(pane, selected)) tabs.SelectedTab = page;
            }
            tabs.Visible = shown.Count > 0;
        }

        private void ShowUnpinned(DockAreaPane area, List<DockableControlPane> unpinned, DockStyle dock, bool horizontal)
        {
            if (unpinned.Count == 0) { if (area.unpinned != null) area.unpinned.Visible = false; return; }
            if (area.unpinned == null)
            {
                area.unpinned = new UnpinnedTabArea { Owner = this, Dock = dock };
                if (horizontal) area.unpinned.Width = 24; else area.unpinned.Height = 24;
                host.Controls.Add(area.unpinned);
                area.unpinned.SendToBack();
            }
            UnpinnedTabArea strip = area.unpinned;
            foreach (Control c in strip.Controls) c.Dispose();
            strip.Controls.Clear();
            foreach (DockableControlPane pane in unpinned)
            {
                DockableControlPane current = pane;
                var button = new Button { Text = pane.Text, Dock = horizontal ? DockStyle.Top : DockStyle.Left, FlatStyle = FlatStyle.Flat };
                if (horizontal) button.Height = Math.Max(60, TextRenderer.MeasureText(pane.Text, button.Font).Width + 12); else button.Width = TextRenderer.MeasureText(pane.Text, button.Font).Width + 16;
                // In Infragistics an unpinned pane flies out over the form from its tab at its
                // FlyoutSize and stays unpinned. Here a click calls Activate instead, which pins
                // the pane again and lays it out docked, and FlyoutSize is never used.
                button.Click += (s, e) => current.Activate();
                strip.Controls.Add(button);
            }
            strip.Visible = true;
        }
    }
}
