/*
 * Shows the current TextData as a drop-down button whose caption is sample text drawn in that
 * data's font. Each opening of the popup disposes the previous editor and builds a new
 * TextDataControl on the same TextData. The editor's DataChanged comes back through
 * OnTextDataChanged, which reassigns TextData to refresh the button and then re-raises
 * TextDataChanged to this control's subscribers. TextDataChangedEventArgs carries the edited
 * object, and the position-button setting is kept in a field so each newly built editor receives
 * it.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Design;
using Torvolio.CyGUI.Drawing;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Controls
{
    #region event args
    /// <summary>
    /// Holds the information of a <see cref="TextDataSelector"/>.TextDataChanged event.
    /// </summary>
    public class TextDataChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Holds the reference it is given, so handlers see the edited object itself.
        /// </summary>
        private TextData _textData;

        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        /// <param name="textData">The <see cref="TextData"/> to hold.</param>
        internal TextDataChangedEventArgs(TextData textData)
        {
            _textData = textData;
        }

        #region public properties

        /// <summary>
        /// Gets the text data of the given event.
        /// </summary>
        public TextData TextData
        {
            get { return _textData; }
        }

        #endregion public properties
    }
    #endregion event args

    /// <summary>
    /// Represents a control for editing <see cref="TextData"/> objects.
    /// Drop this control onto a winform to get the re-source of the
    /// properties to work correctly.
    /// </summary>
    [ToolboxItem(true), DefaultEvent("TextDataChanged")]
    public class TextDataSelector : UserControl
    {
        #region private members
        private TextData m_textData;
        /// <summary>
        /// Null until the popup first opens. Once set, it also makes the TextData setter raise
        /// TextDataChanged.
        /// </summary>
        private TextDataControl m_textControl;
        private UltraDropDownButton m_textDropDownButton;
        private UltraPopupControlContainer m_textPopupContainer;
        private System.ComponentModel.IContainer m_components;
        /// <summary>
        /// Kept here because the editor is rebuilt on every opening; it defaults to enabled.
        /// </summary>
        private bool m_textPositionControlsEnabled = true;
        #endregion private members

        public TextDataSelector()
        {
            InitializeComponent();
            // Links the button to the popup container, so dropping down opens the popup and raises
            // Opening.
            m_textDropDownButton.PopupItem = m_textPopupContainer;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (m_components != null))
            {
                m_components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region events

        /// <summary>
        /// Occurs when the user changed the text settings.
        /// </summary>
        [Description("Occurs when the user changed the text settings.")]
        public event TextDataChangedEventHandler TextDataChanged;

        #endregion events

        #region public properties

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public TextData TextData
        {
            get { return m_textData; }
            // Updates the button's font and sample caption from the new value, so the value must
            // not be null once the button exists, which is true from construction on. The change
            // is announced only after the popup has been opened at least once.
            set
            {
                m_textData = value;
                if (m_textDropDownButton != null)
                {
                    m_textDropDownButton.Font = m_textData.CreateFont();
                    m_textDropDownButton.Text = m_textData.CreateSampleText();
                }
                if (m_textControl != null)
                {
                    FireTextDataChanged(new TextDataChangedEventArgs(m_textData));
                }
            }
        }

        [Browsable(false)]
        public bool TextPositionControlsEnabled
        {
            get { return m_textPositionControlsEnabled; }
            set
            {
                // Only a real change is stored and forwarded to the live editor. Editors built
                // later pick the setting up in the Opening handler.
                if (m_textPositionControlsEnabled != value)
                {
                    m_textPositionControlsEnabled = value;
                    if (m_textControl != null)
                    {
                        m_textControl.TextPositionControlsEnabled = value;
                    }
                }
            }
        }

        #endregion public properties

        #region private methods
        /// <summary>
        /// A fresh editor is built on every opening, so it always starts from the current TextData.
        /// Data is assigned before DataChanged is subscribed, so changes raised while the editor
        /// fills its controls do not reach OnTextDataChanged.
        /// </summary>
        private void m_textPopupContainer_Opening(object sender, CancelEventArgs e)
        {
            if (m_textControl != null) m_textControl.Dispose();
            m_textControl = new TextDataControl();
            m_textControl.Data = TextData;
            m_textControl.BorderStyle = BorderStyle.FixedSingle;
            m_textControl.TextPositionControlsEnabled = m_textPositionControlsEnabled;
            m_textControl.KeyDown += new KeyEventHandler(textControlKeyDown);
            m_textControl.DataChanged += new TextDataChangedEventHandler(OnTextDataChanged);
            m_textPopupContainer.PopupControl = m_textControl;
        }

        /// <summary>
        /// Gives the popup focus so key presses such as Escape reach it, and forces a repaint when
        /// desktop composition is enabled.
        /// </summary>
        private void TextOnPopupOpened(object sender, EventArgs e)
        {
            UltraPopupControlContainer container = sender as UltraPopupControlContainer;
            if ((null != container) && (null != container.PopupControl))
            {
                if (!container.PopupControl.ContainsFocus)
                {
                    container.PopupControl.Focus();
                }
                if (SystemConfig.IsDwmCompositionEnabled)
                {
                    container.PopupControl.Refresh();
                }
            }
        }

        private void OnTextDataChanged(object sender, TextDataChangedEventArgs e)
        {
            // Reassigning TextData refreshes the button's font and sample text before subscribers
            // are told.
            TextData = e.TextData;
            FireTextDataChanged(e);
        }

        /// <summary>
        /// Escape pressed while the editor has focus closes the popup. Edits already made remain in
        /// TextData.
        /// </summary>
        void textControlKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == System.Windows.Forms.Keys.Escape)
            {
                m_textPopupContainer.Close();
            }
        }

        #endregion private methods

        #region event calls

        protected virtual void FireTextDataChanged(TextDataChangedEventArgs e)
        {
            if (TextDataChanged != null) TextDataChanged(this, e);
        }

        #endregion event calls

        #region designer

        /// <summary>
        /// The popup container is created on m_components, so Dispose releases it along with the
        /// container.
        /// </summary>
        private void InitializeComponent()
        {
            m_components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TextDataSelector));
            m_textDropDownButton = new UltraDropDownButton();
            m_textPopupContainer = new UltraPopupControlContainer(m_components);
            this.SuspendLayout();
            // 
            // dropDownButton
            // 
            m_textDropDownButton.ButtonStyle = UIElementButtonStyle.Button;
            resources.ApplyResources(m_textDropDownButton, "dropDownButton");
            m_textDropDownButton.Name = "dropDownButton";
            m_textDropDownButton.Style = SplitButtonDisplayStyle.DropDownButtonOnly;
            m_textDropDownButton.WrapText = false;
            // 
            // popup container
            // 
            m_textPopupContainer.Opening += new CancelEventHandler(m_textPopupContainer_Opening);
            m_textPopupContainer.Opened += new EventHandler(TextOnPopupOpened);
            // 
            // TextDataSelector
            // 
            this.Controls.Add(m_textDropDownButton);
            this.Name = "TextDataSelector";
            resources.ApplyResources(this, "$this");
            this.ResumeLayout(false);
        }

        #endregion designer
    }
}
