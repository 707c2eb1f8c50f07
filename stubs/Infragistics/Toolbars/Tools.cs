// Stand-in for the Infragistics toolbar tools (button, state button, popup menu, combo box, text box, label,
// control containers, list and MDI window list), each shown as the matching WinForms ToolStripItem.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinToolbars
{
    public class ButtonTool : ToolBase
    {
        public ButtonTool(string key) : base(key) { }
    }

    public class StateButtonTool : ButtonTool
    {
        private bool isChecked;
        private string optionSetKey;

        public StateButtonTool(string key) : base(key) { }
        public StateButtonTool(string key, string optionSetKey) : base(key) { this.optionSetKey = optionSetKey; }

        /// <summary>Checked state, kept on the root tool; setting it raises ToolClick like a click does, except while
        /// the manager is between BeginUpdate and EndUpdate (the window changes check states in such a bracket).</summary>
        public bool Checked
        {
            get { return ((StateButtonTool)RootOrSelf).isChecked; }
            set
            {
                if (Checked == value) return;
                SetChecked(value);
                if (manager == null || !manager.IsUpdating) RaiseToolClick();
            }
        }

        /// <summary>Sets the checked state without raising ToolClick.</summary>
        public void InitializeChecked(bool value) { SetChecked(value); }

        public string OptionSetKey
        {
            get { return ((StateButtonTool)RootOrSelf).optionSetKey ?? optionSetKey; }
            set { optionSetKey = value; }
        }

        public OptionSet OptionSet
        {
            get { return manager == null || string.IsNullOrEmpty(OptionSetKey) ? null : manager.OptionSets.Find(OptionSetKey); }
        }

        public StateButtonMenuDisplayStyle MenuDisplayStyle { get; set; }

        private ToolBase RootOrSelf { get { ToolBase root = Root; return root is StateButtonTool ? root : this; } }

        private void SetChecked(bool value)
        {
            var root = (StateButtonTool)RootOrSelf;
            root.isChecked = value;
            if (value && manager != null && !string.IsNullOrEmpty(OptionSetKey))
            {
                foreach (ToolBase tool in manager.Tools)
                    if (tool is StateButtonTool other && !ReferenceEquals(other, root) && other.OptionSetKey == OptionSetKey && other.isChecked)
                    {
                        other.isChecked = false;
                        other.OnSharedPropsChanged();
                    }
            }
            root.OnSharedPropsChanged();
        }

        internal override void OnItemClicked(ToolStripItem item)
        {
            OptionSet set = OptionSet;
            if (Checked && set != null && !set.AllowAllUp) { if (item != null) ApplyState(item); return; }
            Checked = !Checked;
        }

        protected override ToolStripItem CreateItemCore(bool inMenu)
        {
            ToolStripItem item = base.CreateItemCore(inMenu);
            if (item is ToolStripButton button) button.CheckOnClick = false;
            return item;
        }

        internal override void ApplyState(ToolStripItem item)
        {
            base.ApplyState(item);
            if (item is ToolStripButton button) button.Checked = Checked;
            else if (item is ToolStripMenuItem menuItem)
            {
                menuItem.Checked = Checked;
                if (MenuDisplayStyle == StateButtonMenuDisplayStyle.DisplayCheckmark && Checked) menuItem.Image = null;
            }
        }
    }

    public class PopupMenuSettings
    {
        public PopupStyle PopupStyle { get; set; }
    }

    public class PopupMenuTool : ToolBase
    {
        private ToolsCollection tools;

        public PopupMenuTool(string key) : base(key) { tools = new ToolsCollection(this); }

        /// <summary>The tools of the menu: those of the root tool, unless this instance holds its own. Reached
        /// through an instance (a submenu placed in a menu), the root's tools are owned by that instance, so that
        /// their OwningMenu leads up through the menus they are shown in.</summary>
        public ToolsCollection Tools
        {
            get
            {
                if (tools.Count > 0) return tools;
                var root = Root as PopupMenuTool;
                if (root == null || ReferenceEquals(root, this)) return tools;
                foreach (ToolBase tool in root.tools) tool.owner = this;
                return root.tools;
            }
        }

        /// <summary>The style of the drop-down arrow: a tool on a toolbar that sets none has its root tool's (the
        /// designer sets it on the root).</summary>
        public DropDownArrowStyle DropDownArrowStyle
        {
            get { return dropDownArrowStyle == DropDownArrowStyle.Default && Root is PopupMenuTool root && !ReferenceEquals(root, this) ? root.dropDownArrowStyle : dropDownArrowStyle; }
            set { dropDownArrowStyle = value; }
        }

        private DropDownArrowStyle dropDownArrowStyle;
        public PopupMenuSettings Settings { get; } = new PopupMenuSettings();

        /// <summary>Check mark shown on the menu's item (kept on the root tool).</summary>
        public bool Checked
        {
            get { return Root is PopupMenuTool root ? root.isChecked : isChecked; }
            set { var root = Root as PopupMenuTool ?? this; if (root.isChecked != value) { root.isChecked = value; OnSharedPropsChanged(); } }
        }

        private bool isChecked;

        internal override void ApplyState(ToolStripItem item)
        {
            base.ApplyState(item);
            if (item is ToolStripMenuItem menuItem) menuItem.Checked = Checked;
        }
        /// <summary>
        /// This is a fixed false in this stub, which has no application menu, while in Infragistics
        /// it is true for a menu placed in the ribbon's application menu.
        /// </summary>
        public bool OwnerIsApplicationMenuArea { get { return false; } }

        internal override ToolBase CreateInstance()
        {
            var copy = (PopupMenuTool)base.CreateInstance();
            copy.tools = new ToolsCollection(copy);
            return copy;
        }

        protected override void OnAttached()
        {
            tools.SetManager(manager);
        }

        /// <summary>Shows the menu at the mouse position.</summary>
        public void ShowPopup() { ShowPopup(Cursor.Position); }

        public void ShowPopup(Point screenPoint)
        {
            var menu = new ContextMenuStrip();
            Fill(menu.Items);
            menu.Closed += (s, e) => BeginDispose(menu);
            menu.Show(screenPoint);
        }

        private static void BeginDispose(ToolStripDropDown menu)
        {
            var timer = new Timer { Interval = 1 };
            timer.Tick += (s, e) => { timer.Dispose(); menu.Dispose(); };
            timer.Start();
        }

        /// <summary>Puts the items of this menu's tools into <paramref name="target"/>.</summary>
        internal void Fill(ToolStripItemCollection target)
        {
            foreach (ToolStripItem old in target) ToolBase.Forget(old);
            target.Clear();
            bool first = true;
            foreach (ToolBase tool in Tools)
            {
                if (tool.InstanceProps.IsFirstInGroup && !first) target.Add(new ToolStripSeparator());
                foreach (ToolStripItem item in tool.CreateMenuItems()) target.Add(item);
                first = false;
            }
        }

        protected override ToolStripItem CreateItemCore(bool inMenu)
        {
            ToolStripDropDownItem item;
            if (inMenu)
            {
                item = new ToolStripMenuItem();
                // a menu entry with no entries under it acts on a click as a button does
                item.Click += (s, e) => { if (Tools.Count == 0) RaiseToolClick(); };
            }
            else if (DropDownArrowStyle == DropDownArrowStyle.Segmented || DropDownArrowStyle == DropDownArrowStyle.SegmentedStateButton)
            {
                var split = new ToolStripSplitButton();
                split.ButtonClick += (s, e) => RaiseToolClick();
                item = split;
            }
            else item = new ToolStripDropDownButton();
            Fill(item.DropDownItems);
            item.DropDownOpening += (s, e) => Fill(item.DropDownItems);
            return item;
        }
    }

    public class ComboBoxTool : ToolBase
    {
        private ValueList valueList = new ValueList();
        private bool updating;

        public ComboBoxTool(string key) : base(key) { HookList(valueList); }

        /// <summary>The entries of the drop-down (kept on the root tool); the selected one is its SelectedIndex.</summary>
        public ValueList ValueList
        {
            get { return ((ComboBoxTool)RootAs).valueList; }
            set
            {
                var root = (ComboBoxTool)RootAs;
                root.valueList = value ?? new ValueList();
                root.HookList(root.valueList);
                OnSharedPropsChanged();
            }
        }

        public int MaxLength { get; set; }

        private string text = "";

        /// <summary>The text in the edit portion: the chosen entry's text, else the text set here (kept on the root tool).</summary>
        public string Text
        {
            get { var root = (ComboBoxTool)RootAs; return SelectedItem != null ? SelectedItem.DisplayText : root.text; }
            set { var root = (ComboBoxTool)RootAs; root.text = value ?? ""; OnSharedPropsChanged(); }
        }

        /// <summary>The chosen entry; choosing one raises the manager's ToolValueChanged.</summary>
        public ValueListItem SelectedItem
        {
            get { return ValueList.SelectedItem; }
            set { SelectedIndex = value == null ? -1 : ValueList.ValueListItems.IndexOf(value); }
        }

        internal int SelectedIndex
        {
            get { return ValueList.SelectedIndex; }
            set
            {
                if (ValueList.SelectedIndex == value) return;
                ValueList.SelectedIndex = value;
                OnSharedPropsChanged();
                if (manager != null) manager.OnToolValueChanged(this);
            }
        }

        private ToolBase RootAs { get { ToolBase root = Root; return root is ComboBoxTool ? root : this; } }

        private void HookList(ValueList list) { list.ValueListItems.Changed += (s, e) => OnSharedPropsChanged(); }

        protected override ToolStripItem CreateItemCore(bool inMenu)
        {
            var combo = new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            combo.SelectedIndexChanged += (s, e) => { if (!updating) SelectedIndex = combo.SelectedIndex; };
            return combo;
        }

        internal override void ApplyState(ToolStripItem item)
        {
            updating = true;
            try
            {
                base.ApplyState(item);
                if (!(item is ToolStripComboBox combo)) return;
                combo.Items.Clear();
                foreach (ValueListItem entry in ValueList.ValueListItems) combo.Items.Add(entry.DisplayText);
                combo.SelectedIndex = SelectedIndex < combo.Items.Count ? SelectedIndex : -1;
                // With no entry chosen the combo shows the tool's Text (an editable style is needed to show free text).
                string shownText = ((ComboBoxTool)RootAs).text;
                combo.DropDownStyle = combo.SelectedIndex < 0 && shownText.Length > 0 ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
                if (combo.SelectedIndex < 0 && shownText.Length > 0) combo.Text = shownText;
                if (MaxLength > 0) combo.MaxLength = MaxLength;
            }
            finally { updating = false; }
        }
    }

    /// <summary>A text box on a toolbar; typing raises the manager's ToolValueChanged.</summary>
    public class TextBoxTool : ToolBase
    {
        private bool updating;

        public TextBoxTool(string key) : base(key) { }

        protected override ToolStripItem CreateItemCore(bool inMenu)
        {
            var box = new ToolStripTextBox();
            box.TextChanged += (s, e) => { if (!updating && manager != null) manager.OnToolValueChanged(this); };
            return box;
        }

        internal override void ApplyState(ToolStripItem item)
        {
            string typed = item.Text;
            updating = true;
            try
            {
                base.ApplyState(item);
                item.Text = typed;
            }
            finally { updating = false; }
        }
    }

    public class LabelTool : ToolBase
    {
        public LabelTool(string key) : base(key) { }

        protected override ToolStripItem CreateItemCore(bool inMenu) { return new ToolStripLabel(); }
    }

    public class ControlContainerTool : ToolBase
    {
        public ControlContainerTool(string key) : base(key) { }

        /// <summary>Name of the control (in the manager's container) that the tool shows.</summary>
        public string ControlName { get; set; }

        public override Control Control
        {
            get { return base.Control ?? (manager == null ? null : manager.FindControl(ControlName ?? (Root as ControlContainerTool)?.ControlName)); }
            set { base.Control = value; }
        }

        protected override ToolStripItem CreateItemCore(bool inMenu)
        {
            Control hosted = Control;
            if (hosted == null) return new ToolStripLabel();
            if (hosted.Parent != null && !(hosted.Parent is ToolStrip)) hosted.Parent.Controls.Remove(hosted);
            return new ToolStripControlHost(hosted);
        }

        internal override void ApplyState(ToolStripItem item)
        {
            if (item is ToolStripControlHost)
            {
                item.Enabled = SharedProps.Enabled;
                item.Available = IsShown;
                int width = InstanceProps.Width > 0 ? InstanceProps.Width : SharedProps.Width;
                if (width > 0) { item.AutoSize = false; item.Width = width; }
            }
            else base.ApplyState(item);
        }
    }

    /// <summary>A tool that opens a popup; ClosePopup closes it when it is open.</summary>
    public abstract class PopupToolBase : ToolBase
    {
        protected PopupToolBase(string key) : base(key) { }

        public abstract void ClosePopup();
    }

    public class PopupControlContainerTool : PopupToolBase
    {
        public PopupControlContainerTool(string key) : base(key) { }

        public string ControlName { get; set; }
        public DropDownArrowStyle DropDownArrowStyle { get; set; }
        private ToolStripDropDown openDropDown;

        public override Control Control
        {
            get { return base.Control ?? (manager == null ? null : manager.FindControl(ControlName ?? (Root as PopupControlContainerTool)?.ControlName)); }
            set { base.Control = value; }
        }

        /// <summary>Closes the popup that shows the control.</summary>
        public override void ClosePopup()
        {
            if (openDropDown != null) openDropDown.Close();
            foreach (ToolStripItem item in items)
                if (item is ToolStripDropDownItem dropDownItem) dropDownItem.HideDropDown();
        }

        protected override ToolStripItem CreateItemCore(bool inMenu)
        {
            ToolStripDropDownItem item;
            if (inMenu) item = new ToolStripMenuItem();
            else if (DropDownArrowStyle == DropDownArrowStyle.Segmented)
            {
                // the button's part acts as a click on the tool, its arrow opens the control
                var split = new ToolStripSplitButton();
                split.ButtonClick += (s, e) => RaiseToolClick();
                item = split;
            }
            else item = new ToolStripDropDownButton();
            var dropDown = new ToolStripDropDown();
            dropDown.Items.Add(new ToolStripLabel());
            item.DropDown = dropDown;
            dropDown.Opening += (s, e) =>
            {
                Control hosted = Control;
                if (hosted == null) return;
                // kept on the tool: once in a popup the control is no longer found among the form's controls
                Control = hosted;
                if (hosted.Parent != null && !(hosted.Parent is ToolStrip)) hosted.Parent.Controls.Remove(hosted);
                hosted.Visible = true;
                dropDown.Items.Clear();
                dropDown.Items.Add(new ToolStripControlHost(hosted) { AutoSize = false, Size = hosted.Size });
                // kept on the root tool, whose ClosePopup the program calls
                ((PopupControlContainerTool)Root).openDropDown = dropDown;
            };
            dropDown.Closed += (s, e) => ((PopupControlContainerTool)Root).openDropDown = null;
            return item;
        }
    }

    public class ListToolItem : Infragistics.Shared.KeyedSubObjectBase
    {
        public ListToolItem() { }
        public ListToolItem(string key) { Key = key; }
        public ListToolItem(string key, string text) { Key = key; Text = text; }
        public ListToolItem(string key, string text, bool isChecked) { Key = key; Text = text; Checked = isChecked; }

        public string Text { get; set; }
        public bool Checked { get; set; }
        public Appearance Appearance { get; set; }
        public int Index { get; internal set; }
    }

    public class ListToolItemsCollection : KeyedList<ListToolItem>
    {
        public ListToolItem Add(string key, string text) { var item = new ListToolItem(key, text); Add(item); return item; }
        public ListToolItem Add(string key, string text, bool isChecked) { var item = new ListToolItem(key, text, isChecked); Add(item); return item; }
        public ListToolItem Insert(int index, string key, string text) { var item = new ListToolItem(key, text); Insert(index, item); return item; }
    }

    /// <summary>A tool that stands in a menu for a list of items, each clicked as the tool with that item.</summary>
    public class ListTool : ToolBase
    {
        private ListToolItemsCollection listToolItems = new ListToolItemsCollection();

        public ListTool(string key) : base(key) { }

        public ListToolItemsCollection ListToolItems { get { return Root is ListTool root ? root.listToolItems : listToolItems; } }
        public bool DisplayCheckmark { get; set; }
        public int MaxItemsToDisplay { get; set; }
        public ListToolItem SelectedItem { get; set; }

        internal override IEnumerable<ToolStripItem> CreateMenuItems()
        {
            int count = 0;
            foreach (ListToolItem entry in ListToolItems)
            {
                if (MaxItemsToDisplay > 0 && count++ >= MaxItemsToDisplay) break;
                ListToolItem current = entry;
                // The entry's Appearance is not applied here, so no image shows beside it, unlike
                // Infragistics, which draws a list tool item with its appearance.
                var item = new ToolStripMenuItem(entry.Text ?? entry.Key) { Checked = DisplayCheckmark && entry.Checked, Tag = this };
                item.Enabled = SharedProps.Enabled;
                item.Click += (s, e) => { SelectedItem = current; RaiseToolClick(current); };
                yield return item;
            }
        }
    }

    /// <summary>A tool that stands in a menu for the MDI child windows of the container form.</summary>
    public class MdiWindowListTool : ToolBase
    {
        public MdiWindowListTool(string key) : base(key) { }

        public MdiWindowListCommandDisplayStyle DisplayArrangeIconsCommand { get; set; }
        public MdiWindowListCommandDisplayStyle DisplayCascadeCommand { get; set; }
        public MdiWindowListCommandDisplayStyle DisplayCloseWindowsCommand { get; set; }
        public MdiWindowListCommandDisplayStyle DisplayMinimizeCommand { get; set; }
        public MdiWindowListCommandDisplayStyle DisplayTileHorizontalCommand { get; set; }
        public MdiWindowListCommandDisplayStyle DisplayTileVerticalCommand { get; set; }
        public string MoreItemsText { get; set; }

        internal override IEnumerable<ToolStripItem> CreateMenuItems()
        {
            Form form = manager == null ? null : manager.DockWithinContainer as Form;
            var result = new List<ToolStripItem>();
            if (form == null || !form.IsMdiContainer) return result;
            AddCommand(result, DisplayCascadeCommand, "Cascade", () => form.LayoutMdi(MdiLayout.Cascade));
            AddCommand(result, DisplayTileHorizontalCommand, "Tile Horizontal", () => form.LayoutMdi(MdiLayout.TileHorizontal));
            AddCommand(result, DisplayTileVerticalCommand, "Tile Vertical", () => form.LayoutMdi(MdiLayout.TileVertical));
            AddCommand(result, DisplayArrangeIconsCommand, "Arrange Icons", () => form.LayoutMdi(MdiLayout.ArrangeIcons));
            AddCommand(result, DisplayMinimizeCommand, "Minimize", () => { foreach (Form child in form.MdiChildren) child.WindowState = FormWindowState.Minimized; });
            AddCommand(result, DisplayCloseWindowsCommand, "Close", () => { foreach (Form child in form.MdiChildren) child.Close(); });
            if (result.Count > 0 && form.MdiChildren.Length > 0) result.Add(new ToolStripSeparator());
            int number = 1;
            foreach (Form child in form.MdiChildren)
            {
                Form target = child;
                var item = new ToolStripMenuItem("&" + number++ + " " + child.Text) { Checked = ReferenceEquals(form.ActiveMdiChild, child) };
                item.Click += (s, e) => target.Activate();
                result.Add(item);
            }
            return result;
        }

        private static void AddCommand(List<ToolStripItem> list, MdiWindowListCommandDisplayStyle style, string text, Action action)
        {
            if (style == MdiWindowListCommandDisplayStyle.Hide) return;
            var item = new ToolStripMenuItem(text);
            item.Click += (s, e) => action();
            list.Add(item);
        }
    }
}
