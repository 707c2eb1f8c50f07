/*
 * A user control that lets the user keep a list of folders and web links in a two-column ListView
 * (path, user name), each row's Tag holding its PathListItem. Toolbar buttons add a folder through
 * FolderBrowserDialog or a web link through a dialog, remove the selected row, move it up or down,
 * or drop writable rows whose folder no longer exists. Each such change raises PathListChanged
 * with a FolderListBoxEventArgs naming the action and the item. ToolbarFlags decides which buttons
 * are visible, and UpdateToolbar recomputes visibility and enables Remove, Up and Down from the
 * read-only state of the selected row and its neighbours. Clicking a row that is already selected
 * opens a dialog to edit its user name. PathListItems builds a new PathList from the rows in
 * display order.
 */
using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Controls;

namespace Torvolio.WelneRel.Controls
{
    /// <summary>
    /// FolderListBox is a container with gives the ability to choose folders and
    /// mark them as  'default'- or 'catalog'-folders. Besides network paths can be choosed too. 
    /// </summary>
    public class FolderListBox : UserControl
    {
        /// <summary>
        /// AddNetworkPath is not in this set, so the web link button stays hidden unless a caller
        /// adds that flag.
        /// </summary>
        public const FolderListBoxToolbarFlags defaultToolbarFlags =
            FolderListBoxToolbarFlags.AddFolder
            | FolderListBoxToolbarFlags.RemoveFolder
            | FolderListBoxToolbarFlags.MoveUp
            | FolderListBoxToolbarFlags.MoveDown
            | FolderListBoxToolbarFlags.CheckFolders;

        #region Folgende Felder enthalten Wrapper zu den dekapselten Feldern

        private FolderBrowserDialog folderBrowserDialog;
        private ImageList imageList;
        private ToolBar toolBar;
        private ToolBarButton tbPath;
        private ToolBarButton tbAdd;
        private ToolBarButton tbRemove;
        private ToolBarButton tbUp;
        private ToolBarButton tbDown;

        private IContainer components;
        /// <summary>
        /// Bit set; UpdateToolbar tests each bit separately to show or hide one button.
        /// </summary>
        private FolderListBoxToolbarFlags toolbarFlags;
        /// <summary>
        /// Created in the constructor and disposed in Dispose.
        /// </summary>
        private StringFormat nameFormat;

        #endregion

#region Dekapselte Felder

        /// <summary>
        /// Allows duplicate folders to be added.
        /// </summary>
        private bool duplicateFoldersAllowed = true;

        /// <summary>
        /// Ability to move items up and down. If false, then no items can be moved.
        /// </summary>
        private bool areItemsMovable = true;

        #endregion

        #region  Added Items
        /// <summary>
        /// Row order is the list order reported by PathListItems, and moving rows changes it.
        /// </summary>
        private ListView foldersListView;
        private ColumnHeader foldersHeader;
        private ColumnHeader foldersDescriptionHeader; 
        /// <summary>
        /// Set by each selection change so that the MouseUp ending that same click doesn't open the
        /// name dialog; only a click on a row that is already selected does.
        /// </summary>
        private bool ignoreAfterClick;

        private ToolBarButton tbAddWebLink;

        #endregion

#region CTOR

        /// <summary>
        /// Passes the same flags as defaultToolbarFlags.
        /// </summary>
        public FolderListBox() : this(FolderListBoxToolbarFlags.AddFolder | FolderListBoxToolbarFlags.RemoveFolder | FolderListBoxToolbarFlags.MoveUp | FolderListBoxToolbarFlags.MoveDown | FolderListBoxToolbarFlags.CheckFolders)
        {
        }

        /// <summary>
        /// Wird vom Windows Form-Designer benötigt.
        /// Hat ein weiteres Flag-Parameter der die Anzeige
        /// der ToolbarItems festlegt.
        /// </summary>
        public FolderListBox(FolderListBoxToolbarFlags toolbarFlags)
        {
            // Must run before UpdateToolbar, because it creates the toolbar buttons and the
            // ListView that UpdateToolbar reads.
            this.InitializeComponent();
            nameFormat = new StringFormat();
            nameFormat.FormatFlags = StringFormatFlags.NoWrap;
            nameFormat.Trimming = StringTrimming.EllipsisPath;
            nameFormat.Alignment = StringAlignment.Near;
            nameFormat.LineAlignment = StringAlignment.Center;

            // Sets the field and updates the toolbar directly, so the update also runs when the
            // flags equal the default field value of zero.
            this.toolbarFlags = toolbarFlags;
            this.UpdateToolbar();
        }
#endregion

#region Properties

