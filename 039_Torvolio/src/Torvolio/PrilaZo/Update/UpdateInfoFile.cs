/*
 * Loads the downloaded update information into a list of UpdateCategory objects, each holding the
 * UpdateInfo entries listed under its Category element. Read can be called again after changing
 * Path; it rebuilds the list from scratch and either takes the whole file or leaves the list
 * empty. Entries join their category's Infos collection, which links them back to the category so
 * they can tell plug-ins and add-ons from updates.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Xml;

#endregion

namespace Torvolio.PrilaZo.Update
{
    /// <summary>
    /// The update info file (XML) the update manager downloads: the offered components by
    /// category.
    /// <code>
    /// &lt;UpdateInformation&gt;
    ///   &lt;Category Type="Updates|PlugIns|AddOns"&gt;
    ///     &lt;Info Guid="{...}" Identifier="..." Version="1.2.0.0" Name="..." Url="..." Size="1024"
    ///           Md5="..." ShutDownAppToInstall="true" ToolTipURL="..." MoreInfoURL="..."&gt;
    ///       &lt;Description&gt;...&lt;/Description&gt;
    ///     &lt;/Info&gt;
    ///   &lt;/Category&gt;
    /// &lt;/UpdateInformation&gt;
    /// </code>
    /// </summary>
    public class UpdateInfoFile
    {
        #region Constants

        private const string CategoryElement = "Category";
        private const string InfoElement = "Info";
        private const string DescriptionElement = "Description";

        #endregion

        #region Construct/initialize/dispose

        public UpdateInfoFile()
        {
            this.mCategories = new List<UpdateCategory>();
        }

        /// <summary>
        /// Reads the update info file at the given path.
        /// </summary>
        public UpdateInfoFile(string path)
            : this()
        {
            this.mPath = path;
            this.Read();
        }

        #endregion

        #region Properties

        public string Path
        {
            get { return this.mPath; }
            set { this.mPath = value; }
        }

        public List<UpdateCategory> Categories
        {
            get { return this.mCategories; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Reads the categories from the file at Path; a file that can't be read leaves none.
        /// </summary>
        public bool Read()
        {
            this.mCategories.Clear();

            try
            {
                XmlDocument document = new XmlDocument();
                document.Load(this.mPath);

                // Only Category elements directly under the root are read, and two with the same
                // Type give two separate categories.
                foreach (XmlElement categoryElement in document.DocumentElement.SelectNodes(CategoryElement))
                {
                    // Enum.Parse throws on a missing or unknown Type, which fails the whole read
                    // rather than skipping just that category.
                    UpdateCategory category = new UpdateCategory(
                        (UpdateCategoryType)Enum.Parse(typeof(UpdateCategoryType), categoryElement.GetAttribute("Type")));

                    foreach (XmlElement element in categoryElement.SelectNodes(InfoElement))
                    {
                        UpdateInfo info = new UpdateInfo();

                        // Guid is required, because new Guid throws on an empty string and so
                        // fails the read.
                        info.Guid = new Guid(element.GetAttribute("Guid"));
                        info.Identifier = element.GetAttribute("Identifier");
                        // Without Version the entry keeps a null version, so UniqueStatusID ends
                        // in an empty part (for example "{guid}_") and IsAlreadyInstalled is true
                        // for any installed version.
                        if (element.HasAttribute("Version"))
                        {
                            info.Version = new VersionInfo(element.GetAttribute("Version"));
                        }
                        info.Name = element.GetAttribute("Name");
                        info.Url = element.GetAttribute("Url");
                        // Size and ShutDownAppToInstall are optional and keep 0 and false when
                        // absent; the plain string attributes become empty strings instead of
                        // null.
                        if (element.HasAttribute("Size"))
                        {
                            info.Size = XmlConvert.ToInt64(element.GetAttribute("Size"));
                        }
                        info.Md5 = element.GetAttribute("Md5");
                        if (element.HasAttribute("ShutDownAppToInstall"))
                        {
                            info.ShutDownAppToInstall = XmlConvert.ToBoolean(element.GetAttribute("ShutDownAppToInstall"));
                        }
                        info.ToolTipURL = element.GetAttribute("ToolTipURL");
                        info.MoreInfoURL = element.GetAttribute("MoreInfoURL");

                        // Description comes from a child element's InnerText, which joins the text
                        // of all its descendants; when the element is missing, the description is
                        // an empty string.
                        XmlNode description = element.SelectSingleNode(DescriptionElement);
                        info.Description = (description != null) ? description.InnerText : string.Empty;

                        category.Infos.Add(info);
                    }

                    this.mCategories.Add(category);
                }

                return true;
            }
            catch (Exception e)
            {
                Torvolio.PrilaZo.Logging.Log(this, e);

                // Clearing here drops the categories already added before the failing element, so
                // callers see either the full file or nothing.
                this.mCategories.Clear();

                return false;
            }
        }

        #endregion

        #region Members

        private string mPath;
        private readonly List<UpdateCategory> mCategories;

        #endregion
    }
}
