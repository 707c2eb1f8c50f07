// Stand-in for Infragistics.Win.UltraWinToolbars.ToolBase: a keyed command shown as a WinForms ToolStripItem.
// A tool in the manager's Tools is the root; a tool placed on a toolbar or menu with the same key is an instance of it
// that shares the root's SharedProps.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinToolbars
{
    public abstract class ToolBase : KeyedSubObjectBase
    {
        private readonly SharedProps sharedPropsInternal;
        private InstanceProps instanceProps;
        internal UltraToolbarsManager manager;
        internal object owner;
        internal List<ToolStripItem> items = new List<ToolStripItem>();
        private Control control;
        private static readonly Font MeasureFont = SystemFonts.MessageBoxFont;

        protected ToolBase(string key)
        {
            Key = key;
            sharedPropsInternal = new SharedProps(this);
            instanceProps = new InstanceProps(this);
        }

        public event ToolClickEventHandler ToolClick;

        public SharedProps SharedPropsInternal { get { return sharedPropsInternal; } }
        public SharedProps SharedProps { get { return Root.sharedPropsInternal; } }
        public InstanceProps InstanceProps { get { return instanceProps; } }
        public UltraToolbarsManager ToolbarsManager { get { return manager; } }

        public object Owner { get { return owner; } }
        public bool OwnerIsMenu { get { return owner is PopupMenuTool; } }
        public bool OwnerIsToolbar { get { return owner is UltraToolbar; } }
        public bool OwnerIsRibbonGroup { get { return owner is RibbonGroup; } }
        public PopupMenuTool OwningMenu { get { return owner as PopupMenuTool; } }
        public UltraToolbar OwningToolbar { get { return owner as UltraToolbar; } }
        public RibbonGroup OwningRibbonGroup { get { return owner as RibbonGroup; } }

        /// <summary>The control a container tool shows (kept on the root tool).</summary>
        public virtual Control Control
        {
            get { return ReferenceEquals(Root, this) ? control : (Root.control ?? control); }
            set { if (ReferenceEquals(Root, this)) control = value; else Root.control = value; OnSharedPropsChanged(); }
        }

        /// <summary>The root tool in the manager's Tools that has this key, or this tool.</summary>
        internal ToolBase Root
        {
            get
            {
                if (manager == null || owner is UltraToolbarsManager) return this;
                ToolBase root = manager.Tools.Find(Key);
                return root ?? this;
            }
        }

        internal bool IsShown
        {
            get { return SharedProps.Visible && instanceProps.Visible != DefaultableBoolean.False; }
        }

        /// <summary>A new instance of this tool (same key and kind) for a toolbar or menu.</summary>
        internal virtual ToolBase CreateInstance()
        {
            var copy = (ToolBase)MemberwiseClone();
            copy.ResetInstance();
            return copy;
        }

        protected virtual void ResetInstance()
        {
            instanceProps = new InstanceProps(this);
            ToolClick = null;
            items = new List<ToolStripItem>();
            owner = null;
        }

        internal void Attach(UltraToolbarsManager newManager, object newOwner)
        {
            manager = newManager;
            owner = newOwner;
            OnAttached();
        }

        protected virtual void OnAttached() { }

        internal virtual void OnSharedPropsChanged()
        {
            if (manager != null) manager.RefreshToolItems(Key);
            else RefreshItems();
        }

        internal void OnInstancePropsChanged()
        {
            if (manager != null) manager.RefreshToolItems(Key);
            else RefreshItems();
        }

        /// <summary>Raises ToolClick on this tool, its root and the manager.</summary>
        internal void RaiseToolClick(ListToolItem listToolItem = null)
        {
            var args = new ToolClickEventArgs(this, listToolItem);
            if (manager != null && !manager.EventManager.IsEnabled(ToolbarEventIds.ToolClick)) return;
            ToolClick?.Invoke(this, args);
            ToolBase root = Root;
            if (!ReferenceEquals(root, this)) root.ToolClick?.Invoke(this, args);
            if (manager != null) manager.OnToolClick(args);
        }

        /// <summary>Called when the user clicks the item shown for this tool.</summary>
        internal virtual void OnItemClicked(ToolStripItem item)
        {
            RaiseToolClick();
        }

        /// <summary>Makes the WinForms item that shows this tool, on a toolbar or in a menu.</summary>
        internal ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripItem item = CreateItemCore(inMenu);
            item.Tag = this;
            if (!inMenu)
            {
                item.DoubleClickEnabled = true;
                item.DoubleClick += (s, e) => manager?.OnToolDoubleClick(this);
            }
            items.Add(item);
            // an item outside a strip measures itself in a new system font at each change; one font serves until it is placed
            bool lend = !(item is ToolStripControlHost);
            if (lend) item.Font = MeasureFont;
            ApplyState(item);
            if (lend) item.Font = null;
            return item;
        }

        /// <summary>The items that show this tool in a menu (one, or several for list tools).</summary>
        internal virtual IEnumerable<ToolStripItem> CreateMenuItems()
        {
            yield return CreateItem(true);
        }

        protected virtual ToolStripItem CreateItemCore(bool inMenu)
        {
            ToolStripItem item = inMenu ? (ToolStripItem)new ToolStripMenuItem() : new ToolStripButton();
            item.Click += (s, e) => OnItemClicked((ToolStripItem)s);
            return item;
        }

        /// <summary>Drops an item that no longer shows its tool (its strip or menu was rebuilt).</summary>
        internal static void Forget(ToolStripItem item)
        {
            if (item is ToolStripDropDownItem dropDownItem && dropDownItem.HasDropDownItems)
                foreach (ToolStripItem child in dropDownItem.DropDownItems) Forget(child);
            if (item.Tag is ToolBase tool) tool.items.Remove(item);
        }

        internal void RefreshItems()
        {
            items.RemoveAll(i => i.IsDisposed);
            foreach (ToolStripItem item in items) ApplyState(item);
        }

        /// <summary>Puts caption, image, state and visibility of the tool on its item.</summary>
        internal virtual void ApplyState(ToolStripItem item)
        {
            SharedProps props = SharedProps;
            bool inMenu = item.Owner is ToolStripDropDown || item is ToolStripMenuItem && !(item.Owner is MenuStrip);
            item.Text = props.Caption;
            item.Enabled = props.Enabled;
            item.Available = IsShown;
            item.ToolTipText = string.IsNullOrEmpty(props.ToolTipText) ? props.Caption.Replace("&", "") : props.ToolTipText;
            Image image = GetImage(props);
            item.Image = image;
            ToolDisplayStyle style = props.DisplayStyle;
            if (item is ToolStripMenuItem || item is ToolStripLabel && inMenu) item.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
            else if (style == ToolDisplayStyle.TextOnlyAlways) item.DisplayStyle = ToolStripItemDisplayStyle.Text;
            else if (style == ToolDisplayStyle.ImageAndText) item.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
            else item.DisplayStyle = image != null ? ToolStripItemDisplayStyle.Image : ToolStripItemDisplayStyle.Text;
            int width = instanceProps.Width > 0 ? instanceProps.Width : props.Width;
            if (width > 0 && !(item is ToolStripMenuItem)) { item.AutoSize = false; item.Width = width; }
            if (item is ToolStripMenuItem menuItem && props.Shortcut != Shortcut.None)
            {
                try { menuItem.ShortcutKeys = (Keys)props.Shortcut; }
                catch (System.ComponentModel.InvalidEnumArgumentException) { menuItem.ShortcutKeyDisplayString = props.Shortcut.ToString(); }
            }
        }

        internal Image GetImage(SharedProps props)
        {
            ImageList list = manager == null ? null : manager.ImageListSmall;
            Appearance appearance = props.AppearancesSmall.ForToolbar;
            Image image = appearance == null ? null : appearance.GetImage(list);
            if (image == null && manager != null)
            {
                Appearance large = props.AppearancesLarge.ForToolbar;
                image = large == null ? null : large.GetImage(manager.ImageListLarge ?? list);
            }
            return image;
        }

        public override string ToString() { return Key; }
    }
}
