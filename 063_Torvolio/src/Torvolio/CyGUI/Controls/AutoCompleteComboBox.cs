/*
 * Extends a combo box so that typing completes the text, either from its own items or from a
 * separate list of strings that is never shown in the drop-down. The completed tail is selected,
 * so the next keystroke overwrites it. OnKeyDown records whether the key was a deletion, and
 * OnTextChanged only searches after other keys, so backspacing does not re-complete.
 * PreferHiddenList sets which source is tried first, with the other as fallback. With LimitToList
 * on, validation selects an exact item match or raises NotInList with the validation's own cancel
 * arguments.
 */
using System.Collections.Specialized;
using System.ComponentModel;
using System;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
    public class AutoCompleteComboBox : ComboBox
    {
        /// <summary>
        /// Set by OnKeyDown for any key except Back or Delete, and switched off by the search
        /// methods while they change the text themselves, so the resulting OnTextChanged does not
        /// start another search.
        /// </summary>
        private bool enterFlag;
        private bool hiddenItems;
        private bool _limitToList = true;
        /// <summary>
        /// Searched in stored order with a case-insensitive prefix match, and the first match wins;
        /// its entries replace the text but never become selected items.
        /// </summary>
        private StringCollection hiddenCollection = new StringCollection();

        public AutoCompleteComboBox()
        {
           
        }

        [DefaultValue(true)]
        [Category("Behavior")]
        public bool LimitToList
        {
            get
            {
                return this._limitToList;
            }
            set
            {
                this._limitToList = value;
            }
        }

        [Category("Extras")]
        [DefaultValue(false)]
        public bool PreferHiddenList
        {
            get
            {
                return this.hiddenItems;
            }
            set
            {
                this.hiddenItems = value;
            }
        }

        [Category("Extras")]
        public StringCollection HiddenList
        {
            get
            {
                return this.hiddenCollection;
            }
        }

        /// <summary>
        /// Receives the same CancelEventArgs as OnValidating, so a handler that sets Cancel cancels
        /// the validation of the unmatched text.
        /// </summary>
        public event CancelEventHandler NotInList;
        
        protected virtual void OnNotInList(CancelEventArgs e)
        {
            // Copied to a local before the null check so that a handler removed between the check
            // and the call cannot cause a null invocation.
            CancelEventHandler notInList = this.NotInList;
            if (notInList == null)
                return;
            notInList((object)this, e);
        }
        protected override void OnTextChanged(EventArgs e)
        {
            if (this.enterFlag)
            {
                string str = this.Text;
                // Only the second source is searched when the first finds no prefix match; if
                // neither matches, the typed text stays as it is.
                if (this.hiddenItems)
                {
                    if (!this.SearchHidden(str))
                        this.SearchItems(str);
                }
                else if (!this.SearchItems(str))
                    this.SearchHidden(str);
            }
            base.OnTextChanged(e);
        }

        protected override void OnValidating(CancelEventArgs e)
        {
            if (this.LimitToList)
            {
                // An exact but differently cased match selects the item, and the text takes the
                // item's own casing.
                int matchIndex = this.FindStringExact(this.Text);
                if (matchIndex == -1)
                    this.OnNotInList(e);
                else
                    this.SelectedIndex = matchIndex;
            }
            base.OnValidating(e);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            // For example, typing "a" sets the flag, while Backspace clears it, so the shortened
            // text is left exactly as the user edited it.
            this.enterFlag = e.KeyCode != Keys.Back && e.KeyCode != Keys.Delete;
            base.OnKeyDown(e);
        }

        private bool SearchItems(string query)
        {
            // FindString returns the first item that starts with the query, ignoring case, or -1
            // when there is none.
            int index = this.FindString(query);
            if (index >= 0)
            {
                // Setting SelectedIndex rewrites Text and fires OnTextChanged again, so the flag
                // is off during the change to stop a recursive search.
                this.enterFlag = false;
                this.SelectedIndex = index;
                this.enterFlag = true;
                // Selects everything after the typed prefix: typing "ap" against item "Apple"
                // leaves "Apple" with "ple" highlighted.
                this.Select(query.Length, this.Text.Length);
                return true;
            }
            return false;
        }

        private bool SearchHidden(string query)
        {
            for (int index = 0; index < hiddenCollection.Count; ++index)
            {
                // Compares only the first query.Length characters, ignoring case, so a hidden
                // entry shorter than the query never matches.
                if (string.Compare(this.hiddenCollection[index], 0, query, 0, query.Length, true) == 0)
                {
                    this.enterFlag = false;
                    this.Text = this.hiddenCollection[index];
                    this.enterFlag = true;
                    this.Select(query.Length, this.Text.Length);
                    return true;
                }
            }
            return false;
        }
     
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // AutoCompleteComboBox
            // 
            this.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ResumeLayout(false);

        }
    }
}
