using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;

namespace Torvolio.PrilaZo.Configuration
{
    /// <summary>
    /// The categories of a <see cref="CyConfig"/> or of a <see cref="CyConfigCategory"/>. A
    /// category is found by its name (case is ignored) or by a path of names separated by '\'.
    /// </summary>
    public class CyConfigCategoryCollection : IEnumerable<CyConfigCategory>, ICloneable
    {
        public event CyConfigBaseEventHandler Changed;

        /// <summary>Gets or sets the configuration or category that owns the collection.</summary>
        public CyConfigBase Parent
        {
            get { return this.parent; }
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

        public CyConfigCategory this[int index]
        {
            get { return this.items[index]; }
        }

        /// <summary>Gets the category with the name or path passed, or null.</summary>
        public CyConfigCategory this[string keyOrPath]
        {
            get { return this[keyOrPath, false]; }
        }

        /// <summary>
        /// Gets the category with the name or path passed; with <paramref name="create"/> the
        /// missing categories of the path are created, else null is returned for them.
        /// </summary>
        public CyConfigCategory this[string keyOrPath, bool create]
        {
            get
            {
                if (keyOrPath == null)
                {
                    return null;
                }

                string[] names = keyOrPath.Split(CyConfig.CategoryPathSeparators, StringSplitOptions.RemoveEmptyEntries);
                if (names.Length == 0)
                {
                    return null;
                }

                CyConfigCategoryCollection collection = this;
                CyConfigCategory category = null;

                foreach (string name in names)
                {
                    category = collection.Find(name);
                    if (category == null)
                    {
                        if (!create)
                        {
                            return null;
                        }

                        category = new CyConfigCategory(name);
                        collection.Add(category);
                    }

                    collection = category.Categories;
                }

                return category;
            }
        }

        /// <summary>Finds a category by its name or path, or returns null.</summary>
        public CyConfigCategory FindCategory(string keyOrPath)
        {
            return this[keyOrPath, false];
        }

        public int Add(CyConfigCategory category)
        {
            if (category == null)
            {
                throw new BaseArgumentNullException("category");
            }

            category.Parent = this;
            category.Changed += this.OnItemChanged;
            this.items.Add(category);
            this.OnChanged(new CyConfigBaseEventArgs(category, CyConfigBaseAction.Added));
            return this.items.Count - 1;
        }

        public bool Remove(CyConfigCategory category)
        {
            int index = this.items.IndexOf(category);
            if (index < 0)
            {
                return false;
            }

            this.RemoveAt(index);
            return true;
        }

        public void RemoveAt(int index)
        {
            CyConfigCategory category = this.items[index];
            this.items.RemoveAt(index);
            category.Changed -= this.OnItemChanged;
            category.Parent = null;
            this.OnChanged(new CyConfigBaseEventArgs(category, CyConfigBaseAction.Removed));
        }

        public void Clear()
        {
            while (this.items.Count > 0)
            {
                this.RemoveAt(this.items.Count - 1);
            }
        }

        public bool Contains(CyConfigCategory category)
        {
            return this.items.Contains(category);
        }

        public int IndexOf(CyConfigCategory category)
        {
            return this.items.IndexOf(category);
        }

        public bool HasChanges
        {
            get { return this.items.Exists(item => item.HasChanges); }
        }

        public void AcceptChanges()
        {
            foreach (CyConfigCategory category in this.items)
            {
                category.AcceptChanges();
            }
        }

        /// <summary>Reads the "category" child elements of the element the navigator stands on.</summary>
        public void ReadFromNavigator(XPathNavigator navigator)
        {
            XPathNavigator child = navigator.Clone();
            if (!child.MoveToFirstChild())
            {
                return;
            }

            do
            {
                if (child.NodeType == XPathNodeType.Element)
                {
                    CyConfigCategory category = new CyConfigCategory();
                    if (category.LoadXml(child))
                    {
                        this.Add(category);
                    }
                }
            }
            while (child.MoveToNext());
        }

        /// <summary>Writes the categories as "category" child elements of <paramref name="xmlParent"/>.</summary>
        public void WriteToXml(XmlDocument xmlDoc, XmlElement xmlParent)
        {
            foreach (CyConfigCategory category in this.items)
            {
                category.SaveXml(xmlDoc, xmlParent);
            }
        }

        /// <summary>Returns a collection holding copies of the categories, without owner and handlers.</summary>
        public object Clone()
        {
            CyConfigCategoryCollection clone = new CyConfigCategoryCollection();
            foreach (CyConfigCategory category in this.items)
            {
                clone.Add((CyConfigCategory)category.Clone());
            }

            return clone;
        }

        public IEnumerator<CyConfigCategory> GetEnumerator()
        {
            return this.items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.items.GetEnumerator();
        }

        protected virtual void OnChanged(CyConfigBaseEventArgs e)
        {
            CyConfigBaseEventHandler handler = this.Changed;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        private CyConfigCategory Find(string name)
        {
            return this.items.Find(item => string.Compare(item.ItemName, name, StringComparison.OrdinalIgnoreCase) == 0);
        }

        private void OnItemChanged(object sender, CyConfigBaseEventArgs e)
        {
            this.OnChanged(e);
        }

        private CyConfigBase parent;
        private readonly List<CyConfigCategory> items = new List<CyConfigCategory>();
    }
}