        /// <summary>
        /// Gets/Sets whether or not duplicate folders are allowed.
        /// </summary>
        [Category("Folders")]
        [DefaultValue(true)]
        [Description("Gets/Sets whether or not duplicate folders are allowed.")]
        public bool AllowDuplicates
        {
            get { return this.duplicateFoldersAllowed; }
            set { this.duplicateFoldersAllowed = value; }
        }

        /// <summary>
        /// Gets/Sets whether or not the list of folders is sorted.
        /// </summary>
        [Category("Folders")]
        [DefaultValue(true)]
        [Description("Gets/Sets whether or not the list of folders is sorted.")]
        public bool AllowItemMove
        {
            get { return this.areItemsMovable; }
            set 
            {
                // Assigning through ToolbarFlags runs UpdateToolbar whenever the bits actually
                // change. For example, false clears MoveUp and MoveDown and hides both buttons.
                this.areItemsMovable = value;
                if (this.areItemsMovable)
                {
                    this.ToolbarFlags |= FolderListBoxToolbarFlags.MoveUp;
                    this.ToolbarFlags |= FolderListBoxToolbarFlags.MoveDown;
                }
                else
                {
                    this.ToolbarFlags &= ~FolderListBoxToolbarFlags.MoveUp;
                    this.ToolbarFlags &= ~FolderListBoxToolbarFlags.MoveDown;
                }
            }
        }

        /// <summary>
        /// Gets the current collection of PathListItems.
        /// </summary>
        [Category("Folders")]
        [Description("The current collection of PathListItems.")]
        public PathList PathListItems
        {
            get
            {
                // A new list is built on every read. Rows whose Tag is not a PathListItem are
                // skipped.
                PathList listItems = new PathList();
                foreach (ListViewItem item in this.foldersListView.Items)
                {
                    PathListItem pathListItem = item.Tag as PathListItem;
                    if (pathListItem != null)
                    {
                        listItems.Add(pathListItem);
                    }
                }
                return listItems;
            }
        }

        [Category("Folders")]
        [DefaultValue(defaultToolbarFlags)]
        [Description("Indicating which toolbar items should not be visible.")]
        public FolderListBoxToolbarFlags ToolbarFlags
        {
            get { return this.toolbarFlags; }
            set
            {
                // An equal value returns early without refreshing the toolbar.
                if (this.toolbarFlags == value) return;
                this.toolbarFlags = value;
                this.UpdateToolbar();
            }
        }

        [Category("Folders")]
        [DefaultValue(defaultToolbarFlags)]
        [Description("The header text of the path column")]
        public string ClmPathHeader
        {
            get
            {
                return this.foldersHeader.Text;
            }
            set
            {
                this.foldersHeader.Text = value;
                // Update repaints the list view right away so the new header text shows.
                this.foldersListView.Update();
            }
        }

