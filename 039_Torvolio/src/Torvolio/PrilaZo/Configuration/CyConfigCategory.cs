using System;
using System.Xml;
using System.Xml.XPath;

namespace Torvolio.PrilaZo.Configuration
{
    /// <summary>
    /// A named group of a configuration: holds options and sub categories. In the file it
    /// stands as a "category" element with a "name" attribute, its options and its sub
    /// categories.
    /// </summary>
    public class CyConfigCategory : CyConfigBase
    {
        public CyConfigCategory()
        {
        }

        public CyConfigCategory(string itemName)
            : base(itemName)
        {
        }

        public CyConfigCategory(string itemName, string category)
            : base(itemName, category)
        {
        }

        /// <summary>Copies the category with copies of its options and sub categories.</summary>
        public CyConfigCategory(CyConfigCategory category)
            : base(category)
        {
            if (category.options != null)
            {
                this.Options = (CyConfigOptionCollection)category.options.Clone();
            }

            if (category.categories != null)
            {
                this.Categories = (CyConfigCategoryCollection)category.categories.Clone();
            }
        }

        /// <summary>Gets or sets the collection holding this category.</summary>
        public CyConfigCategoryCollection Parent
        {
            get { return this.parent; }
            set { this.parent = value; }
        }

        /// <summary>Gets the sub categories (created when first asked for).</summary>
        public CyConfigCategoryCollection Categories
        {
            get
            {
                if (this.categories == null)
                {
                    this.Categories = new CyConfigCategoryCollection();
                }

                return this.categories;
            }

            set
            {
                this.categories = value;
                this.categories.Parent = this;
                this.categories.Changed += this.OnChanged;
            }
        }

        /// <summary>Gets the options (created when first asked for).</summary>
        public CyConfigOptionCollection Options
        {
            get
            {
                if (this.options == null)
                {
                    this.Options = new CyConfigOptionCollection();
                }

                return this.options;
            }

            set
            {
                this.options = value;
                this.options.Parent = this;
                this.options.Changed += this.OnChanged;
            }
        }

