// Stand-in for Infragistics.Win.UltraWinToolTip: tool tips (title and text) set per control, shown through the WinForms ToolTip.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolTip
{
    public class UltraToolTipInfo
    {
        public UltraToolTipInfo() { }

        public UltraToolTipInfo(string toolTipText, ToolTipImage toolTipImage, string toolTipTitle, DefaultableBoolean enabled)
        {
            ToolTipText = toolTipText;
            ToolTipImage = toolTipImage;
            ToolTipTitle = toolTipTitle;
            Enabled = enabled;
        }

        public string ToolTipText { get; set; }
        public string ToolTipTextFormatted { get; set; }
        public string ToolTipTitle { get; set; }
        /// <summary>
        /// ToolTipImage and Appearance are stored but never drawn, unlike the Infragistics tip,
        /// which shows its image.
        /// </summary>
        public ToolTipImage ToolTipImage { get; set; }
        public DefaultableBoolean Enabled { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();

        internal string ShownText { get { return string.IsNullOrEmpty(ToolTipText) ? ToolTipTextFormatted : ToolTipText; } }
    }

    public class UltraToolTipManager : Component
    {
        private readonly ToolTip toolTip = new ToolTip();
        private readonly Dictionary<Control, UltraToolTipInfo> infos = new Dictionary<Control, UltraToolTipInfo>();

        public UltraToolTipManager() { }
        public UltraToolTipManager(IContainer container) { container?.Add(this); }

        /// <summary>
        /// ContainingControl, DisplayStyle and Appearance are only stored here and change no tip.
        /// </summary>
        public Control ContainingControl { get; set; }
        public ToolTipDisplayStyle DisplayStyle { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public int InitialDelay { get { return toolTip.InitialDelay; } set { toolTip.InitialDelay = value; } }
        public int AutoPopDelay { get { return toolTip.AutoPopDelay; } set { toolTip.AutoPopDelay = value; } }

        /// <summary>The tool tip of <paramref name="control"/>; one is made when it has none.</summary>
        public UltraToolTipInfo GetUltraToolTip(Control control)
        {
            UltraToolTipInfo info;
            if (!infos.TryGetValue(control, out info))
            {
                info = new UltraToolTipInfo();
                infos[control] = info;
            }
            return info;
        }

        public void SetUltraToolTip(Control control, UltraToolTipInfo info)
        {
            if (info == null) { infos.Remove(control); toolTip.SetToolTip(control, null); return; }
            infos[control] = info;
            Apply(control, info);
        }

        public void ShowToolTip(Control control)
        {
            UltraToolTipInfo info = GetUltraToolTip(control);
            if (info.Enabled == DefaultableBoolean.False) return;
            toolTip.ToolTipTitle = info.ToolTipTitle ?? "";
            toolTip.Show(info.ShownText ?? "", control, new Point(0, control.Height));
        }

        public void ShowToolTip(Control control, Point location)
        {
            UltraToolTipInfo info = GetUltraToolTip(control);
            if (info.Enabled == DefaultableBoolean.False) return;
            toolTip.ToolTipTitle = info.ToolTipTitle ?? "";
            toolTip.Show(info.ShownText ?? "", control, control.PointToClient(location));
        }

        public void HideToolTip()
        {
            foreach (Control control in infos.Keys) toolTip.Hide(control);
        }

        private void Apply(Control control, UltraToolTipInfo info)
        {
            // The WinForms ToolTip has one title for all its controls, so the control applied last
            // sets the title every tip shows, whereas Infragistics keeps a title for each control.
            toolTip.ToolTipTitle = info.ToolTipTitle ?? "";
            toolTip.SetToolTip(control, info.Enabled == DefaultableBoolean.False ? null : info.ShownText);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) toolTip.Dispose();
            base.Dispose(disposing);
        }
    }
}
