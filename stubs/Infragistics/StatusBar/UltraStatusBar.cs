// Stand-in for Infragistics.Win.UltraWinStatusBar: a status bar of keyed panels, built on the WinForms StatusStrip
// (a text panel is a ToolStripStatusLabel, a control container panel hosts its control).
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinStatusBar
{
    public enum PanelSizingMode { Default, Fixed, Automatic, Spring }
    public enum PanelStyle { Default, Text, Standard, ControlContainer }

    public class UltraStatusPanel : KeyedSubObjectBase
    {
        private string text = "";
        private PanelSizingMode sizingMode;
        private int width = 100;
        private bool visible = true;
        private Control control;
        private string toolTipText;
        internal UltraStatusBar bar;
        internal ToolStripItem item;

        public UltraStatusPanel() { }
        public UltraStatusPanel(PanelStyle style) { Style = style; }

        public PanelStyle Style { get; set; }
        /// <summary>
        /// Appearance, BorderStyle, MinWidth and WrapText are only stored and change nothing shown,
        /// unlike the Infragistics panel, which draws and sizes by them.
        /// </summary>
        public Appearance Appearance { get; set; } = new Appearance();
        public UIElementBorderStyle BorderStyle { get; set; }
        public int MinWidth { get; set; }
        public bool WrapText { get; set; }
        public string Text { get { return text; } set { text = value ?? ""; Update(); } }
        public PanelSizingMode SizingMode { get { return sizingMode; } set { sizingMode = value; Update(); } }
        public int Width { get { return width; } set { width = value; Update(); } }
        public bool Visible { get { return visible; } set { visible = value; Update(); } }
        public string ToolTipText { get { return toolTipText; } set { toolTipText = value; Update(); } }
        public Control Control { get { return control; } set { control = value; bar?.Rebuild(); } }
        public int Index { get { return bar == null ? -1 : bar.Panels.IndexOf(this); } }

        internal ToolStripItem CreateItem()
        {
            if (Style == PanelStyle.ControlContainer && control != null)
            {
                control.Parent?.Controls.Remove(control);
                item = new ToolStripControlHost(control);
            }
            else item = new ToolStripStatusLabel { TextAlign = ContentAlignment.MiddleLeft, BorderSides = ToolStripStatusLabelBorderSides.All, BorderStyle = Border3DStyle.SunkenOuter };
            Update();
            return item;
        }

        private void Update()
        {
            if (item == null) return;
            if (!(item is ToolStripControlHost)) item.Text = text;
            item.ToolTipText = toolTipText;
            item.Available = visible;
            if (item is ToolStripStatusLabel label) label.Spring = sizingMode == PanelSizingMode.Spring;
            if (sizingMode != PanelSizingMode.Spring && sizingMode != PanelSizingMode.Automatic) { item.AutoSize = false; item.Width = width; }
            else item.AutoSize = true;
        }
    }

    public class StatusPanelsCollection : KeyedList<UltraStatusPanel>
    {
        private readonly UltraStatusBar bar;

        internal StatusPanelsCollection(UltraStatusBar bar) { this.bar = bar; }

        public UltraStatusPanel Add(PanelStyle style) { var panel = new UltraStatusPanel(style); Add(panel); return panel; }
        public UltraStatusPanel Add(string key) { var panel = new UltraStatusPanel { Key = key }; Add(panel); return panel; }
        public UltraStatusPanel Add(string key, PanelStyle style) { var panel = new UltraStatusPanel(style) { Key = key }; Add(panel); return panel; }

        protected override void OnAdded(UltraStatusPanel item) { item.bar = bar; }
        protected override void OnRemoved(UltraStatusPanel item) { item.bar = null; }
        protected override void OnChanged() { bar.Rebuild(); }
    }

    public class UltraStatusBar : StatusStrip, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { Rebuild(); }

        public UltraStatusBar() { Panels = new StatusPanelsCollection(this); }

        public StatusPanelsCollection Panels { get; }
        /// <summary>
        /// BorderStyle, UseAppStyling and WrapText are only stored here; the Infragistics bar
        /// applies them.
        /// </summary>
        public UIElementBorderStyle BorderStyle { get; set; }
        public bool UseAppStyling { get; set; }
        public DefaultableBoolean WrapText { get; set; }
        public bool ShowToolTips { get { return ShowItemToolTips; } set { ShowItemToolTips = value; } }

        internal void Rebuild()
        {
            SuspendLayout();
            Items.Clear();
            foreach (UltraStatusPanel panel in Panels) Items.Add(panel.CreateItem());
            ResumeLayout(true);
        }
    }
}
