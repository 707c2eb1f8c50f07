// Stand-in for the DevComponents.DotNetBar items and controls (side bar with panels of button items, super tab control,
// switch button, element styles), built on System.Windows.Forms.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eStyleBorderType { None, Solid, Dash, Dot, DashDot, DashDotDot, Double, Etched }
    public enum eImagePosition { Left, Right, Top, Bottom }
    public enum eButtonStyle { Default, TextOnlyAlways, ImageAndText }
    public enum eCornerType { Inherit, Square, Rounded, Diagonal }
    public enum eItemAlignment { Near, Center, Far }
    public enum eDotNetBarStyle { OfficeXP, Office2000, Office2003, VS2005, Office2007, StyleManagerControlled }
    public enum eStyle { Office2007Blue, Office2007Silver, Office2007Black, Office2007VistaGlass, Office2010Blue, Metro }
    public enum eBorderType { None, Sunken, Raised, Bump, Etched, SingleLine, DoubleLine }

    /// <summary>The items of an item (sub items, panels, tabs), in order.</summary>
    public class SubItemsCollection : Collection<BaseItem>
    {
        internal event EventHandler Changed;

        public void AddRange(BaseItem[] items)
        {
            foreach (BaseItem item in items) Add(item);
        }

        protected override void InsertItem(int index, BaseItem item)
        {
            base.InsertItem(index, item);
            Changed?.Invoke(this, EventArgs.Empty);
        }

        protected override void RemoveItem(int index)
        {
            base.RemoveItem(index);
            Changed?.Invoke(this, EventArgs.Empty);
        }
    }

    /// <summary>An item of a bar: name, text, sub items and a Click event that the control showing it raises.</summary>
    public class BaseItem : Component
    {
        private readonly SubItemsCollection subItems = new SubItemsCollection();
        private string text = string.Empty;
        private bool enabled = true;
        private bool visible = true;

        /// <summary>Raised when the text, enabled or visible state changes, so that the control showing the item follows.</summary>
        internal event EventHandler Changed;

        public string Name { get; set; } = string.Empty;
        public virtual string Text { get { return text; } set { text = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool Enabled { get { return enabled; } set { enabled = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool Visible { get { return visible; } set { visible = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool GlobalItem { get; set; } = true;
        public SubItemsCollection SubItems { get { return subItems; } }

        public event EventHandler Click;

        /// <summary>Raises Click, as a click on the item's button does.</summary>
        public void RaiseClick()
        {
            if (Enabled) Click?.Invoke(this, EventArgs.Empty);
        }
    }

    public class ButtonItem : BaseItem
    {
        public Image Image { get; set; }
        public eButtonStyle ButtonStyle { get; set; }
        public eImagePosition ImagePosition { get; set; }
    }

    public class SideBarPanelItem : BaseItem
    {
        public bool FontBold { get; set; }
    }

    /// <summary>
    /// A side bar: one header button per panel; the sub items of the expanded panel are shown as buttons below
    /// its header. A header click expands its panel and raises the panel's Click, an item click the item's Click.
    /// </summary>
    public class SideBar : Panel
    {
        private readonly SubItemsCollection panels = new SubItemsCollection();
        private SideBarPanelItem expandedPanel;

        public SideBar()
        {
            panels.Changed += (s, e) =>
            {
                // The items of a panel are often added after the panel itself.
                foreach (BaseItem panel in panels)
                {
                    panel.SubItems.Changed -= OnPanelItemsChanged;
                    panel.SubItems.Changed += OnPanelItemsChanged;
                }
                Rebuild();
            };
        }

        private void OnPanelItemsChanged(object sender, EventArgs e)
        {
            Rebuild();
        }

        public SubItemsCollection Panels { get { return panels; } }
        /// <summary>
        /// Hiding the panel's BorderStyle keeps the value without drawing it, so the bar shows no
        /// border, and Style changes nothing; the DevComponents side bar paints its border and look
        /// from these.
        /// </summary>
        public new eBorderType BorderStyle { get; set; }
        public eDotNetBarStyle Style { get; set; }

        public SideBarPanelItem ExpandedPanel
        {
            get { return expandedPanel; }
            set { expandedPanel = value; Rebuild(); }
        }

        private void Rebuild()
        {
            SuspendLayout();
            Controls.Clear();
            // Docked to the top, the last added control stands uppermost: add from the bottom up.
            for (int p = panels.Count - 1; p >= 0; p--)
            {
                BaseItem panel = panels[p];
                if (panel == expandedPanel)
                {
                    for (int i = panel.SubItems.Count - 1; i >= 0; i--)
                        Controls.Add(CreateButton(panel.SubItems[i], false));
                }
                Controls.Add(CreateButton(panel, true));
            }
            ResumeLayout();
        }

        private Button CreateButton(BaseItem item, bool header)
        {
            Button button = new Button();
            button.Text = item.Text;
            button.Name = item.Name;
            button.Dock = DockStyle.Top;
            // As tall for the bar's font as a default button is for the default font (23 px for 13 px): Mono draws no
            // caption with less room around it.
            button.Height = Math.Max(button.Height, Font.Height + 10);
            button.Enabled = item.Enabled;
            button.Visible = item.Visible;
            ButtonItem buttonItem = item as ButtonItem;
            if (buttonItem != null && buttonItem.Image != null && buttonItem.ButtonStyle == eButtonStyle.ImageAndText)
            {
                button.Image = buttonItem.Image;
                // Only left and right are mapped: Top and Bottom put the image at the right of the
                // caption, where DevComponents places it above or below the text.
                button.ImageAlign = buttonItem.ImagePosition == eImagePosition.Left ? ContentAlignment.MiddleLeft : ContentAlignment.MiddleRight;
                button.Height = Math.Max(button.Height, buttonItem.Image.Height + 8);
            }
            if (header)
            {
                button.Font = new Font(Font, (item as SideBarPanelItem)?.FontBold == true ? FontStyle.Bold : FontStyle.Regular);
                button.Click += (s, e) => { ExpandedPanel = (SideBarPanelItem)item; item.RaiseClick(); };
            }
            else
            {
                button.Click += (s, e) => item.RaiseClick();
            }
            return button;
        }
    }

    /// <summary>The close and menu boxes of a super tab control's strip.</summary>
    public class SuperTabControlBox : BaseItem
    {
        public BaseItem CloseBox { get; } = new BaseItem();
        public BaseItem MenuBox { get; } = new BaseItem();
    }

    public class SuperTabItem : BaseItem
    {
        public Control AttachedControl { get; set; }
        public Font TabFont { get; set; }
        public Font SelectedTabFont { get; set; }
        /// <summary>
        /// The tab buttons centre their text whatever this alignment says; DevComponents aligns the
        /// tab's text by it.
        /// </summary>
        public eItemAlignment TextAlignment { get; set; }
    }

    public class SuperTabControlPanel : Panel
    {
        public SuperTabItem TabItem { get; set; }
    }

    /// <summary>
    /// A tab control: a strip of tab buttons over the panels; the selected tab's attached panel is shown.
    /// </summary>
    public class SuperTabControl : Panel, ISupportInitialize
    {
        private readonly SubItemsCollection tabs = new SubItemsCollection();
        private readonly FlowLayoutPanel strip = new FlowLayoutPanel();
        private int selectedTabIndex = -1;

        public SuperTabControl()
        {
            strip.Dock = DockStyle.Top;
            strip.AutoSize = true;
            Controls.Add(strip);
            tabs.Changed += (s, e) =>
            {
                // The texts of the tabs are often set after the tabs are added.
                foreach (BaseItem tab in tabs)
                {
                    tab.Changed -= OnTabChanged;
                    tab.Changed += OnTabChanged;
                }
                RebuildStrip();
            };
        }

        private void OnTabChanged(object sender, EventArgs e)
        {
            RebuildStrip();
        }

        public SubItemsCollection Tabs { get { return tabs; } }
        /// <summary>
        /// The close and menu boxes and tab reordering are stored but neither shown nor acted on,
        /// since the strip holds only tab buttons; in DevComponents the strip can show close and
        /// menu buttons and tabs can be dragged into a new order.
        /// </summary>
        public SuperTabControlBox ControlBox { get; } = new SuperTabControlBox();
        public bool ReorderTabsEnabled { get; set; }
        public Font TabFont { get; set; }
        public Font SelectedTabFont { get; set; }

        public int SelectedTabIndex
        {
            get { return selectedTabIndex; }
            set { selectedTabIndex = value; ShowSelected(); }
        }

        public SuperTabItem SelectedTab
        {
            get { return selectedTabIndex >= 0 && selectedTabIndex < tabs.Count ? tabs[selectedTabIndex] as SuperTabItem : null; }
        }

        public void BeginInit() { }

        public void EndInit() { ShowSelected(); }

        private void RebuildStrip()
        {
            strip.Controls.Clear();
            for (int i = 0; i < tabs.Count; i++)
            {
                int index = i;
                BaseItem tab = tabs[i];
                Button button = new Button();
                button.AutoSize = true;
                button.Text = tab.Text;
                button.Enabled = tab.Enabled;
                button.Visible = tab.Visible;
                button.Click += (s, e) => { SelectedTabIndex = index; tab.RaiseClick(); };
                strip.Controls.Add(button);
            }
            ShowSelected();
        }

        private void ShowSelected()
        {
            for (int i = 0; i < tabs.Count; i++)
            {
                SuperTabItem tab = tabs[i] as SuperTabItem;
                if (tab == null || tab.AttachedControl == null) continue;
                tab.AttachedControl.Visible = i == selectedTabIndex;
                if (i == selectedTabIndex) tab.AttachedControl.BringToFront();
                if (i < strip.Controls.Count)
                {
                    Font font = i == selectedTabIndex ? (tab.SelectedTabFont ?? SelectedTabFont) : (tab.TabFont ?? TabFont);
                    if (font != null) strip.Controls[i].Font = font;
                }
            }
        }
    }

    /// <summary>The look of an element: colours, borders, corners and padding.</summary>
    public class ElementStyle : Component
    {
        /// <summary>
        /// The stub's controls draw none of these values; DevComponents paints an element's
        /// background gradient, borders, corners and padding from them.
        /// </summary>
        public string Name { get; set; }
        public string Class { get; set; }
        public string Description { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public int BackColorGradientAngle { get; set; }
        public Color TextColor { get; set; }
        public Color BorderColor { get; set; }
        public eStyleBorderType BorderTop { get; set; }
        public eStyleBorderType BorderBottom { get; set; }
        public eStyleBorderType BorderLeft { get; set; }
        public eStyleBorderType BorderRight { get; set; }
        public int BorderTopWidth { get; set; }
        public int BorderBottomWidth { get; set; }
        public int BorderLeftWidth { get; set; }
        public int BorderRightWidth { get; set; }
        public eCornerType CornerType { get; set; }
        public int CornerDiameter { get; set; }
        public int PaddingTop { get; set; }
        public int PaddingBottom { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
    }

    /// <summary>The application-wide style of the bars; kept, not drawn.</summary>
    public class StyleManager : Component
    {
        public StyleManager() { }

        public StyleManager(IContainer container)
        {
            container?.Add(this);
        }

        public eStyle ManagerStyle { get; set; }
        public Metro.ColorTables.MetroColorGeneratorParameters MetroColorParameters { get; set; }
    }
}

namespace DevComponents.DotNetBar.Metro.ColorTables
{
    public struct MetroColorGeneratorParameters
    {
        public MetroColorGeneratorParameters(Color canvasColor, Color baseColor)
        {
            CanvasColor = canvasColor;
            BaseColor = baseColor;
        }

        public Color CanvasColor { get; set; }
        public Color BaseColor { get; set; }
    }
}

namespace DevComponents.DotNetBar.Controls
{
    /// <summary>An on/off switch: a push-like check box showing OnText/OffText in OnBackColor/OffBackColor.</summary>
    public class SwitchButton : CheckBox
    {
        private string onText = "ON";
        private string offText = "OFF";
        private Color onBackColor = SystemColors.Control;
        private Color offBackColor = SystemColors.Control;

        public SwitchButton()
        {
            Appearance = Appearance.Button;
            TextAlign = ContentAlignment.MiddleCenter;
            UpdateLook();
        }

        public event EventHandler ValueChanged;

        /// <summary>
        /// BackgroundStyle and Style are stored only and change nothing on screen, unlike
        /// DevComponents, which paints the switch with them.
        /// </summary>
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public eDotNetBarStyle Style { get; set; }
        public object ValueObject { get; set; }

        public bool Value
        {
            get { return Checked; }
            set { Checked = value; }
        }

        public string OnText { get { return onText; } set { onText = value; UpdateLook(); } }
        public string OffText { get { return offText; } set { offText = value; UpdateLook(); } }
        public Color OnBackColor { get { return onBackColor; } set { onBackColor = value; UpdateLook(); } }
        public Color OffBackColor { get { return offBackColor; } set { offBackColor = value; UpdateLook(); } }

        protected override void OnCheckedChanged(EventArgs e)
        {
            base.OnCheckedChanged(e);
            UpdateLook();
            ValueChanged?.Invoke(this, e);
        }

        private void UpdateLook()
        {
            Text = Checked ? onText : offText;
            BackColor = Checked ? onBackColor : offBackColor;
        }
    }
}
