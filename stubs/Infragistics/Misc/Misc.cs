// Stand-in for the Infragistics.Win.Misc controls (button, label, group boxes, panels, popup container, drop-down button),
// built on System.Windows.Forms.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.Misc
{
    /// <summary>
    /// Maps the Infragistics.Win.Misc controls onto plain WinForms controls. An appearance is
    /// copied onto its control only when an Appearance object is assigned, and popups are hosted in
    /// a ToolStripDropDown. Most style, theme and border properties are stored without effect,
    /// whereas the Infragistics controls draw themselves and apply these settings.
    /// </summary>
    public enum GroupBoxBorderStyle { Default, None, RectangularSolid, Rounded, RoundedSolid, RoundedSolidBorder, RoundedRaisedInner, Etched }
    public enum GroupBoxExpansionIndicator { Default, None, CheckBox }
    public enum GroupBoxHeaderPosition { Default, TopOnBorder, TopInsideBorder, TopOutsideBorder }
    public enum GroupBoxViewStyle { Default, Office2000, Office2003, Office2007, OutlookGroup }
    public enum SplitButtonDisplayStyle { Default, DropDownButtonOnly, DropDownWithinButton }

    public class UltraButton : Button
    {
        private Appearance appearance = new Appearance();

        /// <summary>Colours, font and image of the button.</summary>
        public Appearance Appearance
        {
            // Changes made to the returned Appearance object are not shown until an Appearance is
            // assigned again, unlike Infragistics, where editing an appearance's properties
            // updates the control.
            get { return appearance; }
            set
            {
                appearance = value ?? new Appearance();
                appearance.ApplyTo(this);
                Image image = appearance.GetImage(ImageList);
                if (image != null) { Image = image; TextImageRelation = TextImageRelation.ImageBeforeText; }
            }
        }

        public bool AcceptsFocus { get { return GetStyle(ControlStyles.Selectable); } set { SetStyle(ControlStyles.Selectable, value); } }
        public UIElementButtonStyle ButtonStyle { get; set; }
        public Size ImageSize { get; set; }
        public Color ImageTransparentColor { get; set; }
        public DefaultableBoolean UseHotTracking { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
        public bool UseAppStyling { get; set; }
        public bool WrapText { get; set; } = true;
    }

    public class UltraLabel : Label
    {
        private Appearance appearance = new Appearance();

        public Appearance Appearance
        {
            get { return appearance; }
            set
            {
                appearance = value ?? new Appearance();
                appearance.ApplyTo(this);
                Image image = appearance.GetImage(ImageList);
                if (image != null) { Image = image; ImageAlign = ContentAlignment.MiddleLeft; }
                TextAlign = ToAlignment(appearance.TextHAlign, appearance.TextVAlign, TextAlign);
            }
        }

        public UIElementBorderStyle BorderStyleOuter
        {
            get { return BorderStyle == BorderStyle.None ? UIElementBorderStyle.None : UIElementBorderStyle.Solid; }
            // Every style other than None and Default becomes a single fixed border in this stub,
            // while Infragistics draws each style, such as raised or inset.
            set { BorderStyle = value == UIElementBorderStyle.None || value == UIElementBorderStyle.Default ? BorderStyle.None : BorderStyle.FixedSingle; }
        }

        public bool UseAppStyling { get; set; }
        public bool WrapText { get; set; } = true;

        internal static ContentAlignment ToAlignment(HAlign h, VAlign v, ContentAlignment current)
        {
            if (h == HAlign.Default && v == VAlign.Default) return current;
            int col = h == HAlign.Center ? 1 : h == HAlign.Right ? 2 : 0;
            int row = v == VAlign.Middle ? 1 : v == VAlign.Bottom ? 2 : 0;
            var table = new[,] {
                { ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight },
                { ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight },
                { ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight } };
            return table[row, col];
        }
    }

    public class UltraGroupBox : GroupBox, ISupportInitialize
    {
        private Appearance appearance = new Appearance();

        public Appearance Appearance { get { return appearance; } set { appearance = value ?? new Appearance(); appearance.ApplyTo(this); } }
        public Appearance HeaderAppearance { get; set; } = new Appearance();
        public Appearance ContentAreaAppearance { get; set; } = new Appearance();
        public Color BackColorInternal { get { return BackColor; } set { BackColor = value; } }
        public GroupBoxBorderStyle BorderStyle { get; set; }
        public UIElementBorderStyle HeaderBorderStyle { get; set; }
        public GroupBoxHeaderPosition HeaderPosition { get; set; }
        public GroupBoxViewStyle ViewStyle { get; set; }
        public bool SupportThemes { get; set; }
        public bool UseMnemonic { get; set; } = true;
        public DefaultableBoolean UseOsThemes { get; set; }
        public bool UseAppStyling { get; set; }
        public Size ExpandedSize { get; set; }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class UltraExpandableGroupBoxPanel : Panel
    {
    }

    /// <summary>A group box that folds down to its header; ExpandedSize is its size when open.</summary>
    public class UltraExpandableGroupBox : UltraGroupBox
    {
        private bool expanded = true;
        private Size expandedSize;
        private const int CollapsedHeight = 20;

        public UltraExpandableGroupBox()
        {
        }

        public event CancelEventHandler ExpandedStateChanging;
        public event EventHandler ExpandedStateChanged;

        public GroupBoxExpansionIndicator ExpansionIndicator { get; set; }

        public new Size ExpandedSize
        {
            get { return expandedSize.IsEmpty ? Size : expandedSize; }
            set { expandedSize = value; if (expanded) Size = value; }
        }

        public bool Expanded
        {
            get { return expanded; }
            set
            {
                if (expanded == value) return;
                var args = new CancelEventArgs();
                ExpandedStateChanging?.Invoke(this, args);
                if (args.Cancel) return;
                if (expanded) expandedSize = Size;
                expanded = value;
                foreach (Control child in Controls) child.Visible = value;
                Size = value ? ExpandedSize : new Size(Width, CollapsedHeight);
                ExpandedStateChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (e.Y < CollapsedHeight) Expanded = !Expanded;
        }
    }

    /// <summary>A panel whose children live in its ClientArea.</summary>
    public class UltraPanel : Panel
    {
        private Appearance appearance = new Appearance();

        public UltraPanel()
        {
            ClientArea = new Panel { Dock = DockStyle.Fill, BackColor = Color.Transparent };
            Controls.Add(ClientArea);
        }

        public Panel ClientArea { get; }
        public Appearance Appearance { get { return appearance; } set { appearance = value ?? new Appearance(); appearance.ApplyTo(this); } }
        /// <summary>
        /// Stored only, so no border is drawn for it here, unlike Infragistics, which draws the
        /// chosen border.
        /// </summary>
        public new UIElementBorderStyle BorderStyle { get; set; }
        public bool UseAppStyling { get; set; }
    }

    /// <summary>Shows a control in a drop-down popup.</summary>
    public class UltraPopupControlContainer : Component
    {
        private ToolStripDropDown dropDown;

        public UltraPopupControlContainer() { }
        public UltraPopupControlContainer(IContainer container) { container?.Add(this); }

        public event CancelEventHandler Opening;
        public event EventHandler Opened;
        public event EventHandler Closed;

        public Control PopupControl { get; set; }

        public void Show() { Show(Cursor.Position); }

        public void Show(Control owner) { Show(owner == null ? Cursor.Position : owner.PointToScreen(new Point(0, owner.Height))); }

        public void Show(Point screenLocation)
        {
            // an Opening handler may make the popup control on its first open
            var args = new CancelEventArgs();
            Opening?.Invoke(this, args);
            if (args.Cancel || PopupControl == null) return;
            Close();
            if (PopupControl.Parent != null) PopupControl.Parent.Controls.Remove(PopupControl);
            dropDown = new ToolStripDropDown { Padding = Padding.Empty };
            var host = new ToolStripControlHost(PopupControl) { Margin = Padding.Empty, Padding = Padding.Empty, AutoSize = false, Size = PopupControl.Size };
            dropDown.Items.Add(host);
            // not finalized: Mono's host would dispose the popup control on the finalizer thread, after the window system
            GC.SuppressFinalize(host);
            GC.SuppressFinalize(dropDown);
            dropDown.Closed += (s, e) => Closed?.Invoke(this, EventArgs.Empty);
            dropDown.Show(screenLocation);
            Opened?.Invoke(this, EventArgs.Empty);
        }

        public void Close()
        {
            if (dropDown != null && dropDown.Visible) dropDown.Close();
        }
    }

    /// <summary>A button that opens a popup (a popup container, or a context menu) below itself.</summary>
    public class UltraDropDownButton : UltraButton
    {
        public event EventHandler ClosedUp;

        public object PopupItem { get; set; }
        public SplitButtonDisplayStyle Style { get; set; }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            // Any click drops the popup down once PopupItem is set, whatever the Style. In
            // Infragistics, the split styles open it only from the drop-down arrow, and a click on
            // the button part raises just Click.
            if (Style == SplitButtonDisplayStyle.DropDownButtonOnly || PopupItem != null) DropDown();
        }

        public void DropDown()
        {
            Point below = PointToScreen(new Point(0, Height));
            if (PopupItem is UltraPopupControlContainer container)
            {
                EventHandler closed = null;
                closed = (s, e) => { container.Closed -= closed; ClosedUp?.Invoke(this, EventArgs.Empty); };
                container.Closed += closed;
                container.Show(below);
            }
            else if (PopupItem is ContextMenuStrip menu)
            {
                ToolStripDropDownClosedEventHandler closed = null;
                closed = (s, e) => { menu.Closed -= closed; ClosedUp?.Invoke(this, EventArgs.Empty); };
                menu.Closed += closed;
                menu.Show(below);
            }
        }

        public void CloseUp()
        {
            if (PopupItem is UltraPopupControlContainer container) container.Close();
            else if (PopupItem is ContextMenuStrip menu) menu.Close();
        }
    }
}
