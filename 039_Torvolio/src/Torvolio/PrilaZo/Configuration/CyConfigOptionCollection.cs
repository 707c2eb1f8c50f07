/*
 * Keeps the options of a category in the order they were added and passes their changes on. Add
 * points each option's Parent back at this collection and hooks its Changed event, so the option's
 * own events come out of this collection's Changed together with Added and Removed events for
 * membership; RemoveAt undoes both links. Lookup by name is a linear, case-insensitive search that
 * returns the first match, and the create indexers add a missing option through Add, so they raise
 * Added too. Parent, FullPath and Configuration read through to the owning category and give null
 * while none is set.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Torvolio.PrilaZo.Configuration
{
    /// <summary>
    /// The options of a <see cref="CyConfigCategory"/>, found by their names (case is ignored).
    /// </summary>
    public class CyConfigOptionCollection : IEnumerable<CyConfigOption>, ICloneable
    {
        /// <summary>
        /// Raised with Added or Removed and the option as item, and also with the option's own
        /// event data when a held option raises Changed; the sender is always this collection.
        /// </summary>
        public event CyConfigBaseEventHandler Changed;

        /// <summary>Gets or sets the category that owns the collection.</summary>
        public CyConfigCategory Parent
        {
            get { return this.parent; }
            // Only the reference is stored; the options are not touched and no event is raised.
            set { this.parent = value; }
        }

        /// <summary>Gets the path of the owner, or null without one.</summary>
        public string FullPath
        {
            get { return this.parent != null ? this.parent.FullPath : null; }
        }

        public CyConfig Configuration
        {
            get { return this.parent != null ? this.parent.Configuration : null; }
        }

        public int Count
        {
            get { return this.items.Count; }
        }

        public CyConfigOption this[int index]
        {
            get { return this.items[index]; }
        }

        /// <summary>Gets the option with the name passed, or null.</summary>
        public CyConfigOption this[string key]
        {
            // Names are not kept unique, so with two options of one name the earlier one is found.
            // A null key matches only an option whose name is null, since string.Compare of two
            // nulls gives 0.
            get { return this.items.Find(item => string.Compare(item.ItemName, key, StringComparison.OrdinalIgnoreCase) == 0); }
        }

        /// <summary>Gets the option with the name passed; with <paramref name="create"/> a missing one is created (empty string value).</summary>
        public CyConfigOption this[string key, bool create]
        {
            get
            {
                CyConfigOption option = this[key];
                // Without create a missing name gives null. With it the new option goes through
                // Add, so it gets its Parent and handler and an Added event is raised.
                if (option == null && create)
                {
                    option = new CyConfigOption();
                    option.ItemName = key;
                    this.Add(option);
                }

                return option;
            }
        }

        /// <summary>Gets the option with the name passed; with <paramref name="create"/> a missing one is created holding <paramref name="defaultValue"/>.</summary>
        public CyConfigOption this[string key, bool create, object defaultValue]
        {
            get
            {
                CyConfigOption option = this[key];
                if (option == null && create)
                {
                    option = new CyConfigOption();
                    option.ItemName = key;
                    // Value is set before Add hooks the option, so nothing the option raises while
                    // taking the default reaches this collection's listeners.
                    option.Value = defaultValue;
                    this.Add(option);
                }

                return option;
            }
        }

        public int Add(CyConfigOption option)
        {
            if (option == null)
            {
                throw new BaseArgumentNullException("option");
            }

            // Parent and handler are set before the insert and the Added event, so Changed
            // listeners already see the option linked. Adding one option twice stores it twice and
            // hooks the handler twice, so its changes are then passed on twice.
            option.Parent = this;
            option.Changed += this.OnItemChanged;
            this.items.Add(option);
            this.OnChanged(new CyConfigBaseEventArgs(option, CyConfigBaseAction.Added));
            // The new option is always last, so its index is Count - 1.
            return this.items.Count - 1;
        }

        public bool Remove(CyConfigOption option)
        {
            int index = this.items.IndexOf(option);
            if (index < 0)
            {
                // An option not in the collection is left as it is and no event is raised.
                return false;
            }

            this.RemoveAt(index);
            return true;
        }

        public void RemoveAt(int index)
        {
            // A bad index throws here, from the list, before anything changes.
            CyConfigOption option = this.items[index];
            this.items.RemoveAt(index);
            // Unhooked so later changes of the removed option no longer reach this collection's
            // listeners; the Removed event comes after the option is out of the list and has no
            // Parent.
            option.Changed -= this.OnItemChanged;
            option.Parent = null;
            this.OnChanged(new CyConfigBaseEventArgs(option, CyConfigBaseAction.Removed));
        }

        public void Clear()
        {
            // One Removed event per option, from last to first; an empty collection raises
            // nothing.
            while (this.items.Count > 0)
            {
                this.RemoveAt(this.items.Count - 1);
            }
        }

        public bool Contains(CyConfigOption option)
        {
            return this.items.Contains(option);
        }

        public int IndexOf(CyConfigOption option)
        {
            return this.items.IndexOf(option);
        }

        public bool HasChanges
        {
            // False for an empty collection.
            get { return this.items.Exists(item => item.HasChanges); }
        }

        public void AcceptChanges()
        {
            // No event is raised here by the collection itself.
            foreach (CyConfigOption option in this.items)
            {
                option.AcceptChanges();
            }
        }

        /// <summary>Returns a collection holding copies of the options, without owner and handlers.</summary>
        public object Clone()
        {
            // The copies go through Add, so each gets the new collection as Parent and is hooked
            // to it; the new collection has no Parent and no Changed listeners yet.
            CyConfigOptionCollection clone = new CyConfigOptionCollection();
            foreach (CyConfigOption option in this.items)
            {
                clone.Add((CyConfigOption)option.Clone());
            }

            return clone;
        }

        public IEnumerator<CyConfigOption> GetEnumerator()
        {
            return this.items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.items.GetEnumerator();
        }

        protected virtual void OnChanged(CyConfigBaseEventArgs e)
        {
            // Read once into a local so that a listener leaving between the null test and the call
            // cannot leave a null delegate to call.
            CyConfigBaseEventHandler handler = this.Changed;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// The option's event data is passed on unchanged, so listeners see the option's action and
        /// item, not a collection action.
        /// </summary>
        private void OnItemChanged(object sender, CyConfigBaseEventArgs e)
        {
            this.OnChanged(e);
        }

        private CyConfigCategory parent;
        private readonly List<CyConfigOption> items = new List<CyConfigOption>();
    }
}
