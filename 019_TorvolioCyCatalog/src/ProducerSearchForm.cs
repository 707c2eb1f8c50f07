/*
 * Search window for the producer catalog. The user types a name fragment and, in an expandable
 * postal-area section, can set lower and upper postal-code bounds. The search button builds a
 * ProducerCatalogFilterProducer and raises ProducerCatalogSearchClicked; the form runs no query
 * itself. The constructor loads the filtered first-level categories from the database and fills a
 * hidden tree with them and their subcategories. Expanding or collapsing the postal section
 * switches the window between two heights that are measured once at construction.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinTree;

using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CyCatalog.ProducerCatalog;
using DBProducer = Torvolio.CyCatalog.ProducerCatalog.PCCategoriesHandler;
using CategoryData = Torvolio.CyCatalog.ProducerCatalog.PCCategoryInformation;


namespace Torvolio.CyCatalog
{
    public class ProducerSearchForm : System.Windows.Forms.Form
	{
        /// <summary>
        /// Set in OnClosed and never cleared, so it stays true once the form has closed.
        /// </summary>
        private bool                    m_BeingClosed;
        /// <summary>
        /// Starts true, and Escape sets it true again. The public setter allows it to be set to
        /// false.
        /// </summary>
        private bool                    m_UserClosed = true;

        private Torvolio.CyGUI.Controls.CyGroupBox grpControls;
        private System.Windows.Forms.Label lblSearchFor;
        private System.Windows.Forms.Label label1;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor edtSearchFor;
        private Infragistics.Win.Misc.UltraGroupBox grpBackground;

        private ArrayList               m_Categories;
        private Button btnStartSearch;
        /// <summary>
        /// Resolved from the resources when the form is built, before the constructor body runs.
        /// </summary>
        private string m_AllEntriesText                     = ResourceHelper.GetString("strAllEntries");
        private string m_NoEntriesAvailableText = ResourceHelper.GetString("strNoEntriesAvailable");

        private Infragistics.Win.UltraWinTree.UltraTree utreeVicabo1stCategories;

        private Infragistics.Win.Misc.UltraExpandableGroupBox expGroupPostalArea;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel3;
        private System.Windows.Forms.CheckBox chkLowerPostalCode;
        private System.Windows.Forms.CheckBox chkUpperPostalCode;
        private Torvolio.CyGUI.Controls.NumericEditor edtUpperPostalCode;
        private Torvolio.CyGUI.Controls.NumericEditor edtLowerPostalCode;
        private int                     smallHeight;
        private int                     largeHeight;
        private Panel pnlPostalCodes;
        private CheckBox chkWithPostalCodeFilter;

		#region Public Functions

		public ProducerSearchForm()
		{
            InitializeComponent();

            smallHeight     = this.Height;
            // The postal group starts collapsed (Expanded is false in InitializeComponent), so its
            // current Height is the collapsed height. The large height adds the gap up to
            // ExpandedSize. Example: form 200, ExpandedSize.Height 122, collapsed height 22 gives
            // 200 + 122 − 22 = 300.
            largeHeight     = smallHeight + expGroupPostalArea.ExpandedSize.Height - expGroupPostalArea.Height; 

            // The order matters: categories must be loaded and the tree control created before
            // CreateTreeViewItemsCat adds nodes to it.
            LoadExistingCategories();
            CreateCategoryTree();
            CreateTreeViewItemsCat();
		}

		#endregion

		#region Public Properties

        /// <summary>
        /// Flag to indicate if the dialog is closed by user (false) or programmatically
        /// </summary>
        public bool UserClosed
        {
            get{return m_UserClosed;}
            set{m_UserClosed = value;}
        }

        /// <summary>
        /// Flag to indicate if the dialog is currently closed
        /// </summary>
        public bool BeingClosed
        {
            get { return m_BeingClosed; }
        }

		#endregion

		#region Public Events
		#region ProducerCatalogSearchClicked event

        [CategoryAttribute("ProductSearchForm"),
        DescriptionAttribute("Occurs when search buttom has been clicked.")]
        public event ProducerCatalogSearchHandler ProducerCatalogSearchClicked;
		#endregion		
		#endregion

		#region Private Functions

        /// <summary>
        /// KeyPreview is true, so the form sees Escape before the focused control does.
        /// </summary>
        private void OnKeyDown(object sender, KeyEventArgs e)
        {
            if(e.KeyCode == Keys.Escape)
            {
                m_UserClosed = true;
                Close();
            }
        }

        private void OnClosed(object sender, System.EventArgs e)
        {
            // Makes the handler idempotent: a repeated Closed event changes nothing.
            if (m_BeingClosed)
                return;

            m_BeingClosed = true;
        }

        private void OnStartSearchClicked(object sender, System.EventArgs e)
        {                        
            // Lowercases the name text and strips % and * so typed wildcards never reach the
            // filter. For example, "Ab*C%" becomes "abc".
            ProducerCatalogFilterProducer producerFilter = new ProducerCatalogFilterProducer("", edtSearchFor.Text.ToLower().Replace("%", "").Replace("*", ""));

            
            // Bounds are applied only while chkWithPostalCodeFilter is unchecked; checking it also
            // disables the bounds panel. Each ticked bound ORs its own flag into Type, so a search
            // can carry neither, one or both bounds.
            if (chkWithPostalCodeFilter.Checked == false)
            {
                if (this.chkLowerPostalCode.Checked == true)
                {
                    producerFilter.Type |= ProducerFilterType.LowerPostalCode;
                    // The editor holds a number capped at 99999, and it is passed on as its string
                    // form. The upper editor starts at 99999.
                    producerFilter.LowerPostalCode = this.edtLowerPostalCode.Value.ToString();
                }
                if (this.chkUpperPostalCode.Checked == true)
                {
                    producerFilter.Type |= ProducerFilterType.UpperPostalCode;
                    producerFilter.UpperPostalCode = this.edtUpperPostalCode.Value.ToString();
                }
            }
            // With no subscriber, clicking search has no effect.
            if (ProducerCatalogSearchClicked != null)
            {
                ProducerCatalogSearchEventArgs args = new ProducerCatalogSearchEventArgs(producerFilter);
                ProducerCatalogSearchClicked(this, args);
            }

        }

        /// <summary>
        /// Reacts to the user toggling the postal section and resizes the window to the matching
        /// precomputed height. This resize also raises SizeChanged.
        /// </summary>
        private void expGroupPostalArea_ExpandedStateChanged(object sender, System.EventArgs e)
        {
            if (expGroupPostalArea.Expanded == true)
                this.Height = largeHeight;
            else
                this.Height = smallHeight;
        }

        private void OnShown(object sender, System.EventArgs e)
        {
            // if Aero-Glass is enabled force to redraw the form to paint the form background
            if (Torvolio.PrilaZo.SystemConfig.IsDwmCompositionEnabled)
                this.Refresh();
        }


        /// <summary>
        /// Also runs after the expand or collapse handler changes Height, so the background is
        /// repainted after each toggle.
        /// </summary>
        private void ProducerSearchForm_SizeChanged(object sender, EventArgs e)
        {
            // if Aero-Glass is enabled force to redraw the form to paint the form background
            if (Torvolio.PrilaZo.SystemConfig.IsDwmCompositionEnabled)
                this.Refresh();
        }

        private void InitializeComponent()
        {
            Infragistics.Win.Appearance gradientBackAppearance = new Infragistics.Win.Appearance();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProducerSearchForm));
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            this.grpBackground = new Infragistics.Win.Misc.UltraGroupBox();
            this.grpControls = new Torvolio.CyGUI.Controls.CyGroupBox();
            this.expGroupPostalArea = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel3 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.pnlPostalCodes = new System.Windows.Forms.Panel();
            this.chkLowerPostalCode = new System.Windows.Forms.CheckBox();
            this.edtUpperPostalCode = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkUpperPostalCode = new System.Windows.Forms.CheckBox();
            this.edtLowerPostalCode = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkWithPostalCodeFilter = new System.Windows.Forms.CheckBox();
            this.btnStartSearch = new System.Windows.Forms.Button();
            this.edtSearchFor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.lblSearchFor = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.grpBackground)).BeginInit();
            this.grpBackground.SuspendLayout();
            this.grpControls.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.expGroupPostalArea)).BeginInit();
            this.expGroupPostalArea.SuspendLayout();
            this.ultraExpandableGroupBoxPanel3.SuspendLayout();
            this.pnlPostalCodes.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtUpperPostalCode)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtLowerPostalCode)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtSearchFor)).BeginInit();
            this.SuspendLayout();
            // 
            // grpBackground
            // 
            gradientBackAppearance.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(139)))), ((int)(((byte)(169)))), ((int)(((byte)(229)))));
            gradientBackAppearance.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(100)))), ((int)(((byte)(135)))), ((int)(((byte)(220)))));
            gradientBackAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.ForwardDiagonal;
            this.grpBackground.Appearance = gradientBackAppearance;
            this.grpBackground.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.RoundedSolidBorder;
            this.grpBackground.Controls.Add(this.grpControls);
            resources.ApplyResources(this.grpBackground, "grpBackground");
            this.grpBackground.Name = "grpBackground";
            // 
            // grpControls
            // 
            resources.ApplyResources(this.grpControls, "grpControls");
            this.grpControls.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(223)))), ((int)(((byte)(247)))));
            this.grpControls.BorderColor = System.Drawing.Color.White;
            this.grpControls.BorderWidth = 1F;
            this.grpControls.Controls.Add(this.expGroupPostalArea);
            this.grpControls.Controls.Add(this.btnStartSearch);
            this.grpControls.Controls.Add(this.edtSearchFor);
            this.grpControls.Controls.Add(this.lblSearchFor);
            this.grpControls.Controls.Add(this.label1);
            this.grpControls.CornerRadius = 6;
            this.grpControls.GroupTitle = "";
            this.grpControls.Name = "grpControls";
            // 
            // expGroupPostalArea
            // 
            resources.ApplyResources(this.expGroupPostalArea, "expGroupPostalArea");
            this.expGroupPostalArea.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.RoundedSolidBorder;
            appearance2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(223)))), ((int)(((byte)(247)))));
            this.expGroupPostalArea.ContentAreaAppearance = appearance2;
            this.expGroupPostalArea.Controls.Add(this.ultraExpandableGroupBoxPanel3);
            this.expGroupPostalArea.Expanded = false;
            this.expGroupPostalArea.ExpandedSize = new System.Drawing.Size(315, 122);
            this.expGroupPostalArea.ExpansionIndicator = Infragistics.Win.Misc.GroupBoxExpansionIndicator.Default;
            appearance3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(223)))), ((int)(((byte)(247)))));
            appearance3.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance3.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(223)))), ((int)(((byte)(247)))));
            this.expGroupPostalArea.HeaderAppearance = appearance3;
            this.expGroupPostalArea.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.expGroupPostalArea.Name = "expGroupPostalArea";
            this.expGroupPostalArea.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.OutlookGroup;
            this.expGroupPostalArea.ExpandedStateChanged += new System.EventHandler(this.expGroupPostalArea_ExpandedStateChanged);
            // 
            // ultraExpandableGroupBoxPanel3
            // 
            this.ultraExpandableGroupBoxPanel3.Controls.Add(this.pnlPostalCodes);
            this.ultraExpandableGroupBoxPanel3.Controls.Add(this.chkWithPostalCodeFilter);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel3, "ultraExpandableGroupBoxPanel3");
            this.ultraExpandableGroupBoxPanel3.Name = "ultraExpandableGroupBoxPanel3";
            // 
            // pnlPostalCodes
            // 
            this.pnlPostalCodes.Controls.Add(this.chkLowerPostalCode);
            this.pnlPostalCodes.Controls.Add(this.edtUpperPostalCode);
            this.pnlPostalCodes.Controls.Add(this.chkUpperPostalCode);
            this.pnlPostalCodes.Controls.Add(this.edtLowerPostalCode);
            resources.ApplyResources(this.pnlPostalCodes, "pnlPostalCodes");
            this.pnlPostalCodes.Name = "pnlPostalCodes";
            // 
            // chkLowerPostalCode
            // 
            resources.ApplyResources(this.chkLowerPostalCode, "chkLowerPostalCode");
            this.chkLowerPostalCode.Name = "chkLowerPostalCode";
            this.chkLowerPostalCode.UseVisualStyleBackColor = true;
            // 
            // edtUpperPostalCode
            // 
            this.edtUpperPostalCode.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.edtUpperPostalCode, "edtUpperPostalCode");
            this.edtUpperPostalCode.MaxValue = 99999D;
            this.edtUpperPostalCode.Name = "edtUpperPostalCode";
            this.edtUpperPostalCode.Value = 99999D;
            // 
            // chkUpperPostalCode
            // 
            resources.ApplyResources(this.chkUpperPostalCode, "chkUpperPostalCode");
            this.chkUpperPostalCode.Name = "chkUpperPostalCode";
            this.chkUpperPostalCode.UseVisualStyleBackColor = true;
            // 
            // edtLowerPostalCode
            // 
            this.edtLowerPostalCode.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.edtLowerPostalCode, "edtLowerPostalCode");
            this.edtLowerPostalCode.MaxValue = 99999D;
            this.edtLowerPostalCode.Name = "edtLowerPostalCode";
            // 
            // chkWithPostalCodeFilter
            // 
            resources.ApplyResources(this.chkWithPostalCodeFilter, "chkWithPostalCodeFilter");
            this.chkWithPostalCodeFilter.Name = "chkWithPostalCodeFilter";
            this.chkWithPostalCodeFilter.UseVisualStyleBackColor = true;
            this.chkWithPostalCodeFilter.CheckedChanged += new System.EventHandler(this.chkWithPostalCodeFilter_CheckedChanged);
            // 
            // btnStartSearch
            // 
            resources.ApplyResources(this.btnStartSearch, "btnStartSearch");
            this.btnStartSearch.Name = "btnStartSearch";
            this.btnStartSearch.UseVisualStyleBackColor = true;
            this.btnStartSearch.Click += new System.EventHandler(this.OnStartSearchClicked);
            // 
            // edtSearchFor
            // 
            resources.ApplyResources(this.edtSearchFor, "edtSearchFor");
            this.edtSearchFor.Name = "edtSearchFor";
            // 
            // lblSearchFor
            // 
            resources.ApplyResources(this.lblSearchFor, "lblSearchFor");
            this.lblSearchFor.Name = "lblSearchFor";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // ProducerSearchForm
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.grpBackground);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.KeyPreview = true;
            this.Name = "ProducerSearchForm";
            this.ShowInTaskbar = false;
            this.Closed += new System.EventHandler(this.OnClosed);
            this.Shown += new System.EventHandler(this.OnShown);
            this.SizeChanged += new System.EventHandler(this.ProducerSearchForm_SizeChanged);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.grpBackground)).EndInit();
            this.grpBackground.ResumeLayout(false);
            this.grpControls.ResumeLayout(false);
            this.grpControls.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.expGroupPostalArea)).EndInit();
            this.expGroupPostalArea.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel3.ResumeLayout(false);
            this.pnlPostalCodes.ResumeLayout(false);
            this.pnlPostalCodes.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtUpperPostalCode)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtLowerPostalCode)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtSearchFor)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// The tree is built in code rather than in InitializeComponent. It is sized and added to
        /// the form but kept hidden; nothing in this class makes it visible.
        /// </summary>
        private void CreateCategoryTree()
        {
            this.utreeVicabo1stCategories = new Infragistics.Win.UltraWinTree.UltraTree();
            utreeVicabo1stCategories.Visible = false;
            utreeVicabo1stCategories.Size = new System.Drawing.Size(379, 200);
            this.Controls.Add(this.utreeVicabo1stCategories);
        }

        /// <summary>
        /// Copies the filtered first-level categories into a fresh list. If the query returns null
        /// the list is empty, so m_Categories is not null after this runs.
        /// </summary>
        private void LoadExistingCategories()
        {
            ArrayList  categories = new ArrayList();

            DBProducer db = new DBProducer(GlobalConfig.DatabasePath);

            ArrayList  procats = db.GetVicaboFirstLevelCategoriesFiltered();
            if (procats != null)
            {
                foreach (CategoryData categoryData in procats)
                {
                    categories.Add(categoryData);
                }
            }

            this.m_Categories = categories;
        }

        private void CreateTreeViewItemsCat()
        {
            if (m_Categories != null)
            {
                // Inserts a synthetic "all entries" item at the top. Its empty ID also keeps it
                // out of the subcategory query below.
                CategoryData allEntries = new CategoryData();
                allEntries.CategoryID = "";
                allEntries.CategoryDescription = this.m_AllEntriesText;
                allEntries.ItemType = CategoryItemType.TopLevel;
                m_Categories.Insert(0, allEntries);

                foreach (CategoryData categoryData in m_Categories)
                {
                    UltraTreeNode node = new UltraTreeNode();
                    node.Text = categoryData.CategoryDescription;
                    node.Tag = categoryData;

                    // Subcategories are fetched only for top-level items with a non-empty ID,
                    // using a new database handler for each such item. They become child nodes one
                    // level deep.
                    if (categoryData.ItemType == CategoryItemType.TopLevel && categoryData.CategoryID.Length > 0)
                    {
                        DBProducer db = new DBProducer(GlobalConfig.DatabasePath);
                        ArrayList subCats = db.GetAllVicaboSubCategoriesFiltered(categoryData.CategoryID);
                        if (subCats != null)
                        {
                            foreach (CategoryData subCategoryData in subCats)
                            {
                                UltraTreeNode subNode = new UltraTreeNode();
                                subNode.Text = subCategoryData.CategoryDescription;
                                subNode.Tag = subCategoryData;

                                node.Nodes.Add(subNode);
                            }
                        }
                    }

                    utreeVicabo1stCategories.Nodes.Add(node);
                }
            }
            else    // No data loaded
            {
                // Shown as a single node without a Tag when m_Categories is null.
                UltraTreeNode node = new UltraTreeNode();
                node.Text = this.m_NoEntriesAvailableText;

                utreeVicabo1stCategories.Nodes.Add(node);

            }

        }


        private void chkWithPostalCodeFilter_CheckedChanged(object sender, EventArgs e)
        {
            // The bounds panel is enabled exactly when the checkbox is clear. This matches
            // OnStartSearchClicked, which reads the bounds only in that state.
            pnlPostalCodes.Enabled = !this.chkWithPostalCodeFilter.Checked;
        }


        #endregion

	}
}