        /// <summary>
        /// Returns the value of the option <paramref name="key"/>, or <paramref name="defaultValue"/>
        /// when there is no such option or its value can't be given as <typeparamref name="T"/>.
        /// </summary>
        public T GetValue<T>(string key, T defaultValue)
        {
            CyConfigOption option = this.Options[key];
            if (option == null || option.Value == null)
            {
                return defaultValue;
            }

            if (option.Value is T)
            {
                return (T)option.Value;
            }

            try
            {
                Type type = typeof(T);
                if (type.IsEnum)
                {
                    return (T)Enum.ToObject(type, option.Value);
                }

                return (T)Convert.ChangeType(option.Value, type, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// Reads the option <paramref name="key"/> into <paramref name="value"/>; when there is no
        /// such option or its value can't be given as <typeparamref name="T"/>, value keeps what it holds.
        /// </summary>
        public void ReadEntry<T>(string key, ref T value)
        {
            value = this.GetValue<T>(key, value);
        }

        /// <summary>Sets the value of the option <paramref name="key"/>, creating the option if needed.</summary>
        public void SetValue(string key, object value)
        {
            this.Options[key, true].Value = value;
        }

        /// <summary>
        /// The option <paramref name="key"/> of the sub category <paramref name="category"/>, or
        /// <paramref name="defaultValue"/> when there is none.
        /// </summary>
        public object this[string category, string key, object defaultValue]
        {
            get
            {
                CyConfigCategory sub = this.FindCategory(category);
                CyConfigOption option = sub == null ? null : sub.Options[key];
                if (option == null || option.Value == null)
                    return defaultValue;
                if (defaultValue == null || defaultValue.GetType().IsInstanceOfType(option.Value))
                    return option.Value;
                try
                {
                    Type type = defaultValue.GetType();
                    return type.IsEnum ? Enum.ToObject(type, option.Value)
                        : Convert.ChangeType(option.Value, type, System.Globalization.CultureInfo.InvariantCulture);
                }
                catch (Exception)
                {
                    return defaultValue;
                }
            }
        }

        /// <summary>
        /// The option <paramref name="key"/> of the sub category <paramref name="category"/> (null when
        /// there is none); setting it creates the category and the option as needed.
        /// </summary>
        public object this[string category, string key]
        {
            get { return this[category, key, null]; }
            set { this.Categories[category, true].SetValue(key, value); }
        }

        /// <summary>Finds a sub category by its name or its path of names (separated by '\').</summary>
        public CyConfigCategory FindCategory(string keyOrPath)
        {
            return this.Categories.FindCategory(keyOrPath);
        }

        #region CyConfigBase Members

        public override string FullPath
        {
            get
            {
                if (this.parent == null || this.parent.FullPath == null)
                {
                    return base.FullPath;
                }

                return this.parent.FullPath + CyConfig.DefaultPathSeparator + base.FullPath;
            }
        }

        public override CyConfig Configuration
        {
            get
            {
                return this.parent != null ? this.parent.Configuration : base.Configuration;
            }
        }

        public override bool HasChanges
        {
            get
            {
                return base.HasChanges ||
                    (this.options != null && this.options.HasChanges) ||
                    (this.categories != null && this.categories.HasChanges);
            }

            set
            {
                base.HasChanges = value;
            }
        }

        public override void AcceptChanges()
        {
            if (this.options != null)
            {
                this.options.AcceptChanges();
            }

            if (this.categories != null)
            {
                this.categories.AcceptChanges();
            }

            base.AcceptChanges();
        }

        public override object Clone()
        {
            CyConfigCategory category = new CyConfigCategory(this);
            category.ResetChanged();
            return category;
        }

        #endregion

        #region XML

        internal bool LoadXml(XPathNavigator navigator)
        {
            if (string.Compare(navigator.Name, "category", true) != 0)
            {
                return false;
            }

            XPathNavigator attr = navigator.Clone();
            if (attr.MoveToFirstAttribute())
            {
                do
                {
                    switch (attr.Name)
                    {
                        case "name":
                            this.ItemName = attr.Value;
                            break;
                        case "category":
                            this.Category = attr.Value;
                            break;
                        case "hidden":
                            this.Hidden = XmlConvert.ToBoolean(attr.Value);
                            break;
                        case "readonly":
                            this.ReadOnly = XmlConvert.ToBoolean(attr.Value);
                            break;
                    }
                }
                while (attr.MoveToNextAttribute());
            }

            XPathNavigator child = navigator.Clone();
            if (child.MoveToFirstChild())
            {
                do
                {
                    if (child.NodeType != XPathNodeType.Element)
                    {
                        continue;
                    }

                    if (string.Compare(child.Name, "option", true) == 0)
                    {
                        CyConfigOption option = new CyConfigOption();
                        if (option.LoadXml(child))
                        {
                            this.Options.Add(option);
                        }
                    }
                    else if (string.Compare(child.Name, "category", true) == 0)
                    {
                        CyConfigCategory category = new CyConfigCategory();
                        if (category.LoadXml(child))
                        {
                            this.Categories.Add(category);
                        }
                    }
                }
                while (child.MoveToNext());
            }

            return true;
        }

        internal void SaveXml(XmlDocument xmlDoc, XmlElement xmlParent)
        {
            XmlElement xmlCategory = xmlDoc.CreateElement("category");
            xmlCategory.SetAttribute("name", this.ItemName);
            if (!string.IsNullOrEmpty(this.Category))
            {
                xmlCategory.SetAttribute("category", this.Category);
            }

            if (this.Hidden)
            {
                xmlCategory.SetAttribute("hidden", XmlConvert.ToString(this.Hidden));
            }

            if (this.ReadOnly)
            {
                xmlCategory.SetAttribute("readonly", XmlConvert.ToString(this.ReadOnly));
            }

            xmlParent.AppendChild(xmlCategory);

            if (this.options != null)
            {
                foreach (CyConfigOption option in this.options)
                {
                    option.SaveXml(xmlDoc, xmlCategory);
                }
            }

            if (this.categories != null)
            {
                this.categories.WriteToXml(xmlDoc, xmlCategory);
            }
        }

        #endregion

        private CyConfigCategoryCollection parent;
        private CyConfigCategoryCollection categories;
        private CyConfigOptionCollection options;
    }
}
