/*
 * Provides a three-tab color picker built from list boxes that ColorRegistry fills, plus the node
 * model and tree view used to browse a catalog of categories, producers, products and info pages,
 * and a small marker control. The picker's Color setter pushes a value into the matching tab. Each
 * list box's ColorChanged flows back through OnColorChanged, which updates the current color and
 * raises the picker's own event. Catalog data arrives as CatalogTreeNode objects, which
 * CatalogTreeView wraps in TreeNodes that keep the catalog node in Tag and show an icon chosen by
 * the node's class. Double-clicks on the tree are re-raised as CatalogTreeNodeDoubleClick,
 * carrying the node and the click point.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.CatalogTreeView;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.PrilaZo.Configuration;

namespace ColorLists
{
    /// <summary>
    /// List box of the custom color slots, shown on the picker's first tab.
    /// </summary>
    internal class CustomColorsListBox : Torvolio.CyGUI.Controls.ColorSelection.ColorsListBox
    {
        public CustomColorsListBox()
        {
            // Filled once, at construction, from a copy of ColorRegistry's custom colors. A later
            // registry change reaches this list only if the caller also replaces the item, as
            // ChangeCustomColor_Click does.
            this.Items.AddRange(ColorRegistry.GetCustomColors());
        }
    }
}

namespace Torvolio.CyGUI.Controls.ColorSelection
{
    /// <summary>
    /// Wraps the custom, named and system color lists in separate tabs and exposes one current
    /// color. DefaultEvent makes ColorChanged the handler the designer creates on double-click.
    /// </summary>
    [DefaultEvent("ColorChanged")]
    [ToolboxItem(true)]
    public class MultiTabColorPicker : UserControl
    {
        /// <summary>
        /// True only while the Color setter runs, so selection changes it makes in the lists do not
        /// raise ColorChanged to outside subscribers.
        /// </summary>
        private bool isSettingColor;
        /// <summary>
        /// Menu with a single item for editing a custom color. OnColorChanged attaches it to the
        /// custom list only while that list is the source of the change and has a selection.
        /// </summary>
        private readonly System.Windows.Forms.ContextMenu customColorMenu;
        private System.Windows.Forms.Panel panel;
        private Infragistics.Win.UltraWinTabControl.UltraTabControl tabControl;
        private Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage sharedControlsPage;
        private Infragistics.Win.UltraWinTabControl.UltraTabPageControl tabPageCustom;
        private ColorLists.CustomColorsListBox lstCustomColors;
        private Infragistics.Win.UltraWinTabControl.UltraTabPageControl tabPageNamed;
        private NamedColorsListBox lstNamedColors;
        private Infragistics.Win.UltraWinTabControl.UltraTabPageControl tabPageSystem;
        private ColorLists.SystemColorsListBox lstSystemColors;
        [Category("Behavior")]
        [Description("Event fired when user changes or selects a color.")]
        public event ColorChangedEventHandler ColorChanged;

        /// <summary>
        /// Last color picked or set. It starts as White before anything is selected.
        /// </summary>
        private Color currentColor = Color.White;
        public MultiTabColorPicker()
        {
            this.InitializeComponent();
            // The handlers are attached after InitializeComponent because the list fields are
            // created there. All three lists share OnColorChanged and are told apart by the
            // sender.
            lstCustomColors.ColorChanged += new ColorChangedEventHandler(this.OnColorChanged);
            lstNamedColors.ColorChanged += new ColorChangedEventHandler(this.OnColorChanged);
            lstSystemColors.ColorChanged += new ColorChangedEventHandler(this.OnColorChanged);
            customColorMenu = new System.Windows.Forms.ContextMenu();
            // The menu text is looked up in resources under the key mnuChangeCustomColor.
            customColorMenu.MenuItems.Add(ResourceHelper.GetString("mnuChangeCustomColor"), new EventHandler(this.ChangeCustomColor_Click));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Removes the three handlers added in the constructor. A new delegate to the same
                // method and target compares equal to the earlier one, so it is removed.
                lstCustomColors.ColorChanged -= new ColorChangedEventHandler(this.OnColorChanged);
                lstNamedColors.ColorChanged -= new ColorChangedEventHandler(this.OnColorChanged);
                lstSystemColors.ColorChanged -= new ColorChangedEventHandler(this.OnColorChanged);
            }
            base.Dispose(disposing);
        }

        public Color Color
        {
            get { return currentColor; }
            set
            {
                // Raised before the lists are touched. Clearing and setting their selections can
                // fire ColorChanged, and OnColorChanged then keeps those events from reaching
                // subscribers.
                this.isSettingColor = true;
                // Clearing all three lists first means that selecting a color in one tab leaves no
                // stale selection in the others.
                lstCustomColors.SelectedIndex = -1;
                lstNamedColors.SelectedIndex = -1;
                lstSystemColors.SelectedIndex = -1;
                // System colors are checked first because a system color also reports
                // IsNamedColor. For example, SystemColors.Window goes to the system tab, Color.Red
                // to the named tab, and Color.FromArgb(10, 20, 30) to the custom tab.
                if (value.IsSystemColor)
                {
                    tabControl.SelectedTab = tabPageSystem.Tab;
                    lstSystemColors.SelectedItem = (object)value;
                }
                else if (value.IsNamedColor)
                {
                    tabControl.SelectedTab = tabPageNamed.Tab;
                    lstNamedColors.SelectedItem = (object)value;
                }
                else
                {
                    tabControl.SelectedTab = tabPageCustom.Tab;
                    lstCustomColors.SelectedItem = (object)value;
                }
                // Stored after the selections are made, so any value that OnColorChanged wrote
                // from list events during this setter is replaced by the value actually set; the
                // flag is cleared only after that.
                currentColor = value;
                this.isSettingColor = false;
            }
        }

        [Category("Appearance")]
        [Description("Sort order for colors in the named colors listbox.")]
        [DefaultValue(ColorsSortOrder.HSB)]
        public ColorsSortOrder NamedColorsSortOrder
        {
            get
            {
                return lstNamedColors.SortOrder;
            }

            set
            {
                // Setting this rebuilds the named list even when the order is unchanged, and
                // clearing the items drops its selection.
                lstNamedColors.SortOrder = value;
            }
        }

        /// <summary>
        /// Handles ColorChanged from all three lists. It records the new color and shows the edit
        /// menu only when the event came from the custom list with an item selected. It forwards
        /// the event, with the list as sender, unless the Color setter is running or nobody has
        /// subscribed.
        /// </summary>
        protected virtual void OnColorChanged(object sender, ColorChangedEventArgs e)
        {
            // Updated even while the Color setter runs; the setter overwrites it at its end.
            this.currentColor = e.CurrentColor;
            if (sender == lstCustomColors && lstCustomColors.SelectedItem != null)
                lstCustomColors.ContextMenu = customColorMenu;
            else
                lstCustomColors.ContextMenu = null;
            if (this.isSettingColor || this.ColorChanged == null)
                return;
            this.ColorChanged(sender, e);
        }

        /// <summary>
        /// Opens a color dialog seeded with the selected custom color. On OK, it writes the choice
        /// both to ColorRegistry and to the list item at the same index, because the list holds its
        /// own copy of the registry's colors.
        /// </summary>
        private void ChangeCustomColor_Click(object c, EventArgs e)
        {
            // Returns without action when nothing is selected, since the index used below would
            // otherwise be -1.
            if (lstCustomColors == null || lstCustomColors.SelectedItem == null)
                return;
            System.Windows.Forms.ColorDialog colorDialog = new System.Windows.Forms.ColorDialog();
            colorDialog.Color = (Color)lstCustomColors.SelectedItem;
            // Cancelling or closing the dialog leaves both the list and the registry unchanged.
            if (colorDialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                return;
            // The list index doubles as the registry slot number. ColorRegistry ignores indexes
            // outside its slot count, but the list item is still replaced.
            ColorLists.ColorRegistry.UpdateCustomColor(lstCustomColors.SelectedIndex, colorDialog.Color);
            lstCustomColors.Items[lstCustomColors.SelectedIndex] = (object)colorDialog.Color;
            // Selects the replaced entry again, and Invalidate repaints the owner-drawn list so
            // the swatch shows the new color.
            lstCustomColors.SelectedItem = lstCustomColors.Items[lstCustomColors.SelectedIndex];
            lstCustomColors.Invalidate();
        }

        /// <summary>
        /// Builds the bordered panel that holds the tab control and places each list on its own
        /// page, in the tab order custom, named, system. Text and layout come from the resource
        /// file. The Color setter later switches pages through these same tab page fields.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MultiTabColorPicker));
            Infragistics.Win.UltraWinTabControl.UltraTab ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
            Infragistics.Win.UltraWinTabControl.UltraTab ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
            Infragistics.Win.UltraWinTabControl.UltraTab ultraTab3 = new Infragistics.Win.UltraWinTabControl.UltraTab();
            this.tabPageCustom = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
            this.lstCustomColors = new ColorLists.CustomColorsListBox();
            this.tabPageNamed = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
            this.lstNamedColors = new NamedColorsListBox();
            this.tabPageSystem = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
            this.lstSystemColors = new ColorLists.SystemColorsListBox();
            this.panel = new System.Windows.Forms.Panel();
            this.tabControl = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
            this.sharedControlsPage = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
            this.tabPageCustom.SuspendLayout();
            this.tabPageNamed.SuspendLayout();
            this.tabPageSystem.SuspendLayout();
            this.panel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
            this.tabControl.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabPageCustom
            // 
            this.tabPageCustom.Controls.Add(this.lstCustomColors);
            resources.ApplyResources(this.tabPageCustom, "tabPageCustom");
            this.tabPageCustom.Name = "tabPageCustom";
            // 
            // lstCustomColors
            // 
            this.lstCustomColors.BackColor = System.Drawing.SystemColors.Window;
            this.lstCustomColors.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lstCustomColors, "lstCustomColors");
            this.lstCustomColors.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.lstCustomColors.Name = "lstCustomColors";
            // 
            // tabPageNamed
            // 
            this.tabPageNamed.Controls.Add(this.lstNamedColors);
            resources.ApplyResources(this.tabPageNamed, "tabPageNamed");
            this.tabPageNamed.Name = "tabPageNamed";
            // 
            // lstNamedColors
            // 
            this.lstNamedColors.BackColor = System.Drawing.SystemColors.Window;
            this.lstNamedColors.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lstNamedColors, "lstNamedColors");
            this.lstNamedColors.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.lstNamedColors.Name = "lstNamedColors";
            this.lstNamedColors.SortOrder = ColorsSortOrder.HSB;
            // 
            // tabPageSystem
            // 
            this.tabPageSystem.Controls.Add(this.lstSystemColors);
            resources.ApplyResources(this.tabPageSystem, "tabPageSystem");
            this.tabPageSystem.Name = "tabPageSystem";
            // 
            // lstSystemColors
            // 
            this.lstSystemColors.BackColor = System.Drawing.SystemColors.Window;
            this.lstSystemColors.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.lstSystemColors, "lstSystemColors");
            this.lstSystemColors.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.lstSystemColors.Name = "lstSystemColors";
            // 
            // panel
            // 
            this.panel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel.Controls.Add(this.tabControl);
            resources.ApplyResources(this.panel, "panel");
            this.panel.Name = "panel";
            // 
            // tabControl
            // 
            this.tabControl.Controls.Add(this.sharedControlsPage);
            this.tabControl.Controls.Add(this.tabPageCustom);
            this.tabControl.Controls.Add(this.tabPageNamed);
            this.tabControl.Controls.Add(this.tabPageSystem);
            resources.ApplyResources(this.tabControl, "tabControl");
            this.tabControl.Name = "tabControl";
            this.tabControl.SharedControlsPage = this.sharedControlsPage;
            ultraTab1.TabPage = this.tabPageCustom;
            resources.ApplyResources(ultraTab1, "ultraTab1");
            ultraTab1.ForceApplyResources = "";
            ultraTab2.TabPage = this.tabPageNamed;
            resources.ApplyResources(ultraTab2, "ultraTab2");
            ultraTab2.ForceApplyResources = "";
            ultraTab3.TabPage = this.tabPageSystem;
            resources.ApplyResources(ultraTab3, "ultraTab3");
            ultraTab3.ForceApplyResources = "";
            this.tabControl.Tabs.AddRange(new Infragistics.Win.UltraWinTabControl.UltraTab[] {
            ultraTab1,
            ultraTab2,
            ultraTab3});
            // 
            // sharedControlsPage
            // 
            resources.ApplyResources(this.sharedControlsPage, "ultraTabSharedControlsPage1");
            this.sharedControlsPage.Name = "ultraTabSharedControlsPage1";
            // 
            // MultiTabColorPicker
            // 
            this.Controls.Add(this.panel);
            this.Name = "MultiTabColorPicker";
            resources.ApplyResources(this, "$this");
            this.tabPageCustom.ResumeLayout(false);
            this.tabPageNamed.ResumeLayout(false);
            this.tabPageSystem.ResumeLayout(false);
            this.panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }

    /// <summary>
    /// List of the named colors from ColorRegistry in a chosen sort order. The items are rebuilt
    /// whenever the order is set.
    /// </summary>
    public class NamedColorsListBox : ColorsListBox
    {
        private ColorsSortOrder sortOrder;
        public NamedColorsListBox()
        {
            // Going through the property rather than the field fills the list at construction. The
            // picker's InitializeComponent sets HSB again, which rebuilds the list a second time.
            this.SortOrder = ColorsSortOrder.HSB;
        }

        public ColorsSortOrder SortOrder
        {
            get
            {
                return sortOrder;
            }
            set
            {
                sortOrder = value;
                this.Items.Clear();
                // The items come from a freshly sorted copy, so reordering here never alters the
                // registry's cached list.
                this.Items.AddRange(ColorLists.ColorRegistry.GetSortedNamedColors(value));
                // Forces the owner-drawn list to repaint in the new order.
                this.Invalidate();
            }
        }
    }
}

namespace Torvolio.CyGUI.Controls.CatalogTreeView
{
    /// <summary>
    /// Klasse für die Behandlung von Hersteller-Informationsseiten
    /// </summary>
    public class CatalogTreeNodeProducerInfo : CatalogTreeNode
    {
        /// <summary>
        /// Starts empty because GetHashCode calls this field's GetHashCode without a null check.
        /// </summary>
        private string pathToHtmlInfo = string.Empty;

        public CatalogTreeNodeProducerInfo()
        {
            // NodeType is one of the fields that CatalogTreeNode.Equals compares. CatalogTreeView
            // chooses the icon from the class instead.
            this.NodeType = CatalogTreeNodeType.Producer;
        }

        /// <summary>
        /// Path to HTML file
        /// </summary>
        public string PathToHTMLInfo
        {
            get
            {
                return this.pathToHtmlInfo;
            }
            set
            {
                this.pathToHtmlInfo = value;
            }
        }

        /// <summary>
        /// Equal only when the base fields match and obj is also a producer info node with the same
        /// HTML path. The base call already returns false for null and for objects that are not
        /// catalog nodes.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!base.Equals(obj))
                return false;
            CatalogTreeNodeProducerInfo nodeProducerInfo = obj as CatalogTreeNodeProducerInfo;
            if (nodeProducerInfo == (CatalogTreeNodeProducerInfo)null)
                return false;
            return this.pathToHtmlInfo == nodeProducerInfo.pathToHtmlInfo;
        }

        public override int GetHashCode()
        {
            // Combines the base hash with the path hash by XOR, so nodes that are equal by Equals
            // also hash alike.
            return base.GetHashCode() ^ this.pathToHtmlInfo.GetHashCode();
        }

        /// <summary>
        /// Casting to object compares references and avoids calling this operator recursively. Two
        /// nulls or the same instance are equal, a single null is unequal, and otherwise Equals
        /// decides.
        /// </summary>
        public static bool operator ==(CatalogTreeNodeProducerInfo left, CatalogTreeNodeProducerInfo right)
        {
            if ((object)left == (object)right)
                return true;
            if ((object)left == null || (object)right == null)
                return false;
            else
                return left.Equals((object)right);
        }

        /// <summary>
        /// Defined as the negation of == so the two operators cannot disagree.
        /// </summary>
        public static bool operator !=(CatalogTreeNodeProducerInfo left, CatalogTreeNodeProducerInfo right)
        {
            return !(left == right);
        }
    }

    /// <summary>
    /// Orders CatalogTreeNode objects by PreviewDescription, ignoring case, under the current
    /// culture. For example, "beam" and "Beam" compare as 0, and "Axle" sorts before "beam".
    /// Objects that are not CatalogTreeNode make the casts throw InvalidCastException.
    /// </summary>
    public class CatalogTreeNodeSorter : System.Collections.IComparer
    {
        public int Compare(object x, object y)
        {
            CatalogTreeNode foo = (CatalogTreeNode)x;
            CatalogTreeNode boo = (CatalogTreeNode)y;
            System.Collections.CaseInsensitiveComparer myComparer = new System.Collections.CaseInsensitiveComparer();
            return myComparer.Compare(foo.PreviewDescription, boo.PreviewDescription);
        }
    }

    /// <summary>
    /// Klasse für die Behandlung von Kategorie-Knoten
    /// </summary>
    public class CatalogTreeNodeCategory : CatalogTreeNode
    {
        /// <summary>
        /// The database ids start empty rather than null, and the category type stays
        /// CatalogIncluded until it is set.
        /// </summary>
        private string categoryDbId = string.Empty;
        private string catalogDbId = string.Empty;
        private CatalogTreeNodeCategoryType categoryType = CatalogTreeNodeCategoryType.CatalogIncluded;

        public CatalogTreeNodeCategory()
        {
            // NodeType takes part in base equality. The tree icon depends on the class, not on
            // this value.
            this.NodeType = CatalogTreeNodeType.Category;
        }

        /// <summary>
        /// The Category ID in the database
        /// </summary>
        public string CategoryDBID
        {
            get
            {
                return this.categoryDbId;
            }
            set
            {
                this.categoryDbId = value;
            }
        }

        public CatalogTreeNodeCategoryType CategoryType
        {
            get
            {

                return this.categoryType;
            }
            set
            {
                this.categoryType = value;
            }
        }

        public string CatalogDBID
        {
            get
            {
                return this.catalogDbId;
            }
            set
            {
                this.catalogDbId = value;
            }
        }
    }

    /// <summary>
    /// Klasse für die Behandlung von Info-Seiten
    /// </summary>
    public class CatalogTreeNodeInfo : CatalogTreeNode
    {
        private string infoFile = string.Empty;

        public CatalogTreeNodeInfo()
        {
            // Info nodes are tagged Presentation. As with the other node classes, CatalogTreeView
            // picks the icon from the class.
            this.NodeType = CatalogTreeNodeType.Presentation;
        }

        /// <summary>
        /// Info-File (RTF) relativ zum RootDirectory.
        /// </summary>
        public string InfoFile
        {
            get
            {
                return this.infoFile;
            }
            set
            {
                this.infoFile = value;
            }
        }
    }

    /// <summary>
    /// Klasse für die Behandlung von Hersteller-Knoten
    /// </summary>
    public class CatalogTreeNodeProducer : CatalogTreeNode
    {
        /// <summary>
        /// The contact fields and images start null, apart from pathToHtmlInfo, which starts empty.
        /// None of them take part in equality, which compares only the base fields.
        /// </summary>
        private string country;
        private string name;
        private string address1;
        private string address2;
        private string postalCode;
        private string town;
        private string phone;
        private string url;
        private Image smallIcon;
        private Image largeIcon;
        private Image logo;
        private string pathToHtmlInfo = string.Empty;
        private string fax;
        private string mailAddress;

        public CatalogTreeNodeProducer()
        {
            // Producer nodes are tagged Information. Because base Equals compares this value, a
            // producer differs from a node of another type even when the description and paths
            // match.
            this.NodeType = CatalogTreeNodeType.Information;
        }

        /// <summary>
        /// Producer Name
        /// </summary>
        public string Name
        {
            get
            {
                return this.name;
            }
            set
            {
                this.name = value;
            }
        }

        /// <summary>
        /// Address1 of Producer
        /// </summary>
        public string Address1
        {
            get
            {
                return this.address1;
            }
            set
            {
                this.address1 = value;
            }
        }

        /// <summary>
        /// Address2 of Producer
        /// </summary>
        public string Address2
        {
            get
            {
                return this.address2;
            }
            set
            {
                this.address2 = value;
            }
        }

        /// <summary>
        /// Postal Code of Producer
        /// </summary>
        public string PostalCode
        {
            get
            {
                return this.postalCode;
            }
            set
            {
                this.postalCode = value;
            }
        }

        /// <summary>
        /// Place of Producer
        /// </summary>
        public string Town
        {
            get
            {
                return this.town;
            }
            set
            {
                this.town = value;
            }
        }

        /// <summary>
        /// URL of Producer
        /// </summary>
        public string Url
        {
            get
            {
                return this.url;
            }
            set
            {
                this.url = value;
            }
        }

        /// <summary>
        /// Phone number of Producer
        /// </summary>
        public string Phone
        {
            get
            {
                return this.phone;
            }
            set
            {
                this.phone = value;
            }
        }

        /// <summary>
        /// Fax number of Producer
        /// </summary>
        public string Fax
        {
            get
            {
                return this.fax;
            }
            set
            {
                this.fax = value;
            }
        }

        /// <summary>
        /// Big producer icon
        /// </summary>
        public Image LargeIcon
        {
            get
            {
                return this.largeIcon;
            }
            set
            {
                this.largeIcon = value;
            }
        }

        /// <summary>
        /// Big producer logo
        /// </summary>
        public Image Logo
        {
            get
            {
                return this.logo;
            }
            set
            {
                this.logo = value;
            }
        }

        /// <summary>
        /// Small producer icon image
        /// </summary>
        public Image SmallIcon
        {
            get
            {
                return this.smallIcon;
            }
            set
            {
                this.smallIcon = value;
            }
        }

        /// <summary>
        /// Path to HTML file
        /// </summary>
        public string PathToHTMLInfo
        {
            get
            {
                return this.pathToHtmlInfo;
            }
            set
            {
                this.pathToHtmlInfo = value;
            }
        }

        public string MailAddress
        {
            get
            {
                return this.mailAddress;
            }
            set
            {
                this.mailAddress = value;
            }
        }

        /// <summary>
        /// Country where the producer is established.
        /// </summary>
        public string Country
        {
            get
            {
                return this.country;
            }
            set
            {
                this.country = value;
            }
        }
    }

    /// <summary>
    /// Klasse für die Behandlung des Produkt-Knoten
    /// </summary>
    public class CatalogTreeNodeProduct : CatalogTreeNode, IProductDetails
    {
        /// <summary>
        /// The ids and drawing path start empty, the link texts, company fields and PDF bytes start
        /// null, and productType is NoFile until a drawing path is assigned.
        /// </summary>
        private string assemblyDbId = string.Empty;
        private string catalogDbId = string.Empty;
        private string assemblyDrawingPath = string.Empty;
        private string productLink;
        private string productLinkText;
        private string company;
        private string companyLink;
        private string companyLinkText;
        private byte[] pdfData;
        private Torvolio.PrilaZo.IO.CyFileType productType = Torvolio.PrilaZo.IO.CyFileType.NoFile;

        public CatalogTreeNodeProduct()
        {
            this.NodeType = CatalogTreeNodeType.Product;
        }

        /// <summary>
        /// Alias of PreviewDescription, so the product name is also the tree node text, the sort
        /// key and part of equality.
        /// </summary>
        public string Product
        {
            get
            {
                return this.PreviewDescription;
            }
            set
            {
                this.PreviewDescription = value;
            }
        }

        public string ProductLink
        {
            get
            {
                return this.productLink;
            }
            set
            {
                this.productLink = value;
            }
        }

        public string ProductLinkText
        {
            get
            {
                return this.productLinkText;
            }
            set
            {
                this.productLinkText = value;
            }
        }

        public string Company
        {
            get
            {
                return this.company;
            }
            set
            {
                this.company = value;
            }
        }

        public string CompanyLink
        {
            get
            {
                return this.companyLink;
            }
            set
            {
                this.companyLink = value;
            }
        }

        public string CompanyLinkText
        {
            get
            {
                return this.companyLinkText;
            }
            set
            {
                this.companyLinkText = value;
            }
        }

        /// <summary>
        /// Nullable
        /// </summary>
        public byte[] PdfData
        {
            get
            {
                return this.pdfData;
            }
            set
            {
                this.pdfData = value;
            }
        }

        /// <summary>
        /// Nullable
        /// </summary>
        public string AssemblyDBID
        {
            get
            {
                return this.assemblyDbId;
            }
            set
            {
                this.assemblyDbId = value;
            }
        }

        /// <summary>
        /// Allways set because of target file copying while merging catalogs
        /// </summary>
        public string AssemblyDrawingPath
        {
            get
            {
                return this.assemblyDrawingPath;
            }
            set
            {
                this.assemblyDrawingPath = value;
                // ProductType has no setter of its own and changes only here, derived from the
                // path just assigned.
                this.productType = Torvolio.PrilaZo.IO.IOManager.GetTypeOfFile(this.assemblyDrawingPath);
            }
        }

        /// <summary>
        /// Always set because of target file copying while merging catalogs
        /// </summary>
        public string CatalogDBID
        {
            get
            {
                return this.catalogDbId;
            }
            set
            {
                this.catalogDbId = value;
            }
        }

        public Torvolio.PrilaZo.IO.CyFileType ProductType
        {
            get
            {
                return this.productType;
            }
        }
    }

    /// <summary>
    /// Tree control that turns lists of CatalogTreeNode into TreeNodes with type-based icons and
    /// reports double-clicks. The Designer attribute attaches a custom designer type for design
    /// time.
    /// </summary>
    [Designer(typeof(Torvolio.CyGUI.Controls.Design.CatalogTreeViewDesigner))]
    public class CatalogTreeView : System.Windows.Forms.TreeView
    {
        #region private Members
        /// <summary>
        /// Icons loaded from resources in InitializeComponent. The image indexes in ApplyTreeNode
        /// refer to positions 0 to 4 of this list, so reordering its images changes every node's
        /// icon.
        /// </summary>
        private System.Windows.Forms.ImageList imageList;
        private System.ComponentModel.IContainer components;
        #endregion
        #region Events
        [Category("CatalogTreeView")]
        [Description("Occurs when an item is double clicked.")]
        public event TreeNodeEventHandler CatalogTreeNodeDoubleClick;
        #endregion
        #region Construction
        /// <summary>
        /// This constructor runs InitializeComponent, so the double-click hookup, Sorted and the
        /// images are set up here as well as in the container constructor.
        /// </summary>
        public CatalogTreeView()
        {
            this.InitializeComponent();
            // Uses the resource icons from the start.
            this.ImageList = this.imageList;
        }

        public CatalogTreeView(System.ComponentModel.IContainer container)
        {
            // Registering with the container lets the container dispose this control along with
            // its other components.
            if (container != null)
                container.Add(this);
            this.InitializeComponent();
            // This constructor starts with an empty image list. Both ShowNodeList overloads later
            // switch to the resource icons.
            this.ImageList = new System.Windows.Forms.ImageList();
        }
        #endregion

        #region Public interface
        /// <summary>
        /// Replaces the whole tree with one root node per list entry. A null list leaves the tree
        /// as it is. Null entries are skipped, and an entry of any other type makes the foreach
        /// cast throw InvalidCastException. When Sorted is true, Sort runs once after all nodes are
        /// added.
        /// </summary>
        public void ShowNodeList(System.Collections.ArrayList theArrayList, bool Sorted)
        {
            if (theArrayList != null)
            {
                this.Nodes.Clear();
                // Switches to the resource icons, which matters for trees created through the
                // container constructor.
                this.ImageList = this.imageList;
                foreach (CatalogTreeNode ctNode in theArrayList)
                {
                    if (ctNode != (CatalogTreeNode)null)
                        this.ApplyTreeNode(ctNode, (System.Windows.Forms.TreeNode)null);
                }
                if (Sorted)
                    this.Sort();
                return;
            }
            return;
        }

        /// <summary>
        /// Replaces the root level with the child TreeNodes of node (the same objects, not copies),
        /// then expands everything. When node is null, the tree is left as it is but is still fully
        /// expanded.
        /// </summary>
        public void ShowNodeList(System.Windows.Forms.TreeNode node, bool Sorted)
        {
            if (node != null)
            {
                this.ImageList = this.imageList;
                this.Nodes.Clear();
                foreach (var it in node.Nodes)
                {
                    this.Nodes.Add((System.Windows.Forms.TreeNode)it);
                }
                if (Sorted)
                    this.Sort();
            }
            this.ExpandAll();
        }

        /// <summary>
        /// Replaces the children of theParentNode with nodes built from the list, then expands the
        /// parent; nothing happens if either argument is null. Each entry goes straight to
        /// ApplyTreeNode, so entries must be non-null CatalogTreeNode objects. When requested, Sort
        /// reorders the whole tree, not just this parent.
        /// </summary>
        public void ShowNodeListForParentNode(System.Collections.ArrayList theArrayList, System.Windows.Forms.TreeNode theParentNode, bool Sorted)
        {
            if (theArrayList != null && theParentNode != null)
            {
                if (theParentNode.Nodes.Count > 0)
                    theParentNode.Nodes.Clear();
                foreach (CatalogTreeNode ctNode in theArrayList)
                {
                    this.ApplyTreeNode(ctNode, theParentNode);
                }
                if (Sorted)
                    this.Sort();
                theParentNode.Expand();
            }
            return;
        }

        public void ClearTree()
        {
            Nodes.Clear();
        }
        #endregion

        #region Private Code
        /// <summary>
        /// Wraps a catalog node in a TreeNode whose text is the preview description. Its Tag keeps
        /// the catalog node for handlers that receive only the TreeNode. The new node is added
        /// under pNode, or at the root when pNode is null.
        /// </summary>
        private void ApplyTreeNode(CatalogTreeNode node, System.Windows.Forms.TreeNode pNode)
        {
            System.Windows.Forms.TreeNode tn = new System.Windows.Forms.TreeNode();
            tn.Text = node.PreviewDescription;
            tn.Tag = node;

            // The icon index is chosen by class: category 0, producer info 1, info 2, producer 3,
            // product 4. A node whose class matches none of these checks keeps the TreeNode's
            // default ImageIndex.
            if (node is CatalogTreeNodeCategory)
            {
                tn.ImageIndex = 0;
            }
            if (node is CatalogTreeNodeProducer)
            {
                tn.ImageIndex = 3;
            }
            if (node is CatalogTreeNodeProduct)
            {
                tn.ImageIndex = 4;
            }
            if (node is CatalogTreeNodeInfo)
            {
                tn.ImageIndex = 2;
            }
            if (node is CatalogTreeNodeProducerInfo)
            {
                tn.ImageIndex = 1;
            }

            // Copying the index keeps the same icon when the node is selected, instead of
            // switching to the tree's selected-image index.
            tn.SelectedImageIndex = tn.ImageIndex;

            if (pNode != null)
            {
                pNode.Nodes.Add(tn);
            }
            else
            {
                this.Nodes.Add(tn);
            }
        }

        /// <summary>
        /// Re-raises TreeView's NodeMouseDoubleClick, which InitializeComponent hooks up, as
        /// CatalogTreeNodeDoubleClick. This tree is the sender, and the args carry the clicked
        /// TreeNode and the mouse location in client coordinates. No args are built when nobody has
        /// subscribed.
        /// </summary>
        private void CatalogTreeView_NodeMouseDoubleClick(object sender, System.Windows.Forms.TreeNodeMouseClickEventArgs e)
        {
            if (CatalogTreeNodeDoubleClick != null)
            {
                CatalogTreeViewEventArgs args = new CatalogTreeViewEventArgs();
                args.Node = e.Node;
                args.ClickPoint = e.Location;

                this.CatalogTreeNodeDoubleClick(this, args);
            }
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CatalogTreeView));
            this.imageList = new System.Windows.Forms.ImageList(this.components);
            this.SuspendLayout();
            // 
            // imageList
            // 
            this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("images.ImageStream")));
            this.imageList.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList.Images.SetKeyName(0, "category16.png");
            this.imageList.Images.SetKeyName(1, "company16.png");
            this.imageList.Images.SetKeyName(2, "inet16.png");
            this.imageList.Images.SetKeyName(3, "info16.png");
            this.imageList.Images.SetKeyName(4, "product16.png");
            // 
            // this
            // 
            this.Sorted = true;
            this.NodeMouseDoubleClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.CatalogTreeView_NodeMouseDoubleClick);
            this.ResumeLayout(false);

        }
        #endregion
        #endregion
    }

    /// <summary>
    /// Base class for all catalog entries shown in CatalogTreeView. Equality uses only the root
    /// directory, preview description, node type and preview image path. AdvancedDataContainer and
    /// Icon are ignored, so nodes carrying different extra data can still compare equal.
    /// </summary>
    public abstract class CatalogTreeNode
    {
        #region Properties
        /// <summary>
        /// Starts null, which is why GetHashCode guards this field while hashing the others
        /// directly.
        /// </summary>
        private string previewImagePath;

        /// <summary>
        /// Path to PreViewImage
        /// </summary>
        public string PreviewImagePath
        {
            get
            {
                return this.previewImagePath;
            }
            set
            {
                this.previewImagePath = value;
            }
        }
        /// <summary>
        /// Starts empty because GetHashCode calls its GetHashCode without a null check. The same
        /// holds for rootDirectory below.
        /// </summary>
        private string previewDescription = string.Empty;

        public string PreviewDescription
        {
            get
            {
                return this.previewDescription;
            }
            set
            {
                this.previewDescription = value;
            }
        }

        private string rootDirectory = string.Empty;

        private CatalogTreeNodeType nodeType;

        public CatalogTreeNodeType NodeType
        {
            get
            {
                return this.nodeType;
            }
            set
            {
                this.nodeType = value;
            }
        }

        /// <summary>
        /// RootDirectory des jeweiligen Knotens
        /// </summary>
        public string RootDirectory
        {
            get
            {
                return this.rootDirectory;
            }
            set
            {
                this.rootDirectory = value;
            }
        }

        private object advancedDataContainer;

        /// <summary>
        /// Container for advanced data
        /// </summary>
        public object AdvancedDataContainer
        {
            get { return advancedDataContainer; }
            set { advancedDataContainer = value; }
        }

        /// <summary>
        /// Protected so subclasses can set the image directly. CatalogTreeView does not read it; it
        /// picks icons from its own image list.
        /// </summary>
        protected Image icon;
        /// <summary>
        /// Symbol
        /// </summary>
        public Image Icon
        {
            get { return icon; }
            set { icon = value; }
        }
        #endregion
        #region Equals

        /// <summary>
        /// Accepts any CatalogTreeNode subclass, so nodes of different classes with the same four
        /// field values compare equal here. Subclasses such as CatalogTreeNodeProducerInfo add
        /// their own checks on top.
        /// </summary>
        public override bool Equals(object obj)
        {
            CatalogTreeNode ctn = obj as CatalogTreeNode;
            if (ctn == (CatalogTreeNode)null)
                return false;

            return this.rootDirectory == ctn.rootDirectory &&
                this.previewDescription == ctn.previewDescription &&
                this.nodeType == ctn.nodeType &&
                this.previewImagePath == ctn.previewImagePath;
        }

        /// <summary>
        /// XOR of the same four fields that Equals compares, so equal nodes get equal hashes. A
        /// null preview image path contributes 0.
        /// </summary>
        public override int GetHashCode()
        {
            return
                this.previewDescription.GetHashCode() ^
                this.rootDirectory.GetHashCode() ^
                this.nodeType.GetHashCode() ^
                (this.previewImagePath == null ? 0 : this.previewImagePath.GetHashCode());
        }

        /// <summary>
        /// The reference check handles two nulls and the same instance, the object casts avoid
        /// recursing into this operator, and a single null is unequal.
        /// </summary>
        public static bool operator ==(CatalogTreeNode left, CatalogTreeNode right)
        {
            if ((object)left == (object)right)
                return true;
            if ((object)left == null || (object)right == null)
                return false;
            else
                return left.Equals((object)right);
        }

        public static bool operator !=(CatalogTreeNode left, CatalogTreeNode right)
        {
            return !(left == right);
        }
        #endregion
    }

    /// <summary>
    /// Carries the double-clicked TreeNode and the mouse location. Node starts null and ClickPoint
    /// starts at (0, 0) until they are set.
    /// </summary>
    public class CatalogTreeViewEventArgs : System.EventArgs
    {
        System.Windows.Forms.TreeNode node;
        System.Drawing.Point clickPoint;

        public CatalogTreeViewEventArgs()
        {
            this.node = null;
        }

        public System.Windows.Forms.TreeNode Node
        {
            get
            {
                return this.node;
            }
            set
            {
                this.node = value;
            }
        }

        public System.Drawing.Point ClickPoint
        {
            get
            {
                return this.clickPoint;
            }
            set
            {
                this.clickPoint = value;
            }
        }
    }

    /// <summary>
    /// Orders TreeNodes by Text using String.Compare, which is case-sensitive and culture-aware.
    /// Unlike CatalogTreeNodeSorter, "beam" and "Beam" do not compare as equal. Objects that are
    /// not TreeNode make the casts throw InvalidCastException.
    /// </summary>
    public class CatalogTreeViewNodeSorter : System.Collections.IComparer
    {
        public int Compare(object x, object y)
        {
            System.Windows.Forms.TreeNode foo = (System.Windows.Forms.TreeNode)x;
            System.Windows.Forms.TreeNode boo = (System.Windows.Forms.TreeNode)y;
            return String.Compare(foo.Text, boo.Text);
        }
    }
}

namespace Torvolio.CyGUI.Controls.AlphaForms
{
    /// <summary>
    /// User control that paints a red circle with a crosshair at a fixed size of 17 by 17 pixels.
    /// </summary>
    [ToolboxItem(true)]
    public class AlphaFormsMarker : System.Windows.Forms.UserControl
    {
        #region Properties
        /// <summary>
        /// Initialized to the same 4 that DefaultValue declares, so the designer does not serialize
        /// an unchanged value.
        /// </summary>
        private uint fillborder = 4;
        #endregion

        public AlphaFormsMarker()
        {
            // Keeps the current location and fixes the size at 17 by 17.
            this.Bounds = new System.Drawing.Rectangle(this.Location, new System.Drawing.Size(17, 17));
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            // The styles are set once the handle exists, before the base class raises
            // HandleCreated.
            InitializeUserStyles();
            base.OnHandleCreated(e);
        }

        #region Auf Msgs reagieren
        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            // Opaque red: alpha 255, red 255, green 0, blue 0.
            System.Drawing.SolidBrush b = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(255, 255, 0, 0));
            System.Drawing.Pen p = new System.Drawing.Pen(b, 1.0f);

            // Subtracting 1 keeps the one-pixel outline inside the client area. At 17 by 17, the
            // ellipse spans 0 to 16.
            e.Graphics.DrawEllipse(p, new System.Drawing.Rectangle(0, 0, this.ClientSize.Width - 1, this.ClientSize.Height - 1));
            // The lines use Bounds rather than ClientSize. With integer division at 17 pixels, the
            // cross runs through x = 8 and y = 8.
            e.Graphics.DrawLine(p, this.Bounds.Width / 2, 0, this.Bounds.Width / 2, this.Bounds.Height);
            e.Graphics.DrawLine(p, 0, this.Bounds.Height / 2, this.Bounds.Width, this.Bounds.Height / 2);
            // The pen and brush are created on every paint, so they are disposed here each time.
            p.Dispose();
            b.Dispose();
        }

        #endregion

        #region Properties
        /// <summary>
        /// Eigenschaft für die Grenze innerhalb der Marker gefüllt wird.
        /// </summary>
        [Category("Marker Properties")]
        [Description("Fill Border (Pixels)")]
        [DefaultValue(4)]
        public uint FillBorder
        {
            set
            {
                this.fillborder = value;
            }
            get
            {
                return this.fillborder;
            }
        }
        #endregion

        #region Privte Members
        /// <summary>
        /// UserPaint makes the control paint itself through OnPaint, and AllPaintingInWmPaint skips
        /// the separate background-erase message to reduce flicker. UpdateStyles applies both
        /// changes to the existing handle.
        /// </summary>
        private void InitializeUserStyles()
        {
            this.SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(System.Windows.Forms.ControlStyles.UserPaint, true);
            this.UpdateStyles();
        }
        #endregion
    }

    /// <summary>
    /// Struktur für die Verwaltungder Scan Line
    /// </summary>
    internal struct LineSeg
    {
        public int x1;	// x1
        public int x2;	// x2
        public int y;		// scan line
        public int dy;	// -1 or +1

        /// <summary>
        /// Sets all four fields. Being a struct, a default LineSeg has every field at 0, including
        /// dy.
        /// </summary>
        public LineSeg(int x1, int x2, int y, int dy)
        {
            this.x1 = x1;
            this.x2 = x2;
            this.y = y;
            this.dy = dy;
        }
    }
}
