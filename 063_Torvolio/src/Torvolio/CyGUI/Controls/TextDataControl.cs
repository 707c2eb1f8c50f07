/*
 * Edits one TextData object through a panel of font, colour, style, size and alignment controls.
 * Assigning Data copies the object's fields into the controls. After that, each control's change
 * handler writes its value back into the same TextData instance and raises DataChanged carrying
 * that instance. Text height comes either from the combo (fixed sizes or typed text) or, when the
 * scaled box is checked, from a world-height editor; only one of the two is enabled at a time. The
 * m_updating flag silences handlers while the code itself sets alignment buttons or the combo
 * selection, so those changes are not handled as user edits.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Infragistics.Win.UltraWinEditors;
using Torvolio.CyGUI.Controls.ColorSelection;
using System.Collections.Generic;

namespace Torvolio.CyGUI.Controls
{
    public class TextDataControl : UserControl
    {
        #region data types
        /// <summary>
        /// One entry of the height combo. Text is the label the combo displays through ToString,
        /// and Size is the number written to TextData.Height when the entry is picked.
        /// UpdateHeightCombo matches entries back to Height by Size.
        /// </summary>
        private class HeightOption
        {
            private string m_text;
            private float m_size;

            public HeightOption(string text, float size)
            {
                m_text = text;
                m_size = size;
            }
            public override string ToString()
            {
                return m_text;
            }
            public string Text
            {
                get { return m_text; }
            }
            public float Size
            {
                get { return m_size; }
            }
        }
        #endregion

        #region private fields

        /// <summary>
        /// The object being edited. The handlers dereference it without a null check, so Data must
        /// be given a non-null value before the user can touch any control.
        /// </summary>
        private TextData m_textData;
        /// <summary>
        /// Set while the code itself changes alignment buttons or the combo selection. The handlers
        /// raised by those changes return at once instead of writing back and raising DataChanged.
        /// </summary>
        private bool m_updating;
        /// <summary>
        /// Decimal separator that typed heights are normalised to. The constructor replaces it with
        /// the current culture's separator, which is also what Convert.ToSingle uses when parsing.
        /// </summary>
        private string m_decimalSeparatorText = ".";
        private System.ComponentModel.IContainer m_components;
        private System.Windows.Forms.GroupBox grpFontStyle;
        private UltraFontNameEditor fontNameEditor;
        private ColorSelector colorSelector;
        private System.Windows.Forms.GroupBox grpFontSize;
        private NumericEditor numWorldHeight;
        private System.Windows.Forms.CheckBox chkScaled;
        private System.Windows.Forms.ComboBox cboHeight;
        private System.Windows.Forms.Panel toolStripPanel;
        private System.Windows.Forms.ToolStrip toolStrip;
        private System.Windows.Forms.ToolStripButton toolBold;
        private System.Windows.Forms.ToolStripButton toolItalic;
        private System.Windows.Forms.ToolStripButton toolUnderline;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator;
        private System.Windows.Forms.ToolStripButton textHAlignLeft;
        private System.Windows.Forms.ToolStripButton textHAlignCenter;
        private System.Windows.Forms.ToolStripButton textHAlignRight;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton textVAlignTop;
        private System.Windows.Forms.ToolStripButton textVAlignCenter;
        private System.Windows.Forms.ToolStripButton textVAlignBottom;
        #endregion private fields

        #region init
        public TextDataControl()
        {
            InitializeComponent();

            // fixed standard text heights.
            cboHeight.Items.Add(new HeightOption("1.2 mm", 1.2f));
            cboHeight.Items.Add(new HeightOption("1.8 mm", 1.8f));
            cboHeight.Items.Add(new HeightOption("2.5 mm", 2.5f));
            cboHeight.Items.Add(new HeightOption("3.5 mm", 3.5f));
            cboHeight.Items.Add(new HeightOption("5.0 mm", 5.0f));
            cboHeight.Items.Add(new HeightOption("7.0 mm", 7.0f));
            cboHeight.Items.Add(new HeightOption("10.0 mm", 10.0f));
            cboHeight.Items.Add(new HeightOption("14.0 mm", 14.0f));
            cboHeight.Items.Add(new HeightOption("20.0 mm", 20.0f));

            m_decimalSeparatorText = Application.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (m_components != null))
            {
                m_components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion init

        #region events

        /// <summary>
        /// Occurs when the user changed the text settings.
        /// </summary>
        [Description("Occurs when the user changed the text settings.")]
        public event TextDataChangedEventHandler DataChanged;

        #endregion events

        #region public properties

        /// <summary>
        /// Setting a non-null value pushes every field into the controls; a null value is stored
        /// but leaves the controls as they were. Assigning the checkboxes and toolstrip buttons
        /// raises their CheckedChanged handlers when the state differs, and those handlers write
        /// the same value back into the object.
        /// </summary>
        public TextData Data
        {
            get { return m_textData; }
            set
            {
                m_textData = value;
                if (m_textData != null)
                {
                    fontNameEditor.Value = m_textData.FamilyName;
                    colorSelector.Color = m_textData.Color;
                    toolBold.Checked = m_textData.Bold;
                    toolItalic.Checked = m_textData.Italic;
                    toolUnderline.Checked = m_textData.Underline;
                    chkScaled.Checked = m_textData.Scaled;
                    UpdateHeightCombo();
                    numWorldHeight.Value = m_textData.WorldHeight;
                    // Runs after chkScaled is assigned, so the enabled state follows Scaled even
                    // when the checkbox did not change and its handler did not run.
                    UpdateHeightEnabled();
                    updateFontAlignment();
                    updateTextVerticalAlignment();
                }
            }
        }

        /// <summary>
        /// The getter reads back only the left-align button's state; the setter enables or disables
        /// all six alignment buttons together.
        /// </summary>
        [Browsable(false)]
        public bool TextPositionControlsEnabled
        {
            get { return textHAlignLeft.Enabled; }
            set
            {
                textHAlignCenter.Enabled = value;
                textHAlignLeft.Enabled = value;
                textHAlignRight.Enabled = value;
                textVAlignBottom.Enabled = value;
                textVAlignCenter.Enabled = value;
                textVAlignTop.Enabled = value;
            }
        }

        #endregion public properties

        #region event calls
        /// <summary>
        /// Raises DataChanged only when there is a subscriber. Every caller passes the control's
        /// own m_textData, so receivers get the edited object itself.
        /// </summary>
        protected virtual void FireTextDataChanged(TextDataChangedEventArgs e)
        {
            if (DataChanged != null) DataChanged(this, e);
        }
        #endregion event calls

        #region private methods
        private void fontNameEditor_ValueChanged(object sender, EventArgs e)
        {
            m_textData.FamilyName = (string)fontNameEditor.Value;
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
        }

        private void colorSelector_ColorChanged(object sender, EventArgs e)
        {
            m_textData.Color = colorSelector.Color;
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
        }

        private void toolBold_CheckedChanged(object sender, EventArgs e)
        {
            m_textData.Bold = toolBold.Checked;
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
        }

        private void toolItalic_CheckedChanged(object sender, EventArgs e)
        {
            m_textData.Italic = toolItalic.Checked;
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
        }

        private void toolUnderline_CheckedChanged(object sender, EventArgs e)
        {
            m_textData.Underline = toolUnderline.Checked;
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
        }

        /// <summary>
        /// Besides storing Scaled, this switches which height input is enabled before announcing
        /// the change.
        /// </summary>
        private void chkScaled_CheckedChanged(object sender, EventArgs e)
        {
            m_textData.Scaled = chkScaled.Checked;
            UpdateHeightEnabled();
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
        }

        /// <summary>
        /// The three horizontal buttons form a hand-built radio group. They are CheckOnClick, so a
        /// click toggles one button. Its handler sets HAlign, then updateFontAlignment sets all
        /// three, and the CheckedChanged events this raises on the other buttons hit the m_updating
        /// guard. Example: with Center active, clicking Left checks it, HAlign becomes Left, and
        /// Center is unchecked without its handler acting.
        /// </summary>
        private void textAlignLeft_CheckedChanged(object sender, EventArgs e)
        {
            if (m_updating) return;

            m_updating = true;
            // Clicking an already checked Left unchecks it, which falls back to Center;
            // updateFontAlignment then shows Center as checked.
            m_textData.HAlign = textHAlignLeft.Checked ? HAlignment.Left : HAlignment.Center;
            updateFontAlignment();
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
            m_updating = false;
        }

        private void textAlignCenter_CheckedChanged(object sender, EventArgs e)
        {
            if (m_updating) return;

            m_updating = true;
            // Unchecking Center falls back to Left.
            m_textData.HAlign = textHAlignCenter.Checked ? HAlignment.Center : HAlignment.Left;
            updateFontAlignment();
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
            m_updating = false;
        }

        private void textAlignRight_CheckedChanged(object sender, EventArgs e)
        {
            if (m_updating) return;

            m_updating = true;
            // Unchecking Right also falls back to Left.
            m_textData.HAlign = textHAlignRight.Checked ? HAlignment.Right : HAlignment.Left;
            updateFontAlignment();
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
            m_updating = false;
        }

        /// <summary>
        /// Same radio-group pattern as the horizontal buttons, applied to VAlign. Unchecking Top
        /// falls back to Center, while unchecking Center or Bottom falls back to Top.
        /// </summary>
        private void textAlignTop_CheckedChanged(object sender, EventArgs e)
        {
            if (m_updating) return;

            m_updating = true;
            m_textData.VAlign = textVAlignTop.Checked ? VAlignment.Top : VAlignment.Center;
            updateTextVerticalAlignment();
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
            m_updating = false;
        }

        private void textAlignMiddle_CheckedChanged(object sender, EventArgs e)
        {
            if (m_updating) return;

            m_updating = true;
            m_textData.VAlign = textVAlignCenter.Checked ? VAlignment.Center : VAlignment.Top;
            updateTextVerticalAlignment();
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
            m_updating = false;
        }

        private void textAlignBottom_CheckedChanged(object sender, EventArgs e)
        {
            if (m_updating) return;

            m_updating = true;
            m_textData.VAlign = textVAlignBottom.Checked ? VAlignment.Bottom : VAlignment.Top;
            updateTextVerticalAlignment();
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
            m_updating = false;
        }

        /// <summary>
        /// Picking a fixed size stores its Size as Height. The guard skips selections made by
        /// UpdateHeightCombo while Data is being loaded.
        /// </summary>
        private void m_height_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (m_updating) return;

            // An index of -1 means no entry is chosen, as when text was typed, and leaves Height
            // to m_height_TextUpdate.
            if (cboHeight.SelectedIndex >= 0)
            {
                HeightOption item = cboHeight.Items[cboHeight.SelectedIndex] as HeightOption;
                if (item != null)
                {
                    m_textData.Height = item.Size;
                    FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
                }
            }
        }
        /// <summary>
        /// Runs as the user types into the combo. DataChanged is raised only when GetCurrentHeight
        /// could parse the text and has already stored it as Height.
        /// </summary>
        private void m_height_TextUpdate(object sender, EventArgs e)
        {
            if (this.GetCurrentHeight())
            {
                FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
            }
        }

        /// <summary>
        /// Suppressing the key press keeps disallowed keys out of the combo's text, so a typed
        /// height holds only digits, separators and editing keys.
        /// </summary>
        private void cboHeightControl_KeyDown(object sender, KeyEventArgs e)
        {
            if (!AllowedChar(e.KeyCode))
            {
                e.SuppressKeyPress = true;
            }
        }

        /// <summary>
        /// This editor is enabled only in scaled mode. It stores its value as WorldHeight, which is
        /// separate from the fixed Height.
        /// </summary>
        private void textHeightControl_ValueChanged(object sender, EventArgs e)
        {
            m_textData.WorldHeight = numWorldHeight.Value;
            FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
        }

        /// <summary>
        /// Exactly one height input is enabled: the combo when not scaled, and the world-height
        /// editor when scaled.
        /// </summary>
        private void UpdateHeightEnabled()
        {
            cboHeight.Enabled = !chkScaled.Checked;
            numWorldHeight.Enabled = chkScaled.Checked;
        }

        /// <summary>
        /// Accepts top-row and keypad digits, comma, period and the keypad decimal key, plus
        /// Delete, Backspace, Home, End and the left and right arrows. Every other key returns
        /// false.
        /// </summary>
        private bool AllowedChar(Keys key)
        {
            if (key == Keys.D0
                || key == Keys.D1
                || key == Keys.D2
                || key == Keys.D3
                || key == Keys.D4
                || key == Keys.D5
                || key == Keys.D6
                || key == Keys.D7
                || key == Keys.D8
                || key == Keys.D9
                || key == Keys.NumPad0
                || key == Keys.NumPad1
                || key == Keys.NumPad2
                || key == Keys.NumPad3
                || key == Keys.NumPad4
                || key == Keys.NumPad5
                || key == Keys.NumPad6
                || key == Keys.NumPad7
                || key == Keys.NumPad8
                || key == Keys.NumPad9
                || key == Keys.Oemcomma
                || key == Keys.OemPeriod
                || key == Keys.Decimal
                || key == Keys.Delete
                || key == Keys.Back
                || key == Keys.Home
                || key == Keys.End
                || key == Keys.Left
                || key == Keys.Right
                )
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Shows the current Height in the combo, either by selecting a matching fixed entry or by
        /// writing the value as text.
        /// </summary>
        void UpdateHeightCombo()
        {
            for (int i = 0; i < cboHeight.Items.Count; ++i)
            {
                HeightOption item = cboHeight.Items[i] as HeightOption;
                // Floats are compared exactly. A value that came from an entry matches it, and a
                // typed 3.50 parses to the same float as 3.5 and selects the "3.5 mm" entry.
                if ((item != null) && (item.Size == m_textData.Height))
                {
                    m_updating = true;
                    // The guard stops m_height_SelectedIndexChanged from writing the same Height
                    // back and raising DataChanged while the value is only being displayed.
                    cboHeight.SelectedIndex = i;
                    m_updating = false;
                    return;
                }
            }
            // No entry matched, so the value is shown with one decimal; for example, 6 appears as
            // 6.0 with the current culture's separator.
            cboHeight.Text = String.Format("{0:f1}", m_textData.Height);
        }

        /// <summary>
        /// Normalises the combo text and parses it into Height, returning true only if Height was
        /// stored. Empty text, text that ends up empty, or a parse failure (logged as a warning)
        /// returns false and leaves Height unchanged.
        /// </summary>
        private bool GetCurrentHeight()
        {
            string text = cboHeight.Text;
            if (text.Length == 0) return false;

            // Both '.' and ',' are mapped to the culture separator, so either key gives the same
            // result; with '.' as the separator, 2,5 becomes 2.5.
            if (String.Compare(".", m_decimalSeparatorText) != 0)
                text = text.Replace(".", m_decimalSeparatorText);
            if (String.Compare(",", m_decimalSeparatorText) != 0)
                text = text.Replace(",", m_decimalSeparatorText);
            int index = text.IndexOf(m_decimalSeparatorText);
            if (index >= 0)
            {
                for (int lastIndex;
                    (lastIndex = text.LastIndexOf(m_decimalSeparatorText)) > index;
                    text = text.Remove(lastIndex)) ;
            }
            if (text.Length == 0) return false;

            // A trailing separator is dropped so that 3. parses as 3. A lone separator becomes
            // empty here and returns false on the next line.
            if (text[text.Length - 1] == m_decimalSeparatorText[0])
                text = text.Remove(text.Length - 1);
            if (text.Length == 0) return false;

            // A leading separator gets a zero in front, so .5 becomes 0.5.
            if (text[0] == m_decimalSeparatorText[0])
                text = text.Insert(0, "0");

            try
            {
                // Convert.ToSingle parses with the current culture, the same culture the separator
                // was read from.
                m_textData.Height = Convert.ToSingle(text);
            }
            catch (Exception ex)
            {
                Logging.Log(this, "GetCurrentHeight", ex.Message, LoggingType.Warning);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Sets the three horizontal buttons so that exactly one is checked. Any HAlign other than
        /// Center or Right shows as Left.
        /// </summary>
        private void updateFontAlignment()
        {
            switch (m_textData.HAlign)
            {
                case HAlignment.Center:
                    textHAlignLeft.Checked = false;
                    textHAlignCenter.Checked = true;
                    textHAlignRight.Checked = false;
                    break;

                case HAlignment.Right:
                    textHAlignLeft.Checked = false;
                    textHAlignCenter.Checked = false;
                    textHAlignRight.Checked = true;
                    break;

                case HAlignment.Left:
                default:
                    textHAlignLeft.Checked = true;
                    textHAlignCenter.Checked = false;
                    textHAlignRight.Checked = false;
                    break;
            }
        }

        /// <summary>
        /// Sets the three vertical buttons so that exactly one is checked. Any VAlign other than
        /// Center or Bottom shows as Top.
        /// </summary>
        private void updateTextVerticalAlignment()
        {
            switch (m_textData.VAlign)
            {
                case VAlignment.Center:
                    textVAlignTop.Checked = false;
                    textVAlignCenter.Checked = true;
                    textVAlignBottom.Checked = false;
                    break;

                case VAlignment.Bottom:
                    textVAlignTop.Checked = false;
                    textVAlignCenter.Checked = false;
                    textVAlignBottom.Checked = true;
                    break;

                case VAlignment.Top:
                default:
                    textVAlignTop.Checked = true;
                    textVAlignCenter.Checked = false;
                    textVAlignBottom.Checked = false;
                    break;
            }
        }
        #endregion private methods

        #region designer

        /// <summary>
        /// Builds the two group boxes, the flow-layout toolstrip and the height inputs, and
        /// subscribes every change handler. Sizes, texts and images come from the resource file
        /// through ApplyResources. The alignment buttons are registered under resource keys and
        /// names beginning with "tool", not under their field names.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TextDataControl));
            this.grpFontStyle = new System.Windows.Forms.GroupBox();
            this.toolStripPanel = new System.Windows.Forms.Panel();
            this.toolStrip = new System.Windows.Forms.ToolStrip();
            this.toolBold = new System.Windows.Forms.ToolStripButton();
            this.toolItalic = new System.Windows.Forms.ToolStripButton();
            this.toolUnderline = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.textHAlignLeft = new System.Windows.Forms.ToolStripButton();
            this.textHAlignCenter = new System.Windows.Forms.ToolStripButton();
            this.textHAlignRight = new System.Windows.Forms.ToolStripButton();
            this.fontNameEditor = new UltraFontNameEditor();
            this.colorSelector = new ColorSelector();
            this.grpFontSize = new System.Windows.Forms.GroupBox();
            this.numWorldHeight = new NumericEditor();
            this.chkScaled = new System.Windows.Forms.CheckBox();
            this.cboHeight = new System.Windows.Forms.ComboBox();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.textVAlignTop = new System.Windows.Forms.ToolStripButton();
            this.textVAlignCenter = new System.Windows.Forms.ToolStripButton();
            this.textVAlignBottom = new System.Windows.Forms.ToolStripButton();
            this.grpFontStyle.SuspendLayout();
            this.toolStripPanel.SuspendLayout();
            this.toolStrip.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.fontNameEditor)).BeginInit();
            this.grpFontSize.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numWorldHeight)).BeginInit();
            this.SuspendLayout();
            // 
            // grpFontStyle
            // 
            this.grpFontStyle.Controls.Add(this.toolStripPanel);
            this.grpFontStyle.Controls.Add(this.fontNameEditor);
            this.grpFontStyle.Controls.Add(this.colorSelector);
            resources.ApplyResources(this.grpFontStyle, "grpFontStyle");
            this.grpFontStyle.Name = "grpFontStyle";
            this.grpFontStyle.TabStop = false;
            // 
            // toolStripPanel
            // 
            this.toolStripPanel.Controls.Add(this.toolStrip);
            resources.ApplyResources(this.toolStripPanel, "toolStripPanel");
            this.toolStripPanel.Name = "toolStripPanel";
            // 
            // toolStrip
            // 
            this.toolStrip.AllowMerge = false;
            resources.ApplyResources(this.toolStrip, "toolStrip");
            this.toolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
                this.toolBold,
                this.toolItalic,
                this.toolUnderline,
                this.toolStripSeparator,
                this.textHAlignLeft,
                this.textHAlignCenter,
                this.textHAlignRight,
                this.toolStripSeparator1,
                this.textVAlignTop,
                this.textVAlignCenter,
                this.textVAlignBottom});
            this.toolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow;
            this.toolStrip.Name = "toolStrip";
            this.toolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
            // 
            // toolBold
            // 
            this.toolBold.CheckOnClick = true;
            this.toolBold.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.toolBold, "toolBold");
            this.toolBold.Name = "toolBold";
            this.toolBold.CheckedChanged += new System.EventHandler(this.toolBold_CheckedChanged);
            // 
            // toolItalic
            // 
            this.toolItalic.CheckOnClick = true;
            this.toolItalic.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.toolItalic, "toolItalic");
            this.toolItalic.Name = "toolItalic";
            this.toolItalic.CheckedChanged += new System.EventHandler(this.toolItalic_CheckedChanged);
            // 
            // toolUnderline
            // 
            this.toolUnderline.CheckOnClick = true;
            this.toolUnderline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.toolUnderline, "toolUnderline");
            this.toolUnderline.Name = "toolUnderline";
            this.toolUnderline.CheckedChanged += new System.EventHandler(this.toolUnderline_CheckedChanged);
            // 
            // toolStripSeparator
            // 
            this.toolStripSeparator.Name = "toolStripSeparator";
            resources.ApplyResources(this.toolStripSeparator, "toolStripSeparator");
            // 
            // textHAlignLeft
            // 
            this.textHAlignLeft.CheckOnClick = true;
            this.textHAlignLeft.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.textHAlignLeft, "toolAlignLeft");
            this.textHAlignLeft.Name = "toolAlignLeft";
            this.textHAlignLeft.CheckedChanged += new System.EventHandler(this.textAlignLeft_CheckedChanged);
            // 
            // textHAlignCenter
            // 
            this.textHAlignCenter.CheckOnClick = true;
            this.textHAlignCenter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.textHAlignCenter, "toolAlignCenter");
            this.textHAlignCenter.Name = "toolAlignCenter";
            this.textHAlignCenter.CheckedChanged += new System.EventHandler(this.textAlignCenter_CheckedChanged);
            // 
            // textHAlignRight
            // 
            this.textHAlignRight.CheckOnClick = true;
            this.textHAlignRight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.textHAlignRight, "toolAlignRight");
            this.textHAlignRight.Name = "toolAlignRight";
            this.textHAlignRight.CheckedChanged += new System.EventHandler(this.textAlignRight_CheckedChanged);
            // 
            // fontNameEditor
            // 
            this.fontNameEditor.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown;
            resources.ApplyResources(this.fontNameEditor, "fontNameEditor");
            this.fontNameEditor.Name = "fontNameEditor";
            this.fontNameEditor.ValueChanged += new System.EventHandler(this.fontNameEditor_ValueChanged);
            // 
            // colorSelector
            // 
            this.colorSelector.Color = System.Drawing.Color.White;
            resources.ApplyResources(this.colorSelector, "colorSelector");
            this.colorSelector.Name = "colorSelector";
            this.colorSelector.ColorChanged += new System.EventHandler(this.colorSelector_ColorChanged);
            // 
            // grpFontSize
            // 
            this.grpFontSize.Controls.Add(this.numWorldHeight);
            this.grpFontSize.Controls.Add(this.chkScaled);
            this.grpFontSize.Controls.Add(this.cboHeight);
            resources.ApplyResources(this.grpFontSize, "grpFontSize");
            this.grpFontSize.Name = "grpFontSize";
            this.grpFontSize.TabStop = false;
            // 
            // numWorldHeight
            // 
            this.numWorldHeight.BackColor = System.Drawing.Color.Transparent;
            this.numWorldHeight.LabelWidth = 28;
            resources.ApplyResources(this.numWorldHeight, "numWorldHeight");
            this.numWorldHeight.Name = "numWorldHeight";
            this.numWorldHeight.Value = 1d;
            this.numWorldHeight.ValueType = NumericValueType.Length;
            this.numWorldHeight.ValueChanged += new System.EventHandler(this.textHeightControl_ValueChanged);
            // 
            // chkScaled
            // 
            resources.ApplyResources(this.chkScaled, "chkScaled");
            this.chkScaled.Name = "chkScaled";
            this.chkScaled.UseVisualStyleBackColor = true;
            this.chkScaled.CheckedChanged += new System.EventHandler(this.chkScaled_CheckedChanged);
            // 
            // cboHeight
            // 
            this.cboHeight.FormattingEnabled = true;
            resources.ApplyResources(this.cboHeight, "cboHeight");
            this.cboHeight.Name = "cboHeight";
            this.cboHeight.SelectedIndexChanged += new System.EventHandler(this.m_height_SelectedIndexChanged);
            this.cboHeight.KeyDown += new System.Windows.Forms.KeyEventHandler(this.cboHeightControl_KeyDown);
            this.cboHeight.TextUpdate += new System.EventHandler(this.m_height_TextUpdate);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // textVAlignTop
            // 
            this.textVAlignTop.CheckOnClick = true;
            this.textVAlignTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.textVAlignTop, "toolVAlignTop");
            this.textVAlignTop.Name = "toolVAlignTop";
            this.textVAlignTop.CheckedChanged += new System.EventHandler(this.textAlignTop_CheckedChanged);
            // 
            // textVAlignCenter
            // 
            this.textVAlignCenter.CheckOnClick = true;
            this.textVAlignCenter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.textVAlignCenter, "toolVAlignCenter");
            this.textVAlignCenter.Name = "toolVAlignCenter";
            this.textVAlignCenter.CheckedChanged += new System.EventHandler(this.textAlignMiddle_CheckedChanged);
            // 
            // textVAlignBottom
            // 
            this.textVAlignBottom.CheckOnClick = true;
            this.textVAlignBottom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.textVAlignBottom, "toolVAlignBottom");
            this.textVAlignBottom.Name = "toolVAlignBottom";
            this.textVAlignBottom.CheckedChanged += new System.EventHandler(this.textAlignBottom_CheckedChanged);
            // 
            // TextDataControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpFontSize);
            this.Controls.Add(this.grpFontStyle);
            this.Name = "TextDataControl";
            this.grpFontStyle.ResumeLayout(false);
            this.grpFontStyle.PerformLayout();
            this.toolStripPanel.ResumeLayout(false);
            this.toolStrip.ResumeLayout(false);
            this.toolStrip.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.fontNameEditor)).EndInit();
            this.grpFontSize.ResumeLayout(false);
            this.grpFontSize.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numWorldHeight)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion designer
    }
}
