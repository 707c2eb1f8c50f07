/*
 * Keeps a checked list in step with a dictionary of message keys and on/off states. Assigning
 * MessageStates rebuilds the items and their check marks from the dictionary, with p_bUpdating
 * raised so that the checks set during the rebuild are not written back. After that, each user
 * click (CheckOnClick) goes from OnItemCheck to OnItemChanged. That step stores the new state on
 * the item and in the same dictionary, then raises MessageStateChanged.
 */
namespace Torvolio.CyCore.Controls
{
    using System;
    using System.Windows.Forms;
    using System.Drawing.Printing;
    using System.ComponentModel;
    using System.Collections.Generic;
	
    using System.Diagnostics.CodeAnalysis;

    using Torvolio.PrilaZo.Collections;

    [ToolboxItem(true)]
    public class AppMessagesListBox : System.Windows.Forms.CheckedListBox
    {
        #region Member variables
        /// <summary>
        /// Held by reference from the setter, so a click in OnItemChanged changes the caller's
        /// dictionary as well.
        /// </summary>
        BaseDictionary<string, bool> p_dictMessageStates;
        /// <summary>
        /// True only while the setter runs Build, because SetItemChecked raises ItemCheck for each
        /// item it checks.
        /// </summary>
        bool p_bUpdating = false;
        /// <summary>
        /// Backing delegate behind the explicit add/remove accessors; it is null until a handler is
        /// added.
        /// </summary>
        System.EventHandler p_MsgStateChanged = null;
        #endregion // Member variables


        #region Construction, destruction, initialization

        public AppMessagesListBox()
        {
            // Always let the user toggle the check-state.
            this.CheckOnClick = true;
        }
        #endregion // Construction, destruction, initialization


        #region Events

        [Category("AppMessagesListBox")]
        [Description("Occurs when the checked-state of an item changed.")]
        public event System.EventHandler MessageStateChanged
        {
            add
            {
                this.p_MsgStateChanged += value;
            }
            remove
            {
                this.p_MsgStateChanged -= value;
            }
        }
        #endregion // Events


        #region Properties

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public BaseDictionary<string, bool> MessageStates
        {
            get
            {
                return this.p_dictMessageStates;
            }
            set
            {
                if (value == null)
                {
                    this.Items.Clear();
                }
                else
                {
                    this.p_dictMessageStates = value;
                    this.p_bUpdating = true;
                    // Build calls SetItemChecked, which reaches OnItemCheck; the flag makes that
                    // return before the dictionary is touched.
                    this.Build();
                    this.p_bUpdating = false;
                }
            }
        }
        #endregion // Properties


        #region Overridden methods

        protected override void OnItemCheck(ItemCheckEventArgs ice)
        {
     		// The base call comes first, so ItemCheck handlers still run during a rebuild.
     		base.OnItemCheck(ice);
            if (this.p_bUpdating)
                return;

            this.OnItemChanged(ice);
        }
        protected virtual void FireMessageStateChanged(EventArgs e)
        {
            if (this.p_MsgStateChanged != null)
                this.p_MsgStateChanged(this, e);
        }
        #endregion // Overridden methods


        #region Misc methods

        void Build()
        {
            this.Items.Clear();
            foreach (KeyValuePair<string, bool> kvp in this.p_dictMessageStates)
            {
                this.Items.Add(new AppMessagesListBoxItem(kvp.Key, kvp.Value));
                // Count - 1 is the index of the item just added; for example, the third key lands
                // at index 2.
                this.SetItemChecked(this.Items.Count - 1, kvp.Value);
            }
        }
        void OnItemChanged(ItemCheckEventArgs e)
        {
            // ItemCheck fires before the check state changes, so the new state comes from
            // e.NewValue, and an Indeterminate value counts as false.
            AppMessagesListBoxItem item = this.Items[e.Index] as AppMessagesListBoxItem;
            if (item == null)
                return;

            item.State = (e.NewValue == CheckState.Checked);
            this.p_dictMessageStates[item.Key] = item.State;
            // The ItemCheckEventArgs is passed on as the event's plain EventArgs.
            this.FireMessageStateChanged(e);
        }
        #endregion // Misc methods
    }
}
