// Stand-in for the Infragistics.Win.UltraWinEditors controls (check box, option set, text/combo/font editors, track bar,
// picture box, radio buttons), built on the matching System.Windows.Forms controls; they hold and report Value/Text.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
    /// <summary>
    /// Imitates the editor controls by deriving from the matching Windows Forms controls and
    /// mapping Value, Text and some style properties onto them, while properties such as
    /// UseOsThemes are only stored. The option set rebuilds its child radio buttons whenever its
    /// items change, and holds that back between BeginInit and EndInit. The combo editor refills
    /// its list whenever its items change. The text editor shows its buttons as child Button
    /// controls docked at its right. The picture box paints its own image, scaled and centred, in
    /// OnPaintBackground.
    /// </summary>
    public class UltraCheckEditor : CheckBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        private Appearance appearance = new Appearance();

        public UltraCheckEditor()
        {
            CheckedChanged += (s, e) => CheckedValueChanged?.Invoke(this, EventArgs.Empty);
        }

        public event EventHandler CheckedValueChanged;

        public Appearance Appearance { get { return appearance; } set { appearance = value ?? new Appearance(); appearance.ApplyTo(this); } }
        public Color BackColorInternal { get { return BackColor; } set { BackColor = value; } }
        public DefaultableBoolean UseOsThemes { get; set; }
        public bool UseAppStyling { get; set; }
    }


    public class UltraRadioButtonGroupManager : Component, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        public UltraRadioButtonGroupManager() { }
        public UltraRadioButtonGroupManager(IContainer container) { container?.Add(this); }
    }

    public class UltraRadioButton : RadioButton, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        public Color BackColorInternal { get { return BackColor; } set { BackColor = value; } }
        public UltraRadioButtonGroupManager GroupManager { get; set; }
        public Appearance HotTrackingAppearance { get; set; } = new Appearance();
        public Appearance Appearance { get; set; } = new Appearance();
        public DefaultableBoolean UseOsThemes { get; set; }
    }

    /// <summary>A group of option (radio) buttons, one per item; Value is the checked item's data value.</summary>
    public class UltraOptionSet : Panel, ISupportInitialize
    {
        private readonly ValueListItemsCollection items = new ValueListItemsCollection();
        private int checkedIndex = -1;
        private int initCount;
        private int spacingVertical;
        private int spacingHorizontal;
        private Point itemOrigin;
        private bool building;

        public UltraOptionSet()
        {
            items.Changed += (s, e) => Rebuild();
        }

        public event EventHandler ValueChanged;

        public ValueListItemsCollection Items { get { return items; } }
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance ItemAppearance { get; set; } = new Appearance();
        public Color BackColorInternal { get { return BackColor; } set { BackColor = value; } }
        public new UIElementBorderStyle BorderStyle { get; set; }
        public int ItemSpacingVertical { get { return spacingVertical; } set { spacingVertical = value; Rebuild(); } }
        public int ItemSpacingHorizontal { get { return spacingHorizontal; } set { spacingHorizontal = value; Rebuild(); } }
        public Point ItemOrigin { get { return itemOrigin; } set { itemOrigin = value; Rebuild(); } }
        public int TextIndentation { get; set; }
        public DefaultableBoolean UseFlatMode { get; set; }
        public bool ReadOnly { get; set; }
        public object GlyphInfo { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
        public bool UseAppStyling { get; set; }

        public int CheckedIndex
        {
            get { return checkedIndex; }
            set
            {
                // the designer sets it before it adds the items: kept until EndInit
                if (initCount == 0 && (value < -1 || value >= items.Count)) value = -1;
                if (checkedIndex == value) return;
                checkedIndex = value;
                ShowChecked();
                ValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public ValueListItem CheckedItem
        {
            get { return checkedIndex >= 0 && checkedIndex < items.Count ? items[checkedIndex] : null; }
            set { CheckedIndex = value == null ? -1 : items.IndexOf(value); }
        }

        public object Value
        {
            get { return CheckedItem?.DataValue; }
            set
            {
                ValueListItem item = items.ValueListItemFromValue(value);
                CheckedIndex = item == null ? -1 : items.IndexOf(item);
            }
        }

        public override string Text { get { return CheckedItem?.DisplayText ?? ""; } set { } }

        public void BeginInit() { initCount++; }
        public void EndInit() { if (initCount > 0) initCount--; if (initCount == 0 && (checkedIndex < -1 || checkedIndex >= items.Count)) checkedIndex = -1; Rebuild(); }

        private void Rebuild()
        {
            if (initCount > 0) return;
            building = true;
            SuspendLayout();
            try
            {
                foreach (Control c in Controls) c.Dispose();
                Controls.Clear();
                int x = itemOrigin.X, y = itemOrigin.Y;
                for (int i = 0; i < items.Count; i++)
                {
                    int index = i;
                    var radio = new RadioButton
                    {
                        Text = items[i].DisplayText,
                        AutoSize = true,
                        Location = new Point(x, y),
                        Enabled = items[i].Enabled,
                        Checked = i == checkedIndex,
                        BackColor = Color.Transparent,
                    };
                    radio.CheckedChanged += (s, e) => { if (!building && radio.Checked && !ReadOnly) CheckedIndex = index; else if (ReadOnly) ShowChecked(); };
                    Controls.Add(radio);
                    // Mono leaves an AutoSize radio added here at its default 104 x 24, over the next item
                    radio.Size = radio.PreferredSize;
                    if (spacingHorizontal > 0 && spacingVertical == 0) x += radio.PreferredSize.Width + spacingHorizontal;
                    else y += radio.PreferredSize.Height + spacingVertical;
                }
            }
            finally { ResumeLayout(); building = false; }
        }

        private void ShowChecked()
        {
            building = true;
            try
            {
                for (int i = 0; i < Controls.Count; i++)
                    if (Controls[i] is RadioButton radio) radio.Checked = i == checkedIndex;
            }
            finally { building = false; }
        }
    }

    /// <summary>A text box that reports Value and can carry drop-down buttons at its right.</summary>
    public class UltraTextEditor : TextBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        private Appearance appearance = new Appearance();

        public UltraTextEditor()
        {
            ButtonsRight = new EditorButtonsCollection(this);
            ButtonsRight.Changed += (s, e) => ShowButtons();
            TextChanged += (s, e) => ValueChanged?.Invoke(this, EventArgs.Empty);
        }

        public event EventHandler ValueChanged;
        public event BeforeEditorButtonDropDownEventHandler BeforeEditorButtonDropDown;

        public EditorButtonsCollection ButtonsRight { get; }
        public Appearance Appearance { get { return appearance; } set { appearance = value ?? new Appearance(); appearance.ApplyTo(this); } }
        public bool ShowOverflowIndicator { get; set; }
        public ScrollBars Scrollbars { get { return ScrollBars; } set { ScrollBars = value; } }
        public bool UseAppStyling { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
        public new UIElementBorderStyle BorderStyle { get; set; }

        public object Value { get { return Text; } set { Text = value == null ? "" : value.ToString(); } }

        public void CloseEditorButtonDropDowns()
        {
            foreach (EditorButtonBase button in ButtonsRight)
                if (button is DropDownEditorButton dropDown) dropDown.CloseUp();
        }

        private void ShowButtons()
        {
            foreach (Control c in Controls) c.Dispose();
            Controls.Clear();
            foreach (EditorButtonBase editorButton in ButtonsRight)
            {
                EditorButtonBase current = editorButton;
                var button = new Button { Text = current is DropDownEditorButton ? "▾" : "…", Dock = DockStyle.Right, Width = 18, Cursor = Cursors.Default, FlatStyle = FlatStyle.Flat, TabStop = false };
                button.FlatAppearance.BorderSize = 0;
                button.Click += (s, e) => OnButtonClick(current);
                Controls.Add(button);
            }
        }

        private void OnButtonClick(EditorButtonBase button)
        {
            if (!button.Enabled) return;
            if (button is DropDownEditorButton dropDown)
            {
                var args = new BeforeEditorButtonDropDownEventArgs(dropDown, this);
                BeforeEditorButtonDropDown?.Invoke(this, args);
                if (!args.Cancel) dropDown.DropDown();
            }
        }
    }

    /// <summary>A combo box whose items are ValueListItems; Value is the selected item's data value.</summary>
    public class UltraComboEditor : ComboBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        private readonly ValueListItemsCollection items = new ValueListItemsCollection();
        private DropDownStyle dropDownStyle;
        private bool filling;

        public UltraComboEditor()
        {
            items.Changed += (s, e) => Fill();
        }

        public event EventHandler ValueChanged;
        public event EventHandler SelectionChanged;

        public new ValueListItemsCollection Items { get { return items; } }
        public Appearance Appearance { get; set; } = new Appearance();
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public bool UseAppStyling { get; set; }
        public ValueListSortStyle SortStyle { get; set; }

        public new DropDownStyle DropDownStyle
        {
            get { return dropDownStyle; }
            set { dropDownStyle = value; base.DropDownStyle = value == DropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
        }

        public new ValueListItem SelectedItem
        {
            get { return SelectedIndex >= 0 && SelectedIndex < items.Count ? items[SelectedIndex] : null; }
            set { SelectedIndex = value == null ? -1 : items.IndexOf(value); }
        }

        public object Value
        {
            get { ValueListItem item = SelectedItem; return item != null ? item.DataValue : (object)Text; }
            set
            {
                ValueListItem item = items.ValueListItemFromValue(value);
                if (item != null) SelectedIndex = items.IndexOf(item);
                else { SelectedIndex = -1; if (base.DropDownStyle != ComboBoxStyle.DropDownList) Text = value == null ? "" : value.ToString(); }
            }
        }

        private void Fill()
        {
            filling = true;
            try
            {
                object selected = SelectedIndex >= 0 && SelectedIndex < base.Items.Count ? base.Items[SelectedIndex] : null;
                base.Items.Clear();
                foreach (ValueListItem item in items) base.Items.Add(item);
                if (selected is ValueListItem old && items.Contains(old)) SelectedIndex = items.IndexOf(old);
            }
            finally { filling = false; }
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            if (filling) return;
            SelectionChanged?.Invoke(this, EventArgs.Empty);
            ValueChanged?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (!filling && SelectedIndex < 0) ValueChanged?.Invoke(this, EventArgs.Empty);
        }
    }

    /// <summary>A combo box listing the installed font families; Value is the chosen name.</summary>
    public class UltraFontNameEditor : ComboBox, ISupportInitialize
    {
        private DropDownStyle dropDownStyle;

        public void BeginInit() { }
        public void EndInit() { }

        public new DropDownStyle DropDownStyle
        {
            get { return dropDownStyle; }
            set { dropDownStyle = value; base.DropDownStyle = value == DropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
        }

        public UltraFontNameEditor()
        {
            foreach (FontFamily family in FontFamily.Families) Items.Add(family.Name);
            TextChanged += (s, e) => ValueChanged?.Invoke(this, EventArgs.Empty);
        }

        public event EventHandler ValueChanged;

        public object Value { get { return Text; } set { Text = value == null ? "" : value.ToString(); } }
    }

    /// <summary>A track bar with double bounds and a boxed value.</summary>
    public class UltraTrackBar : TrackBar
    {
        public int MinValue { get { return Minimum; } set { Minimum = value; } }
        public int MaxValue { get { return Maximum; } set { Maximum = value; } }
        public object ValueObject { get { return Value; } set { Value = Convert.ToInt32(value); } }
    }

    /// <summary>
    /// A picture box that draws its Image (or DefaultImage when there is none) centred, scaled by ScaleImage
    /// (Never: actual size, OnlyWhenNeeded: shrunk to fit when larger, Always: fitted to the box) and, with
    /// MaintainAspectRatio, keeping the image's width/height ratio; ImageTransparentColor is drawn see-through.
    /// </summary>
    public class UltraPictureBox : PictureBox
    {
        private Appearance appearance = new Appearance();
        private Image image;
        private Image defaultImage;
        private Color imageTransparentColor = Color.Transparent;
        private ScaleImage scaleImage = ScaleImage.OnlyWhenNeeded;
        private bool maintainAspectRatio = true;

        public UltraPictureBox()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
        }

        public Appearance Appearance { get { return appearance; } set { appearance = value ?? new Appearance(); if (appearance.Image is Image img) Image = img; } }
        public Color BorderShadowColor { get; set; }

        public new UIElementBorderStyle BorderStyle
        {
            get { return base.BorderStyle == System.Windows.Forms.BorderStyle.None ? UIElementBorderStyle.None : UIElementBorderStyle.Solid; }
            set { base.BorderStyle = value == UIElementBorderStyle.None || value == UIElementBorderStyle.Default ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle; }
        }

        /// <summary>The image shown; drawn by this control (the base picture box holds none).</summary>
        public new Image Image { get { return image; } set { image = value; Invalidate(); } }
        public Image DefaultImage { get { return defaultImage; } set { defaultImage = value; Invalidate(); } }
        public Color ImageTransparentColor { get { return imageTransparentColor; } set { imageTransparentColor = value; Invalidate(); } }
        public ScaleImage ScaleImage { get { return scaleImage; } set { scaleImage = value; Invalidate(); } }
        public bool MaintainAspectRatio { get { return maintainAspectRatio; } set { maintainAspectRatio = value; Invalidate(); } }
        public DefaultableBoolean UseOsThemes { get; set; }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            base.OnPaintBackground(e);
            Image shown = image ?? defaultImage;
            if (shown == null) return;
            Rectangle target = ImageBounds(shown.Size, ClientRectangle);
            if (target.Width <= 0 || target.Height <= 0) return;
            if (imageTransparentColor.IsEmpty || imageTransparentColor.A == 0)
            {
                e.Graphics.DrawImage(shown, target);
                return;
            }
            using (var attributes = new System.Drawing.Imaging.ImageAttributes())
            {
                attributes.SetColorKey(imageTransparentColor, imageTransparentColor);
                e.Graphics.DrawImage(shown, target, 0, 0, shown.Width, shown.Height, GraphicsUnit.Pixel, attributes);
            }
        }

        /// <summary>Where an image of <paramref name="size"/> is drawn in <paramref name="area"/>.</summary>
        private Rectangle ImageBounds(Size size, Rectangle area)
        {
            if (size.Width <= 0 || size.Height <= 0) return Rectangle.Empty;
            bool tooBig = size.Width > area.Width || size.Height > area.Height;
            bool scale = scaleImage == ScaleImage.Always || ((scaleImage == ScaleImage.OnlyWhenNeeded || scaleImage == ScaleImage.Default) && tooBig);
            int w = size.Width, h = size.Height;
            if (scale)
            {
                if (maintainAspectRatio)
                {
                    double factor = Math.Min((double)area.Width / size.Width, (double)area.Height / size.Height);
                    w = (int)Math.Round(size.Width * factor);
                    h = (int)Math.Round(size.Height * factor);
                }
                else
                {
                    w = area.Width;
                    h = area.Height;
                }
            }
            return new Rectangle(area.X + (area.Width - w) / 2, area.Y + (area.Height - h) / 2, w, h);
        }
    }
}
