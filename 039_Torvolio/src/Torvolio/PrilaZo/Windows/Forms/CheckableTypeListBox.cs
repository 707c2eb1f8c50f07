using System;
using System.Windows.Forms;
using Torvolio.PrilaZo.Collections;

namespace Torvolio.PrilaZo.Windows.Forms {
    /// <summary>
    /// A list box with a check box for each type of a <see cref="CheckableTypeList"/>
    /// (<see cref="TypeSelection"/>): it shows their localized names, and checking an item sets
    /// the <see cref="CheckableType.Checked"/> of its type.
    /// </summary>
    public class CheckableTypeListBox : CheckedListBox {
        /// <summary>Gets or sets the types shown; the list itself takes the check states.</summary>
        public CheckableTypeList TypeSelection {
            get { return typeSelection; }
            set {
                typeSelection = value;
                filling = true;
                try {
                    BeginUpdate();
                    Items.Clear();
                    if (typeSelection != null) {
                        DisplayMember = "LocalizedTypeName";
                        foreach (CheckableType type in typeSelection) {
                            Items.Add(type, type.Checked);
                        }
                    }
                } finally {
                    EndUpdate();
                    filling = false;
                }
            }
        }

        /// <summary>Checks every type.</summary>
        public void SelectAll() {
            SetAll(index => true);
        }

        /// <summary>Unchecks every type.</summary>
        public void SelectNone() {
            SetAll(index => false);
        }

        /// <summary>Checks the unchecked types and unchecks the checked ones.</summary>
        public void SelectionInvert() {
            SetAll(index => !GetItemChecked(index));
        }

        protected override void OnItemCheck(ItemCheckEventArgs ice) {
            base.OnItemCheck(ice);
            CheckableType type = Items[ice.Index] as CheckableType;
            if (!filling && type != null) {
                type.Checked = ice.NewValue == CheckState.Checked;
            }
        }

        private void SetAll(Func<int, bool> checkedState) {
            for (int i = 0; i < Items.Count; i++) {
                SetItemChecked(i, checkedState(i));
            }
        }

        private CheckableTypeList typeSelection;
        private bool filling;
    }
}