        [Category("Folders")]
        [DefaultValue(defaultToolbarFlags)]
        [Description("The text of the 'name' column header")]
        public string ClmNameHeader
        {
            get
            {
                return this.foldersDescriptionHeader.Text;
            }
            set
            {
                this.foldersDescriptionHeader.Text = value;
                this.foldersListView.Update();
            }
        }

#endregion

#region Overrrides
        protected override void Dispose(bool disposing)
        {
            if(disposing)
            {
                if(components!=null)
                {
                    components.Dispose();
                }
                // nameFormat is released only on an explicit dispose, together with the designer
                // components.
                nameFormat.Dispose();
            }
            base.Dispose( disposing );
        }
#endregion       

#region Public helpers
        /// <summary>
        /// Entfernt alle ungültigen Pfade aus der ListView.
        /// </summary>
        public void RemoveInvalidFolders()
        {
            // Can't remove items from listview while enumerating
            // so build the list of items to remove and remove them
            // when removing is safe
            System.Collections.ArrayList items = new System.Collections.ArrayList();
            // Only writable items whose path is not an existing directory are collected; read-only
            // rows stay even when their folder is gone.
            for (int i = 0; i < this.foldersListView.Items.Count; i++)
            {
                PathListItem item = this.foldersListView.Items[i].Tag as PathListItem;
                if (item != null && !item.IsReadOnly)
                {
                    if (Directory.Exists(item.Path) == false)
                    {
                        items.Add(item);
                    }
                }
            }

            foreach(PathListItem item in items)
            {
                // The clone is taken before the row goes away, and the event carries that copy.
                PathListItem evItem = (PathListItem) item.Clone();
                for (int i = 0; i < this.foldersListView.Items.Count; i++)
                {
                    // Matches by reference, so when duplicates are allowed only the exact row
                    // holding this item is removed.
                    if (this.foldersListView.Items[i].Tag == item)
                    {
                        this.foldersListView.Items.Remove(this.foldersListView.Items[i]);
                        break;
                    }
                }
                // One ItemRemoved event is raised per removed item, each after its own row is
                // gone.
                this.FirePathListChanged(new FolderListBoxEventArgs( FolderListBoxAction.ItemRemoved,evItem));
            }
        }

        /// <summary>
        /// Returns false when nothing was added; toolBar_ButtonClick raises ItemAdded only on true.
        /// </summary>
        public bool AddPathItem(PathListItem item)
        {
            // Do not add any location info items to PathList
            if (item.LocationType == PathLocation.Location)
            {
                // Location items are refused before the duplicate check, whatever AllowDuplicates
                // says.
                return false;
            }

            foreach (ListViewItem i in this.foldersListView.Items)
            {
                PathListItem pi = i.Tag as PathListItem;
                // Paths are compared case-insensitively, so the same folder in other casing counts
                // as a duplicate; this check runs only when AllowDuplicates is false.
                if (!this.duplicateFoldersAllowed && pi != null && pi.Path.ToLower() == item.Path.ToLower())
                {
                    return false;
                }
            }

            ListViewItem lvItem = new ListViewItem();
            lvItem.Text = item.Path;
            lvItem.Tag = item;

            // Read-only items are drawn in gray text and get no Remove, Up or Down (see
            // UpdateToolbar).
            if (!item.IsReadOnly)
                lvItem.ForeColor = SystemColors.MenuText;
            else
                lvItem.ForeColor = SystemColors.GrayText;

            // The second column holds the user name; foldersListView_MouseUp edits it through
            // SubItems[1].
            ListViewItem.ListViewSubItem nameItem = new ListViewItem.ListViewSubItem();
            nameItem.Text = item.UserName;
            lvItem.SubItems.Add(nameItem);

            this.foldersListView.Items.Add(lvItem);
            // Refreshing here shows the check-folders button once a PathListItem row exists.
            this.UpdateToolbar();

            return true;
        }

        public void ClearListView()
        {
            // Raises no PathListChanged and does not refresh the toolbar.
            this.foldersListView.Items.Clear();
        }
#endregion

#region Events & Event-Handlers
        /// <summary>
        /// Occurs when the list of paths has changed.
        /// </summary>
        [Description("Occurs when the property 'PathListItems' has changed.")]
        public event EventHandler PathListChanged;

        protected virtual void FirePathListChanged(EventArgs e)
        {
            if (PathListChanged != null) PathListChanged(this, e);
        }

