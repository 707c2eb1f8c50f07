/*
 * Defines the list view item for a catalog entry and a comparer for sorting those items. An item
 * wraps a Shell32 FolderItem: it classifies it as file, file-system folder or special folder, and
 * fills two sub items with the modify date and size. A parameterless constructor makes the ".."
 * entry instead. The item also carries the preview name, description, image and provider that the
 * thumbnail loader sets. The comparer puts folders ahead of files and orders each group by item
 * text.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.IO;
using Shell32;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyGUI.Controls
{
    public class CatalogListViewItem : ListViewItem
    {
        private ShellItemType shellItemType = ShellItemType.None;
        private FolderItem folderItem = null;
        private Image previewImage = null;
        private ILoaderPreviewProvider previewProvider = null;
        private string previewName = string.Empty;
        private string previewDescription = string.Empty;

        private static readonly string DirUpLinkText = "..";

        /// <summary>
        /// Builds the ".." parent-folder entry. It has no FolderItem, so FileName, FileTitle and
        /// ShellFolderItem must not be used on it; IsDir is true for it.
        /// </summary>
        public CatalogListViewItem()
        {
            Text= DirUpLinkText;
            shellItemType= ShellItemType.Folder;

            SubItems.Add(new ListViewItem.ListViewSubItem(this, ""));
            SubItems.Add(new ListViewItem.ListViewSubItem(this, ""));
        }


        public CatalogListViewItem(FolderItem folderItem)
        {
            this.folderItem = folderItem;
            // Folders in the file system become Folder, other folders become SpecialFolder, and
            // anything else becomes File.
            if (folderItem.IsFolder)
            {
                if (folderItem.IsFileSystem)
                {
                    shellItemType = ShellItemType.Folder;
                }
                else
                {
                    shellItemType = ShellItemType.SpecialFolder;
                }
            }
            else
            {
                shellItemType = ShellItemType.File;
            }

            Text = folderItem.Name;

            // A modify date in 1970 or earlier is treated as no date, and an empty date sub item is
            // added.
            if (folderItem.ModifyDate.Year > 1970)
            {
                SubItems.Add(new ListViewItem.ListViewSubItem(this, folderItem.ModifyDate.ToShortDateString() + "  " + folderItem.ModifyDate.ToShortTimeString()));
            }
            else
            {
                SubItems.Add(new ListViewItem.ListViewSubItem(this, ""));
            }

            string sizeAsString = string.Empty;
            if (!folderItem.IsFolder)
            {
                FileInfo fileInfo = new FileInfo(folderItem.Path);
                // The size uses integer division, so 1500 bytes shows as "1 KB" and 500 bytes as
                // "0 KB". Folders get an empty size column.
                sizeAsString = (fileInfo.Length == 0) ? "0 KB" : (fileInfo.Length / 1024).ToString("#0 KB");
            }

            SubItems.Add(new ListViewItem.ListViewSubItem(this, sizeAsString));
        }


        public FolderItem ShellFolderItem
        {
            get
            {
                return folderItem;
            }
        }

        public string FileName
        {
            get
            {
                return folderItem.Path;
            }
        }

        public string FileTitle
        {
            get
            {
                return folderItem.Name;
            }
        }

        public bool IsDir
        {
            get
            {
                return (shellItemType == ShellItemType.Folder || shellItemType == ShellItemType.SpecialFolder);
            }
        }

        public bool IsDirUp
        {
            get
            {
                // Any item whose text is exactly ".." counts as the parent-folder entry, not only
                // items made by the parameterless constructor.
                return Text.Equals(DirUpLinkText);
            }
        }

        public Image PreviewImage
        {
            set
            {
                // Setting a new image disposes the old one, so the item owns its preview image.
                if (previewImage != null)
                {
                    previewImage.Dispose();
                }

                previewImage = value;
            }

            get
            {
                return previewImage;
            }
        }

        public string PreviewName
        {
            set
            {
                previewName = value;
            }

            get
            {
                return previewName;
            }
        }

        public string PreviewDescription
        {
            set
            {
                previewDescription = value;
            }

            get
            {
                return previewDescription;
            }
        }

        public ILoaderPreviewProvider PreviewProvider
        {
            set
            {
                previewProvider = value;
            }

            get
            {
                return previewProvider;
            }
        }
        
        public override object Clone()
        {
            // The base clone provides text, sub items and similar state. Only folderItem and
            // shellItemType are copied on top of that; the preview fields are not.
            ListViewItem copy = (ListViewItem)base.Clone();
            CatalogListViewItem item = copy as CatalogListViewItem;
            // Mono's ListViewItem.Clone makes a plain ListViewItem: its texts go into an item of this type.
            if (item == null)
            {
                // The parameterless constructor adds two empty sub items and ".." text, so the
                // text is overwritten and the extra sub items are removed before the copy's sub
                // items are added back.
                item = new CatalogListViewItem { Text = copy.Text, Name = copy.Name, ImageIndex = copy.ImageIndex, Tag = copy.Tag, ToolTipText = copy.ToolTipText };
                while (item.SubItems.Count > 1)
                    item.SubItems.RemoveAt(1);
                for (int i = 1; i < copy.SubItems.Count; i++)
                    item.SubItems.Add(copy.SubItems[i].Text);
            }
            item.folderItem= folderItem;
            item.shellItemType= shellItemType;

            return item;
        }
    }


    /// <summary>
    /// Used as a ListView sorter: folders, including "..", come before files, and items of the same
    /// kind are ordered by String.Compare on their text.
    /// </summary>
    public class CatalogListViewSorter : System.Collections.IComparer
    {
        public int Compare(object obj1, object obj2)
        {
            CatalogListViewItem item1 = (CatalogListViewItem)obj1;
            CatalogListViewItem item2 = (CatalogListViewItem)obj2;
            // A null argument raises BaseArgumentException.
            if (item1 == null || item2 == null)
            {
                throw new BaseArgumentException("CompareTo: 'object' is not a 'CatalogListViewItem'.");
            }

            if (item1.IsDir != item2.IsDir)
            {
                return (item1.IsDir) ? -1 : 1;
            }

            return String.Compare(item1.Text, item2.Text);
        }
    }
}
