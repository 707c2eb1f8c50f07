/*
 * Base item of the configuration tree: it keeps a name, a category, Hidden and ReadOnly flags and
 * a change flag. It raises Changed whenever one of the four properties is set to a different
 * value. OnChanged is both the method that raises the event and the handler that parents subscribe
 * to child events, so notifications travel upward, while only an item whose path matches the
 * event's item marks itself changed.
 */
using System;
using System.ComponentModel;
using System.Xml.XPath;


namespace Torvolio.PrilaZo.Configuration
{
    public class CyConfigBase : ICloneable, ICyConfigBaseServices
    {

        public CyConfigBase()
        {
        }

        public CyConfigBase(string itemName)
            : this()
        {
            this.itemName = itemName;
        }

        public CyConfigBase(string itemName, string category)
            : this(itemName)
        {
            this.category = category;
        }

        /// <summary>
        /// Copies the four properties but neither the change flag nor any Changed handlers.
        /// </summary>
        public CyConfigBase(CyConfigBase item)
            : this(item.ItemName, item.Category)
        {
            this.hidden = item.Hidden;
            this.readOnly = item.ReadOnly;
        }

        #region ICyConfigBase Interface Members

        /// <summary>
        /// Each of these setters returns early on an equal value, so assigning the current value
        /// raises nothing.
        /// </summary>
        public string ItemName { get { return itemName; } set { if (itemName == value) return; itemName = value; OnChanged(this, new CyConfigBaseEventArgs(this, CyConfigBaseAction.Changed)); } }

        public virtual string Category { get { return category; } set { if (category == value) return; category = value; OnChanged(this, new CyConfigBaseEventArgs(this, CyConfigBaseAction.Changed)); } }

        public virtual bool Hidden { get { return hidden; } set { if (hidden == value) return; hidden = value; OnChanged(this, new CyConfigBaseEventArgs(this, CyConfigBaseAction.Changed)); } }

        public virtual bool ReadOnly { get { return readOnly; } set { if (readOnly == value) return; readOnly = value; OnChanged(this, new CyConfigBaseEventArgs(this, CyConfigBaseAction.Changed)); } }

        public virtual string FullPath
        {
            get
            {
                return itemName;
            }
        }

        public virtual CyConfig Configuration
        {
            get
            {
                return null;
            }
        }

        #endregion

        #region ICyConfig Interface Members

        /// <summary>
        /// Matches exact types only, so any subclass not listed here gets Null.
        /// </summary>
        public CyConfigBaseType GetElementType()
        {
            System.Type type = this.GetType();

            if (type != null)
            {
                if (type == typeof(CyConfigBase))
                {
                    return CyConfigBaseType.CyConfigBase;
                }
                else if (type == typeof(CyConfigOption))
                {
                    return CyConfigBaseType.CyConfigOption;
                }
                else if (type == typeof(CyConfigCategory))
                {
                    return CyConfigBaseType.CyConfigCategory;
                }
                else if (type == typeof(CyConfig))
                {
                    return CyConfigBaseType.CyConfig;
                }
            }
            return CyConfigBaseType.Null;
        }

        public virtual Object Clone()
        {
            return new CyConfigBase(this);
        }

        public event CyConfigBaseEventHandler Changed;

        public virtual bool HasChanges
        {
            get
            {
                return this.hasChanges;
            }

            set
            {
                this.hasChanges = value;
            }
        }

        public virtual void AcceptChanges()
        {
            this.HasChanges = false;
        }

        /// <summary>
        /// HasChanges is set only when the event's item has the same FullPath as this item,
        /// compared without case; events that merely pass through from child items are forwarded
        /// unchanged. Exceptions from handlers, or from a null item, are logged and not passed on.
        /// </summary>
        public virtual void OnChanged(object sender, CyConfigBaseEventArgs e)
        {
            try
            {
                if (string.Compare(this.FullPath, e.Item.FullPath, true) == 0)
                {
                    this.hasChanges = true;
                }

                if (Changed != null)
                {
                    Changed(sender, e);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "OnChanged", ex.ToString(), LoggingType.ExceptionCaught);
            }
        }

        /// <summary>
        /// Removes every subscriber from the invocation list one by one, under a lock on this
        /// instance; CyConfig.Clone calls it on each new copy.
        /// </summary>
        public virtual void ResetChanged()
        {
            lock (this)
            {
                if (null != Changed)
                {
                    Delegate[] items = Changed.GetInvocationList();
                    if (null != items)
                    {
                        foreach (Delegate item in items)
                        {
                            Changed -= (CyConfigBaseEventHandler)item;
                        }
                    }
                }
            }
        }

        #endregion

        private string itemName = string.Empty;

        private string category = string.Empty;

        private bool hidden = false;

        private bool readOnly = false;

        private bool hasChanges = false;
    }
}