        private void toolBar_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
        {
            if(e.Button == this.tbAdd)
            {
                if(this.folderBrowserDialog.ShowDialog() == DialogResult.OK)
                {
                    PathListItem item = new PathListItem(
                        this.folderBrowserDialog.SelectedPath,
                        Path.GetFileName(this.folderBrowserDialog.SelectedPath));

                    if (!this.AddPathItem(item))
                    {
                        return;
                    }
                        
                    this.FirePathListChanged(new FolderListBoxEventArgs(FolderListBoxAction.ItemAdded,item));
                }
            }
            else if (e.Button == this.tbRemove) // remove
            {
                // Remove is enabled only when a writable row is selected (see UpdateToolbar), so
                // SelectedItems[0] is that row.
                PathListItem evItem = (PathListItem) ((PathListItem)this.foldersListView.SelectedItems[0].Tag).Clone();
                this.foldersListView.Items.Remove(this.foldersListView.SelectedItems[0]);
                this.FirePathListChanged(new FolderListBoxEventArgs(FolderListBoxAction.ItemRemoved,evItem));
            }
            else if (e.Button == this.tbUp || e.Button == this.tbDown)
            {
                ListViewItem item = this.foldersListView.SelectedItems[0];
                int oldIndex = item.Index;
                this.foldersListView.Items.Remove(item);
                // Example: the row at index 2 moved up is removed and reinserted at 1. Up and Down
                // are enabled only when a writable neighbour exists on that side, so the new index
                // stays within the list.
                int newIndex = (e.Button == this.tbUp) ? oldIndex - 1 : oldIndex + 1;
                this.foldersListView.Items.Insert(newIndex,item);
                // Unlike removals, the event carries the row's own item, not a clone.
                this.FirePathListChanged(new FolderListBoxEventArgs(FolderListBoxAction.ItemMoved, item.Tag as PathListItem));
            }
            else if (e.Button == this.tbPath)
            {
                // Raises one ItemRemoved per removed row, not one event for the whole check.
                this.RemoveInvalidFolders();
            }
            else if (e.Button == this.tbAddWebLink)
            {
                // The using block disposes the dialog whether or not it was confirmed.
                using (CyAddWebLinkDialog doAdd = new CyAddWebLinkDialog())
                {
                if(doAdd.ShowDialog() == DialogResult.OK)
                { 
                    // The same duplicate and location rules as for folders apply to the entered
                    // link.
                    if (!this.AddPathItem(doAdd.WebLink))
                    {

                        return;
                    }

                    this.FirePathListChanged(new FolderListBoxEventArgs(FolderListBoxAction.ItemAdded,doAdd.WebLink));
                }
                }
            }
        }

        private void foldersListView_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Selection changes also re-evaluate which of Remove, Up and Down are enabled.
            this.ignoreAfterClick = true;
            this.UpdateToolbar();
        }

        /// <summary>
        /// Mouse-Up on a ListView item starts the edit mode
        /// </summary>
        private void foldersListView_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Ignore the click that changed the selection
            if (this.ignoreAfterClick)
            {
                // The flag is reset here, so the next click on the same row is treated as an edit.
                this.ignoreAfterClick = false;
                return;
            }
            // Do nothing, if not one list item is selected
            if (this.foldersListView.SelectedItems.Count == 0)
            {
                return;
            }
            PathListItem item = this.foldersListView.SelectedItems[0].Tag as PathListItem;
            if (item != null && item.IsReadOnly == false)
            {
                // Enables label editing, since this branch runs only for a writable item.
                this.foldersListView.LabelEdit = !item.IsReadOnly;
                // Index 1 is the name sub item added in AddPathItem; index 0 is the path.
                ListViewItem.ListViewSubItem subItem = this.foldersListView.SelectedItems[0].SubItems[1];

                using (EdiCatalogItemNameDialog dia = new EdiCatalogItemNameDialog())
                {
                dia.Description = subItem.Text;
                if (dia.ShowDialog(this) == DialogResult.OK)
                {
                    subItem.Text = dia.Description;
                    // Both the visible text and the item's UserName take the new name before
                    // ItemChanged is raised with that item.
                    item.UserName = subItem.Text;
                    this.FirePathListChanged(new FolderListBoxEventArgs(FolderListBoxAction.ItemChanged,item));
                }
                }
            }
        }
#endregion

