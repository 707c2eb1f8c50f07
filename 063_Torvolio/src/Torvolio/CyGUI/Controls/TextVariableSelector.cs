/*
 * Lets the user pick one of the global text variables from a popup list and insert it by clicking
 * a button. The list is built once, on the first opening, from DrawUtil.GlobalTextVariables in
 * collection order, so a list index is also an index into that collection. Choosing an entry
 * closes the popup, and the Closed handler copies the chosen name onto the button. Clicking the
 * button raises TextVariableInsert with the variable at the selected index, or with the first one
 * when nothing has been chosen yet.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyGUI.Controls
{
    #region event args
    /// <summary>
    /// arguments when text variables are inserted.
    /// </summary>
    public class TextVariableInsertEventArgs : EventArgs
    {
        private TextVariable m_textVariable;

        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        /// <param name="textVariable">The inserted <see cref="TextVariable"/>.</param>
        public TextVariableInsertEventArgs(TextVariable textVariable)
        {
            m_textVariable = textVariable;
        }

        /// <summary>
        /// Gets the text variable of the given event.
        /// </summary>
        public TextVariable TextVariable
        {
            get { return m_textVariable; }
        }
    }
    #endregion event args

    /// <summary>
    /// Selector for text variables.
    /// </summary>
    [ToolboxItem(true), DefaultEvent("TextVariableInsert")]
    public class TextVariableSelector : UserControl
    {
        #region private members

        /// <summary>
        /// Created on the first popup opening and reused afterwards, so its names are the variables
        /// that existed at that time.
        /// </summary>
        private System.Windows.Forms.ListBox m_varList;
        private UltraDropDownButton m_varDropDownButton;
        private UltraPopupControlContainer m_varPopupContainer;
        private System.ComponentModel.IContainer m_components;

        #endregion private members

        public TextVariableSelector()
        {
            InitializeComponent();
            m_varDropDownButton.PopupItem = m_varPopupContainer;
            // Shows the first variable's name before any list exists. With no variables, the
            // caption keeps its resource text.
            UpdateVariableButton();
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
        /// Occurs when the user pushed the button to insert the selected text variable.
        /// </summary>
        [Description("Occurs when the user pushed the button to insert the selected text variable.")]
        public event TextVariableInsertEventHandler TextVariableInsert;

        #endregion events

        #region private methods

        /// <summary>
        /// Sizes the list to the widest name plus the vertical scrollbar width, with a client area
        /// 300 pixels high. For example, a widest name of 120 px and a 17 px scrollbar give 137 px.
        /// </summary>
        private void varPopupContainer_Opening(object sender, CancelEventArgs e)
        {
            if (m_varList == null)
            {
                m_varList = new System.Windows.Forms.ListBox();
                m_varList.HorizontalScrollbar = false;
                int maxWidth = 0;
                for (int i = 0; i < DrawUtil.GlobalTextVariables.Count; ++i)
                {
                    TextVariable textVariable = DrawUtil.GlobalTextVariables[i];
                    m_varList.Items.Add(textVariable.Name);
                    System.Drawing.Size size = System.Windows.Forms.TextRenderer.MeasureText(textVariable.Name, m_varList.Font);
                    if (size.Width > maxWidth) maxWidth = size.Width;
                }
                maxWidth += SystemInformation.VerticalScrollBarWidth;
                m_varList.ClientSize = new System.Drawing.Size(maxWidth, 300);
                m_varList.KeyDown += new KeyEventHandler(varListKeyDown);
                m_varList.Click += new EventHandler(m_varList_Click);
                // A double click reuses the single-click handler, which only closes the popup.
                m_varList.DoubleClick += new EventHandler(m_varList_Click);
                m_varPopupContainer.PopupControl = m_varList;
            }
        }

        /// <summary>
        /// The selection is not read here; closing raises Closed, where UpdateVariableButton picks
        /// it up.
        /// </summary>
        void m_varList_Click(object sender, EventArgs e)
        {
            m_varPopupContainer.Close();
        }

        /// <summary>
        /// Moves focus into the list so arrow keys and Escape work at once.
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
            }
        }

        void varPopupContainer_Closed(object sender, EventArgs e)
        {
            UpdateVariableButton();
        }

        void varListKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == System.Windows.Forms.Keys.Escape)
            {
                m_varPopupContainer.Close();
            }
        }

        /// <summary>
        /// Inserts the current choice. When no variable is available, nothing is raised.
        /// </summary>
        void varDropDownButton_Click(object sender, EventArgs e)
        {
            TextVariable textVariable = GetSelectedTextVariable();
            if (textVariable == null) return;
            FireTextVariableInsert(new TextVariableInsertEventArgs(textVariable));
        }

        #endregion private methods

        #region event calls

        protected virtual void FireTextVariableInsert(TextVariableInsertEventArgs e)
        {
            if (TextVariableInsert != null) TextVariableInsert(this, e);
        }

        #endregion event calls

        /// <summary>
        /// Maps the list selection to a variable. No list yet, or no selection (-1), means index 0;
        /// an empty collection or an index past its end returns null. Example: with three variables
        /// and the second row selected, index 1 returns the second variable.
        /// </summary>
        private TextVariable GetSelectedTextVariable()
        {
            int varIndex = 0;
            if (m_varList != null) varIndex = m_varList.SelectedIndex;
            if (varIndex < 0) varIndex = 0;
            if (DrawUtil.GlobalTextVariables.Count < 1 || varIndex >= DrawUtil.GlobalTextVariables.Count)
                return null;
            return DrawUtil.GlobalTextVariables[varIndex];
        }
        /// <summary>
        /// Leaves the caption unchanged when no variable can be found.
        /// </summary>
        private void UpdateVariableButton()
        {
            TextVariable textVariable = GetSelectedTextVariable();
            if (textVariable != null)
            {
                m_varDropDownButton.Text = textVariable.Name;
            }
        }

        #region designer

        /// <summary>
        /// Creates only the button and the popup container; the list becomes PopupControl on the
        /// first opening. The button's Click inserts the variable, while Opening, Opened and Closed
        /// drive the list.
        /// </summary>
        private void InitializeComponent()
        {
            m_components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TextVariableSelector));
            m_varDropDownButton = new UltraDropDownButton();
            m_varPopupContainer = new UltraPopupControlContainer(m_components);
            this.SuspendLayout();
            // 
            // dropDownButton
            // 
            m_varDropDownButton.ButtonStyle = UIElementButtonStyle.Button;
            resources.ApplyResources(m_varDropDownButton, "dropDownButton");
            m_varDropDownButton.Name = "dropDownButton";
            m_varDropDownButton.WrapText = false;
            m_varDropDownButton.Click += new EventHandler(varDropDownButton_Click);
            // 
            // popup container
            // 
            m_varPopupContainer.Opening += new CancelEventHandler(varPopupContainer_Opening);
            m_varPopupContainer.Opened += new EventHandler(TextOnPopupOpened);
            m_varPopupContainer.Closed += new EventHandler(varPopupContainer_Closed);
            // 
            // TextVariableSelector
            // 
            this.Controls.Add(m_varDropDownButton);
            this.Name = "TextVariableSelector";
            resources.ApplyResources(this, "$this");
            this.ResumeLayout(false);
        }

        #endregion designer
    }
}
