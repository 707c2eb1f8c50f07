// Stand-in for Infragistics.Win.UltraWinToolbars.UltraToolbarsManager: holds the tools and toolbars of a form and shows
// them as WinForms tool strips in dock areas of the container; raises ToolClick and ToolValueChanged.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    public class EventManager
    {
        private readonly HashSet<ToolbarEventIds> disabled = new HashSet<ToolbarEventIds>();

        public void SetEnabled(ToolbarEventIds id, bool enabled)
        {
            if (enabled) disabled.Remove(id); else disabled.Add(id);
        }

        public bool IsEnabled(ToolbarEventIds id) { return !disabled.Contains(id); }
    }

    public class UltraToolbarsManager : Component, ISupportInitialize
    {
        private Control container;
        private int initCount;
        private int updateCount;
        private bool layoutPending;
        private bool rebuildQueued;
        private readonly List<UltraToolbarsDockArea> dockAreas = new List<UltraToolbarsDockArea>();
        private readonly Dictionary<Control, string> contextMenus = new Dictionary<Control, string>();

        public UltraToolbarsManager()
        {
            Tools = new RootToolsCollection(this);
            Toolbars = new ToolbarsCollection(this);
            Ribbon = new Ribbon(this);
        }

        public UltraToolbarsManager(IContainer container) : this() { container?.Add(this); }

        public event ToolClickEventHandler ToolClick;
        public event ToolEventHandler ToolValueChanged;
        public event ToolEventHandler ToolDoubleClick;
        public event BeforeToolbarListDropdownEventHandler BeforeToolbarListDropdown;
        public event ToolbarModifiedEventHandler ToolbarModified;

        public RootToolsCollection Tools { get; }
        public ToolbarsCollection Toolbars { get; }
        public Ribbon Ribbon { get; }
        public OptionSetCollection OptionSets { get; } = new OptionSetCollection();
        public EventManager EventManager { get; } = new EventManager();
        public ToolbarSettings ToolbarSettings { get; } = new ToolbarSettings();
        public ToolBase ActiveTool { get; private set; }

        public ImageList ImageListSmall { get; set; }
        public ImageList ImageListLarge { get; set; }
        public Size ImageSizeSmall { get; set; } = Size.Empty;
        public Size ImageSizeLarge { get; set; } = Size.Empty;
        public Appearance Appearance { get; set; } = new Appearance();
        public DefaultableBoolean AlwaysShowMenusExpanded { get; set; }
        public int DesignerFlags { get; set; }
        public bool LockToolbars
        {
            get { return lockToolbars; }
            set { if (lockToolbars != value) { lockToolbars = value; OnToolbarsChanged(); } }
        }

        private bool lockToolbars;
        public bool MdiMergeable { get; set; }
        public RuntimeCustomizationOptions RuntimeCustomizationOptions { get; set; }
        public int ShowFullMenusDelay { get; set; }
        public bool ShowQuickCustomizeButton { get; set; }
        public bool ShowShortcutsInToolTips { get; set; }
        public ToolbarStyle Style { get; set; }
        public DefaultableBoolean UseFlatMode { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
        public bool UseLargeImagesOnMenu { get; set; }
        public bool UseLargeImagesOnToolbar { get; set; }
        public bool UseAppStyling { get; set; }
        public Type DockWithinContainerBaseType { get; set; }
        public bool IsUpdating { get { return updateCount > 0; } }

        /// <summary>The form or control whose edges hold the toolbars.</summary>
        public Control DockWithinContainer
        {
            get { return container; }
            set
            {
                if (container == value) return;
                if (container is Form oldForm) oldForm.KeyDown -= Container_KeyDown;
                if (container != null) container.HandleCreated -= Container_HandleCreated;
                container = value;
                if (container is Form form) { form.KeyPreview = true; form.KeyDown += Container_KeyDown; }
                if (container != null) container.HandleCreated += Container_HandleCreated;
                OnToolbarsChanged();
            }
        }

        public void BeginInit() { initCount++; }

        public void EndInit()
        {
            if (initCount > 0) initCount--;
            if (initCount == 0) OnToolbarsChanged();
        }

        public void BeginUpdate() { updateCount++; }

        public void EndUpdate()
        {
            if (updateCount > 0) updateCount--;
            if (updateCount == 0 && layoutPending) OnToolbarsChanged();
        }

        /// <summary>True hides every toolbar but the main menu bar (their own Visible is kept); false shows them again.</summary>
        public bool HideToolbars
        {
            get { return hideToolbars; }
            set { if (hideToolbars != value) { hideToolbars = value; OnToolbarsChanged(); } }
        }

        private bool hideToolbars;

        /// <summary>Shows the popup menu <paramref name="popupMenuKey"/> when the control is right-clicked.</summary>
        public void SetContextMenuUltra(Control control, string popupMenuKey)
        {
            if (control == null) return;
            if (string.IsNullOrEmpty(popupMenuKey))
            {
                contextMenus.Remove(control);
                control.ContextMenuStrip = null;
                return;
            }
            bool known = contextMenus.ContainsKey(control);
            contextMenus[control] = popupMenuKey;
            if (known) return;
            var menu = new ContextMenuStrip();
            menu.Items.Add(new ToolStripSeparator());
            menu.Opening += (s, e) =>
            {
                string key;
                PopupMenuTool popup = contextMenus.TryGetValue(control, out key) ? Tools.Find(key) as PopupMenuTool : null;
                if (popup == null) { e.Cancel = true; return; }
                popup.Fill(menu.Items);
                if (menu.Items.Count == 0) e.Cancel = true;
            };
            control.ContextMenuStrip = menu;
        }

        internal void RegisterDockArea(UltraToolbarsDockArea area)
        {
            if (!dockAreas.Contains(area)) dockAreas.Add(area);
            OnToolbarsChanged();
        }

        internal void UnregisterDockArea(UltraToolbarsDockArea area) { dockAreas.Remove(area); }

        internal Control FindControl(string name)
        {
            if (string.IsNullOrEmpty(name) || container == null) return null;
            Control[] found = container.Controls.Find(name, true);
            return found.Length > 0 ? found[0] : null;
        }

        internal void OnToolsChanged(object owner)
        {
            if (owner is PopupMenuTool) return;
            OnToolbarsChanged();
        }

        /// <summary>Rebuilds the shown toolbars once the current batch of changes is done.</summary>
        internal void OnToolbarsChanged()
        {
            if (initCount > 0 || updateCount > 0 || container == null) { layoutPending = true; return; }
            if (!container.IsHandleCreated) { layoutPending = true; return; }
            if (rebuildQueued) return;
            rebuildQueued = true;
            container.BeginInvoke(new MethodInvoker(() => { rebuildQueued = false; LayoutToolbars(); }));
        }

        private void Container_HandleCreated(object sender, EventArgs e)
        {
            if (initCount == 0 && updateCount == 0) LayoutToolbars();
        }

        /// <summary>Puts one strip per visible toolbar (and the ribbon) into the dock area of its position.</summary>
        private void LayoutToolbars()
        {
            layoutPending = false;
            if (container == null || container.IsDisposed) return;
            container.SuspendLayout();
            try
            {
                foreach (UltraToolbarsDockArea area in dockAreas.ToArray()) area.ClearStrips();
                var rows = new List<UltraToolbar>(Toolbars.All);
                rows.Sort((a, b) => a.DockedRow != b.DockedRow ? a.DockedRow.CompareTo(b.DockedRow) : a.DockedColumn.CompareTo(b.DockedColumn));
                if (Ribbon.Visible && (Ribbon.Tabs.Count > 0 || Ribbon.QuickAccessToolbar.Tools.Count > 0))
                    GetDockArea(DockedPosition.Top).AddStrip(Ribbon.BuildStrip(), 0);
                foreach (UltraToolbar toolbar in rows)
                {
                    if (!toolbar.Visible || (hideToolbars && !toolbar.IsMainMenuBar)) { toolbar.strip = null; continue; }
                    // A floating toolbar is docked at the top here and never floats, unlike
                    // Infragistics, which shows it in its own floating window, so code that sets
                    // Floating sees the toolbar in the top row of its DockedRow instead.
                    DockedPosition position = toolbar.DockedPosition == DockedPosition.Floating ? DockedPosition.Top : toolbar.DockedPosition;
                    ToolStrip strip = toolbar.BuildStrip();
                    strip.MouseUp += Strip_MouseUp;
                    if (position == DockedPosition.Left || position == DockedPosition.Right) strip.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow;
                    GetDockArea(position).AddStrip(strip, toolbar.DockedRow);
                    if (toolbar.IsMainMenuBar && container is Form form && strip is MenuStrip menuStrip) form.MainMenuStrip = menuStrip;
                }
            }
            finally { container.ResumeLayout(true); }
        }

        private UltraToolbarsDockArea GetDockArea(DockedPosition position)
        {
            foreach (UltraToolbarsDockArea area in dockAreas)
                if (area.DockedPosition == position && !area.IsDisposed) return area;
            var created = new UltraToolbarsDockArea { DockedPosition = position };
            container.Controls.Add(created);
            created.ToolbarsManager = this;
            return created;
        }

        internal void RefreshToolItems(string key)
        {
            foreach (ToolBase tool in Tools) if (string.Equals(tool.Key, key, StringComparison.OrdinalIgnoreCase)) tool.RefreshItems();
            foreach (UltraToolbar toolbar in Toolbars)
                foreach (ToolBase tool in toolbar.Tools)
                    if (string.Equals(tool.Key, key, StringComparison.OrdinalIgnoreCase)) tool.RefreshItems();
            foreach (ToolBase tool in Ribbon.QuickAccessToolbar.Tools)
                if (string.Equals(tool.Key, key, StringComparison.OrdinalIgnoreCase)) tool.RefreshItems();
        }

        private void Container_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Handled || e.KeyData == Keys.None) return;
            foreach (ToolBase tool in Tools)
            {
                SharedProps props = tool.SharedPropsInternal;
                if (props.Shortcut == Shortcut.None || (Keys)props.Shortcut != e.KeyData || !props.Enabled || !props.Visible) continue;
                e.Handled = true;
                tool.OnItemClicked(null);
                return;
            }
        }

        /// <summary>
        /// ToolClick is raised here without asking EventManager, so disabling its id does not
        /// suppress it, unlike Infragistics, where a disabled event id keeps that event from
        /// firing; ToolDoubleClick below is raised the same way.
        /// </summary>
        internal void OnToolClick(ToolClickEventArgs e)
        {
            ActiveTool = e.Tool;
            ToolClick?.Invoke(this, e);
        }

        internal void OnToolValueChanged(ToolBase tool)
        {
            if (EventManager.IsEnabled(ToolbarEventIds.ToolValueChanged)) ToolValueChanged?.Invoke(this, new ToolEventArgs(tool));
        }

        internal void OnToolbarModified(UltraToolbar toolbar, ToolbarChangeType change)
        {
            if (EventManager.IsEnabled(ToolbarEventIds.ToolbarModified)) ToolbarModified?.Invoke(this, new ToolbarModifiedEventArgs(toolbar, change));
        }

        internal void OnToolDoubleClick(ToolBase tool) { ToolDoubleClick?.Invoke(this, new ToolEventArgs(tool)); }

        /// <summary>The menu of toolbars (shown/hidden) that a right click on the toolbar area opens.</summary>
        internal void ShowToolbarList(Control control, Point location)
        {
            var args = new BeforeToolbarListDropdownEventArgs();
            BeforeToolbarListDropdown?.Invoke(this, args);
            if (args.Cancel) return;
            var menu = new ContextMenuStrip();
            if (args.ShowToolbarMenuItems)
                foreach (UltraToolbar toolbar in Toolbars)
                {
                    if (!toolbar.ShowInToolbarList || toolbar.IsMainMenuBar) continue;
                    UltraToolbar current = toolbar;
                    var item = new ToolStripMenuItem(string.IsNullOrEmpty(toolbar.Text) ? toolbar.Key : toolbar.Text) { Checked = toolbar.Visible };
                    item.Click += (s, e) => current.Visible = !current.Visible;
                    menu.Items.Add(item);
                }
            if (args.ShowLockToolbarsMenuItem)
            {
                if (menu.Items.Count > 0) menu.Items.Add(new ToolStripSeparator());
                var lockItem = new ToolStripMenuItem("Lock Toolbars") { Checked = LockToolbars };
                lockItem.Click += (s, e) => LockToolbars = !LockToolbars;
                menu.Items.Add(lockItem);
            }
            if (menu.Items.Count == 0) { menu.Dispose(); return; }
            menu.Closed += (s, e) => control.BeginInvoke(new MethodInvoker(menu.Dispose));
            menu.Show(control, location);
        }

        private void Strip_MouseUp(object sender, MouseEventArgs e)
        {
            var strip = (ToolStrip)sender;
            if (e.Button == MouseButtons.Right && strip.GetItemAt(e.Location) == null) ShowToolbarList(strip, e.Location);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) DockWithinContainer = null;
            base.Dispose(disposing);
        }
    }

    /// <summary>The edge area of the container that holds the toolbars docked at one side, as a ToolStripPanel.</summary>
    public class UltraToolbarsDockArea : ToolStripPanel
    {
        private UltraToolbarsManager manager;
        private DockedPosition dockedPosition = DockedPosition.Top;
        private readonly List<KeyValuePair<ToolStrip, int>> rows = new List<KeyValuePair<ToolStrip, int>>();

        // The area is as high (wide) as OnLayout makes it: sized to its preferred size, Mono's panel flowed the strips
        // in lines of their whole length.
        public UltraToolbarsDockArea() { Dock = DockStyle.Top; AutoSize = false; }

        public DockedPosition DockedPosition
        {
            get { return dockedPosition; }
            set
            {
                dockedPosition = value;
                switch (value)
                {
                    case DockedPosition.Bottom: Dock = DockStyle.Bottom; Orientation = Orientation.Horizontal; break;
                    case DockedPosition.Left: Dock = DockStyle.Left; Orientation = Orientation.Vertical; break;
                    case DockedPosition.Right: Dock = DockStyle.Right; Orientation = Orientation.Vertical; break;
                    default: Dock = DockStyle.Top; Orientation = Orientation.Horizontal; break;
                }
            }
        }

        public UltraToolbarsManager ToolbarsManager
        {
            get { return manager; }
            set
            {
                if (manager == value) return;
                manager?.UnregisterDockArea(this);
                manager = value;
                manager?.RegisterDockArea(this);
            }
        }

        /// <summary>Removes the shown strips; controls hosted by container tools are kept alive for the next strips, the
        /// controls of the strips' own items (combo and text boxes) are disposed with them.</summary>
        internal void ClearStrips()
        {
            var old = new List<ToolStrip>();
            foreach (Control c in Controls) if (c is ToolStrip strip) old.Add(strip);
            Controls.Clear();
            foreach (ToolStrip strip in old)
            {
                var hosts = new List<ToolStripItem>();
                foreach (ToolStripItem item in strip.Items)
                {
                    ToolBase.Forget(item);
                    if (item is ToolStripControlHost && item.GetType() != typeof(ToolStripControlHost)) hosts.Add(item);
                }
                strip.Items.Clear();
                strip.Dispose();
                foreach (ToolStripItem host in hosts) host.Dispose();
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (e.Button == MouseButtons.Right && manager != null) manager.ShowToolbarList(this, e.Location);
        }

        internal void AddStrip(ToolStrip strip, int row)
        {
            rows.Add(new KeyValuePair<ToolStrip, int>(strip, row));
            Controls.Add(strip);
        }

        /// <summary>Places the strips row by row (their toolbars' DockedRow, in the order added), side by side in their
        /// row, each as long as it needs: a stretched strip takes the room its row leaves, the strips of a row longer
        /// than the area share its length (their items overflow). Mono's ToolStripPanel ignores the row of Join and
        /// leaves a strip second in its row, or longer than the panel, at (0,0).</summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            bool vertical = Orientation == Orientation.Vertical;
            int length = vertical ? Height : Width, depth = 0;
            rows.RemoveAll(r => r.Key.Parent != this);
            foreach (var row in rows.GroupBy(r => r.Value, r => r.Key))
            {
                List<ToolStrip> strips = row.ToList();
                List<Size> sizes = strips.Select(s => s.GetPreferredSize(Size.Empty)).ToList();
                int total = sizes.Sum(size => vertical ? size.Height : size.Width), at = 0, thickness = 0;
                for (int i = 0; i < strips.Count; i++)
                {
                    // (a horizontal strip keeps its height: Mono's preferred height of a menu strip is 4 px more than its height)
                    int along = vertical ? sizes[i].Height : sizes[i].Width, across = vertical ? sizes[i].Width : strips[i].Height;
                    along = total > length ? along * length / total : strips[i].Stretch ? along + length - total : along;
                    strips[i].Bounds = vertical ? new Rectangle(depth, at, across, along) : new Rectangle(at, depth, along, across);
                    at += along;
                    thickness = Math.Max(thickness, across);
                }
                depth += thickness;
            }
            if (vertical) Width = depth; else Height = depth;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) ToolbarsManager = null;
            base.Dispose(disposing);
        }
    }
}