#region Private helpers
        /// <summary>
        /// Recomputes button visibility from toolbarFlags and button enabled state from the current
        /// selection; it runs after flag changes, additions and selection changes.
        /// </summary>
        private void UpdateToolbar()
        {
            // add button
            if((this.toolbarFlags & FolderListBoxToolbarFlags.AddFolder) != 0)
            {
                this.tbAdd.Visible = true;
            }
            else
            {
                this.tbAdd.Visible = false;
            }

            // remove button
            if((this.toolbarFlags & FolderListBoxToolbarFlags.RemoveFolder) != 0)
            {
                this.tbRemove.Visible = true;
            }
            else
            {
                this.tbRemove.Visible = false;
            }

            // up button
            if((this.toolbarFlags & FolderListBoxToolbarFlags.MoveUp) != 0)
            {
                this.tbUp.Visible = true;
            }
            else
            {
                this.tbUp.Visible = false;
            }

            // down button
            if((this.toolbarFlags & FolderListBoxToolbarFlags.MoveDown) != 0)
            {
                this.tbDown.Visible = true;
            }
            else
            {
                this.tbDown.Visible = false;
            }

            // check-for-missing-folders button
            bool bAnyItemEditable = false;
            // The check button needs at least one PathListItem row as well as the CheckFolders
            // flag.
            foreach (ListViewItem i in this.foldersListView.Items)
            {
                if (i.Tag as PathListItem != null)
                {
                    bAnyItemEditable = true;
                    break;
                }
            }
            if (bAnyItemEditable && ((this.toolbarFlags & FolderListBoxToolbarFlags.CheckFolders) != 0))
            {
                this.tbPath.Visible = true;
            }
            else
            {
                this.tbPath.Visible = false;
            }

            // Only the AddNetworkPath flag shows the web link button.
            if ((this.toolbarFlags & FolderListBoxToolbarFlags.AddNetworkPath ) != 0)
           {
               this.tbAddWebLink.Visible = true;
           }
           else
           {
               this.tbAddWebLink.Visible = false;
           } 


            // enable/disable buttons based on selection
            this.tbRemove.Enabled = false;
            // Remove, Up and Down start disabled on each call and are re-enabled below only for a
            // writable selection.
            this.tbUp.Enabled = false;
            this.tbDown.Enabled = false;

            if (this.foldersListView.SelectedItems.Count == 0)
            {
                return;
            }

            PathListItem itemSelected = this.foldersListView.SelectedItems[0].Tag as PathListItem;
            int iIndexSelected = this.foldersListView.Items.IndexOf(this.foldersListView.SelectedItems[0]);
            // Leaves all three disabled when the selected row can't be located in Items.
            if (iIndexSelected < 0 || iIndexSelected >= this.foldersListView.Items.Count) { return; }
            // At the first or last row the neighbour is null, which keeps Up or Down disabled.
            PathListItem itemBefore = (iIndexSelected-1) >= 0 ? this.foldersListView.Items[iIndexSelected-1].Tag as PathListItem : null;
            PathListItem itemAfter  = (iIndexSelected+1) < this.foldersListView.Items.Count ? this.foldersListView.Items[iIndexSelected+1].Tag as PathListItem : null;

            // Example: rows [A writable, B read-only, C writable], C selected: Remove is enabled,
            // Up stays off because B is read-only, and Down stays off because no row follows. A
            // read-only selection returns here with all three off.
            if (!itemSelected.IsReadOnly)
            {
                this.tbRemove.Enabled = true;
            }
            else { return; }
            if (itemBefore != null && !itemBefore.IsReadOnly)
            {
                this.tbUp.Enabled = true;
            }
            if (itemAfter != null && !itemAfter.IsReadOnly)
            {
                this.tbDown.Enabled = true;
            }
        }
        #endregion

