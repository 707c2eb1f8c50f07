using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Controls
{
    /// <summary>
    /// Extend the DropDownSplitButton to be able to drop down 
    /// a customized control container.
    /// </summary>
    [ToolboxItem(true)]
    [DefaultEvent("ListSelectionChanged")]
    public partial class DropDownListButton : DropDownSplitButton
    {
        #region Private Fields

        /// <summary>
        /// Created on the first drop-down. The ListBox property returns null before that, so items
        /// cannot be added through it until then.
        /// </summary>
        private ListBox _listBox;
        private bool _removableItems = true;

        #endregion

        #region ctor

        /// <summary>
        /// Public ctor.
        /// </summary>
        public DropDownListButton()
        {
            InitializeComponent();
        }

        #endregion

        #region Public Events

        /// <summary>
        /// Triggered when the list will be shown.
        /// </summary>
        [Description("Occurs when the popup control is opening.")]
        public event EventHandler PopupOpening;

        /// <summary>
        /// Triggered when the drop down part has closed.
        /// </summary>
        [Description("Occurs after the popup control has been closed.")]
        public event EventHandler PopupClosed;

        /// <summary>
        /// Triggered when the listbox selection has changed.
        /// </summary>
        [Description("Occurs when the selected item of the dropped listbox has changed.")]
        public event EventHandler ListSelectionChanged;

        /// <summary>
        /// Triggered when the listbox items collection has a modified content.
        /// </summary>
        [Description("Occurs when an item has been removed from the listbox by the user.")]
        public event EventHandler ListItemsChanged;

        #endregion

        #region ControlContainer

        /// <summary>
        /// Shows the drop down listbox.
        /// </summary>
        protected override void ShowDropDown()
        {
            // The list box and container are built once, so items and selection persist between
            // openings.
            if (ControlContainer == null)
            {
                _listBox = new ListBox();
                _listBox.BorderStyle = BorderStyle.FixedSingle;
                // Owner drawn, so OnListDrawItem must paint every item, including its background
                // and focus rectangle.
                _listBox.DrawMode = DrawMode.OwnerDrawFixed;
                // The height is 9/16 of the button width, using integer division: width 160 gives
                // 90, width 100 gives 56.
                _listBox.Size = new System.Drawing.Size(Width, 9 * Width / 16);
                _listBox.SelectionMode = SelectionMode.One;

                _listBox.KeyDown += OnListKeyDown;
                _listBox.DrawItem += OnListDrawItem;
                _listBox.SelectedIndexChanged += OnListIndexChanged;

                ControlContainer = new DropDownControlContainer(_listBox);

                if (ControlContainer != null)
                {
                    ControlContainer.Opening += OnPopupOpening;
                    ControlContainer.Closed += OnPopupClosed;
                }
            }

            base.ShowDropDown();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the list box control.
        /// </summary>
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public ListBox ListBox
        {
            get { return _listBox; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether items can be 
        /// removed from the listbox or not.
        /// </summary>
        [DefaultValue(true)]
        [Browsable(true)]
        [Category("Behaviour")]
        public bool RemovableItems
        {
            get { return _removableItems; }
            set { _removableItems = value; }
        }

        #endregion

        #region Private Helpers

        /// <summary>
        /// Triggered when the popup container opens.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnPopupOpening(object sender, EventArgs e)
        {
            // Raised with the button as sender and null arguments, not with the container's.
            if (PopupOpening != null)
                PopupOpening(this, null);
        }

        /// <summary>
        /// Triggered when the popup container closed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnPopupClosed(object sender, EventArgs e)
        {
            if (PopupClosed != null)
                PopupClosed(this, null);
        }

        /// <summary>
        /// Custom draw of an listbox item.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnListDrawItem(object sender, DrawItemEventArgs e)
        {
            // Index is -1 when the list has no items.
            if (e.Index < 0 || e.Index >= _listBox.Items.Count)
                return;

            e.DrawBackground();

            string text;

            try
            {
                // Items of type KeyValuePair<string, DateTime> show only their key. Any other item
                // fails the unboxing cast and shows its ToString text.
                text = ((System.Collections.Generic.KeyValuePair<string, DateTime>)_listBox.Items[e.Index]).Key;
            }
            catch
            {
                text = _listBox.Items[e.Index].ToString();
            }

            e.Graphics.DrawString(text, e.Font, System.Drawing.Brushes.Black, e.Bounds);
            e.DrawFocusRectangle();
        }

        /// <summary>
        /// Removes a selected item from the items collection.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnListKeyDown(object sender, KeyEventArgs e)
        {
            // After the removal the first remaining item is selected, which can raise
            // ListSelectionChanged before ListItemsChanged. Removing the last item leaves no
            // selection.
            if (_removableItems == true && e.KeyCode == Keys.Delete && _listBox.SelectedItem != null)
            {
                _listBox.Items.Remove(_listBox.SelectedItem);

                if (_listBox.Items.Count > 0)
                    _listBox.SelectedIndex = 0;

                if (ListItemsChanged != null)
                    ListItemsChanged(this, null);
            }
        }

        /// <summary>
        /// Triggered when selecting an item changed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnListIndexChanged(object sender, EventArgs e)
        {
            if (ListSelectionChanged != null)
                ListSelectionChanged(this, null);
        }
        #endregion
    }
}