#region Designergenerierter Code
        /// <summary>
        /// The ButtonClick and ListView event wiring made here is what drives all the handlers
        /// above.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FolderListBox));
            this.folderBrowserDialog = new System.Windows.Forms.FolderBrowserDialog();
            this.imageList = new System.Windows.Forms.ImageList(this.components);
            this.toolBar = new System.Windows.Forms.ToolBar();
            this.tbPath = new System.Windows.Forms.ToolBarButton();
            this.tbAdd = new System.Windows.Forms.ToolBarButton();
            this.tbAddWebLink = new System.Windows.Forms.ToolBarButton();
            this.tbRemove = new System.Windows.Forms.ToolBarButton();
            this.tbUp = new System.Windows.Forms.ToolBarButton();
            this.tbDown = new System.Windows.Forms.ToolBarButton();
            this.foldersListView = new System.Windows.Forms.ListView();
            this.foldersHeader = new System.Windows.Forms.ColumnHeader();
            this.foldersDescriptionHeader = new System.Windows.Forms.ColumnHeader();
            this.SuspendLayout();
            // 
            // imageList
            // 
            this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("buttonImages.ImageStream")));
            this.imageList.TransparentColor = System.Drawing.Color.Magenta;
            this.imageList.Images.SetKeyName(0, "");
            this.imageList.Images.SetKeyName(1, "");
            this.imageList.Images.SetKeyName(2, "");
            this.imageList.Images.SetKeyName(3, "");
            this.imageList.Images.SetKeyName(4, "");
            this.imageList.Images.SetKeyName(5, "imgWeb16.png");
            // 
            // toolBar
            // 
            resources.ApplyResources(this.toolBar, "toolBar");
            this.toolBar.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
            this.tbPath,
            this.tbAdd,
            this.tbAddWebLink,
            this.tbRemove,
            this.tbUp,
            this.tbDown});
            this.toolBar.Divider = false;
            this.toolBar.ImageList = this.imageList;
            this.toolBar.Name = "toolBar";
            this.toolBar.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar_ButtonClick);
            // 
            // tbPath
            // 
            resources.ApplyResources(this.tbPath, "btnCheckFolders");
            this.tbPath.Name = "btnCheckFolders";
            // 
            // tbAdd
            // 
            resources.ApplyResources(this.tbAdd, "btnAddFolder");
            this.tbAdd.Name = "btnAddFolder";
            // 
            // tbAddWebLink
            // 
            resources.ApplyResources(this.tbAddWebLink, "btnAddNetworkPath");
            this.tbAddWebLink.Name = "btnAddNetworkPath";
            // 
            // tbRemove
            // 
            resources.ApplyResources(this.tbRemove, "btnRemoveFolder");
            this.tbRemove.Name = "btnRemoveFolder";
            // 
            // tbUp
            // 
            resources.ApplyResources(this.tbUp, "btnMoveUp");
            this.tbUp.Name = "btnMoveUp";
            // 
            // tbDown
            // 
            resources.ApplyResources(this.tbDown, "btnMoveDown");
            this.tbDown.Name = "btnMoveDown";
            // 
            // foldersListView
            // 
            resources.ApplyResources(this.foldersListView, "listView");
            this.foldersListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.foldersHeader,
            this.foldersDescriptionHeader});
            this.foldersListView.FullRowSelect = true;
            this.foldersListView.GridLines = true;
            this.foldersListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.foldersListView.HideSelection = false;
            this.foldersListView.LabelEdit = true;
            this.foldersListView.MultiSelect = false;
            this.foldersListView.Name = "listView";
            this.foldersListView.UseCompatibleStateImageBehavior = false;
            this.foldersListView.View = System.Windows.Forms.View.Details;
            this.foldersListView.SelectedIndexChanged += new System.EventHandler(this.foldersListView_SelectedIndexChanged);
            this.foldersListView.MouseUp += new System.Windows.Forms.MouseEventHandler(this.foldersListView_MouseUp);
            // 
            // foldersHeader
            // 
            resources.ApplyResources(this.foldersHeader, "clmPath");
            // 
            // foldersDescriptionHeader
            // 
            resources.ApplyResources(this.foldersDescriptionHeader, "clmName");
            // 
            // FolderListBox
            // 
            this.Controls.Add(this.foldersListView);
            this.Controls.Add(this.toolBar);
            this.Name = "FolderListBox";
            resources.ApplyResources(this, "$this");
            this.ResumeLayout(false);
            this.PerformLayout();
        }
#endregion

    }

    /// <summary>
    /// Event data of <see cref="FolderListBox"/>: the action and the affected PathListItem.
    /// </summary>
    public class FolderListBoxEventArgs : EventArgs 
    {
        /// <summary>
        /// Says which change happened; item is the affected PathListItem, a clone for removals.
        /// </summary>
        private FolderListBoxAction action;
        private PathListItem item;

        /// <summary>
        /// Produces Unspecified with no item.
        /// </summary>
        public FolderListBoxEventArgs()
        {
            action = FolderListBoxAction.Unspecified;
            item = null;
        }

        public FolderListBoxEventArgs(FolderListBoxAction action, PathListItem item)
        {
            this.action = action;
            this.item = item;
        }

        public FolderListBoxAction Action
        {
            get
            {
                return this.action;
            }
        }

        public PathListItem Item
        {
            get
            {
                return this.item;
            }
        }
    }
}
