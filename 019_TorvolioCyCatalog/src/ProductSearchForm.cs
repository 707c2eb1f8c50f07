/*
 * Builds a search dialog in which the user picks a category, a producer scope and search text,
 * then raises ProducerCatalogSearchClicked with a filter built from those choices. The constructor
 * lays out the controls, records the collapsed and expanded form heights, and loads first-level
 * categories from the database. It then builds two hidden UltraTree controls, fills them, and
 * hooks them up as the drop-downs of two editor buttons. The tree event handlers write the chosen
 * category into catalogGroup and the producer scope into ultraTextEditorCat.Tag, and the search
 * click reads both. Checking producer nodes updates _producers, which is saved through ProducerDB.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.CyGUI.Controls;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinTree;
using Torvolio.CyGUI.Controls.CatalogTreeView;
using Infragistics.Win.UltraWinEditors;
using Torvolio.CyCatalog.ProducerCatalog;
using CategoryDescriptionDatabaseModel = Torvolio.CyCatalog.ProducerCatalog.PCCategoryInformation;
using ProdukttextDB = Torvolio.CyCatalog.ProducerCatalog.PCCategoriesHandler;
using ProducerDB = Torvolio.CyCatalog.ProducerCatalogHandler;

namespace Torvolio.CyCatalog
{
	/// <summary>
	/// Zusammenfassung für ProductSearchForm.
	/// </summary>
	public class ProductSearchForm : System.Windows.Forms.Form
	{
		#region Private enumeration
		/// <summary>
		/// Used as the Tag of the two producer root nodes and of ultraTextEditorCat; the search
		/// click reads it to decide whether to restrict the search to favoured producers.
		/// </summary>
		enum SelectedProducerNode {AllProducer, FavoredProducer};
		#endregion
		
		#region Private fields
		
		/// <summary>
		/// Set to true by Escape and exposed through UserClosed.
		/// </summary>
		bool _userClosed = true;
		/// <summary>
		/// Set and cleared inside the Closed handler, so BeingClosed reads false outside that
		/// handler.
		/// </summary>
		bool _beingClosed = false;
		
		private UltraGroupBox grpBackground;
		private CyGroupBox grpControls;
		private Label label2;
		private Label lblSearchFor;
		private Label lblSearchIn;
		private UltraTextEditor edtSearchFor;
		private UltraExpandableGroupBox expGroupPrice;
		private UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel3;
		private UltraCheckEditor chkTest2;
		private UltraCheckEditor chkTest1;
		private Button btnStartSearch;
		/// <summary>
		/// First-level categories from loadCategoryList; fillCombo puts the "all entries" item at
		/// index 0.
		/// </summary>
		private ArrayList _categoryList;
		private UltraTextEditor ultraTextEditorCategories;
		/// <summary>
		/// Created hidden by buildCategoryTreeView and used as the drop-down control of the
		/// "CategoryTree" editor button.
		/// </summary>
		private UltraTree categoryItemSelectTree = null;
		/// <summary>
		/// Set by MouseDown only for a left click inside a node's client area that is not on an
		/// expansion indicator; both MouseUp handlers act only when it is true, so expanding a node
		/// does not count as a selection.
		/// </summary>
		bool _clickedInNode = false;
		private UltraExpandableGroupBox grpOptions;
		private UltraExpandableGroupBoxPanel optionsPanel;
		private UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel1;
		
		private NumericEditor numericEditor2;
		private UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel2;
		/// <summary>
		/// The selected category; while it is null the search button does nothing.
		/// </summary>
		private CategoryDescriptionDatabaseModel catalogGroup;
		private System.Windows.Forms.Label label1;
		private UltraTextEditor ultraTextEditorCat;
		private System.Windows.Forms.CheckBox checkBox1;
		private NumericEditor numericEditor1;
		private System.Windows.Forms.CheckBox checkBox2;
		private int OpenedHeight;
		private UltraTree producerTreeView;
		private System.Windows.Forms.Panel pnlPrice;
		private System.Windows.Forms.CheckBox chkNoPrice;
		private int ClosedHeight;
		/// <summary>
		/// The set of checked producers, replaced in fillProducerTreeView and saved on every check
		/// change.
		/// </summary>
		private ArrayList _producers = new ArrayList();
		
		private String allEntriesText  = ResourceHelper.GetString("strAllEntries");
		private String noEntriesText   = ResourceHelper.GetString("strNoEntriesAvailable");

		#endregion

		#region Public properties
		

 		
		public ProductSearchForm()
		{
			InitializeComponent();
			pnlPrice.Enabled = !chkNoPrice.Checked;
			
			//
			// Calculate the different heights depending on extended size
			//
			ClosedHeight = Size.Height;
			// The expanded height adds the difference between the price group's expanded height
			// (110 in the designer) and its current collapsed height; for example, a 300 form with
			// a 20 high group gives 300 + 110 - 20 = 390.
			OpenedHeight = ClosedHeight + expGroupPrice.ExpandedSize.Height - expGroupPrice.Height;
			
            // Order matters: the category list must exist before fillCombo, and each tree must be
            // built before it is filled.
            loadCategoryList();
            buildCategoryTreeView();
            buildProducerTreeView();
            fillProducerTreeView();
            fillCombo();

            // preselect first category from cataloggroups
            if (categoryItemSelectTree != null && categoryItemSelectTree.Nodes.Count > 0)
            {
                // Node 0 is the "all entries" item from fillCombo, whose empty CategoryID selects
                // a text-phrase search; if it were the "no entries" node, its Tag would be null
                // and catalogGroup would stay null.
                this.ultraTextEditorCategories.Value = categoryItemSelectTree.Nodes[0].Text;
                this.ultraTextEditorCategories.Tag = categoryItemSelectTree.Nodes[0].Tag;
                catalogGroup = (CategoryDescriptionDatabaseModel)categoryItemSelectTree.Nodes[0].Tag;
            }
		}

		/// <summary>
		/// Set to true when Escape closes the form; callers can read or reset it.
		/// </summary>
		public bool UserClosed
		{
			get {return _userClosed;}
			set { _userClosed = value;}
		}
		
		public bool BeingClosed
		{
			get {return _beingClosed; }
		}

		#endregion


		
		#region Public events
		/// <summary>
		/// Raised by the search button with the filter settings.
		/// </summary>
		[Category("ProductSearchForm"), Description("Occurs when search buttom has been clicked.")]
		public event CyCatalog.ProducerCatalog.ProducerCatalogSearchHandler ProducerCatalogSearchClicked;

		#endregion

		#region Private event handler
		/// <summary>
		/// The form receives this before child controls because KeyPreview is set in
		/// InitializeComponent.
		/// </summary>
		private void ProductSearchForm_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == System.Windows.Forms.Keys.Escape)
			{
				_userClosed = true;
				this.Close();
			}
		}

		private void ProductSearchForm_Closed(object sender, System.EventArgs e)
		{
			if (_beingClosed)
				return;

			_beingClosed = true;
		
			_beingClosed = false;
		}

		/// <summary>
		/// Builds a filter from the selected category, producer scope and search text, then raises
		/// the search event.
		/// </summary>
		private void btnStartSearch_Click(object sender, System.EventArgs e)
		{
			if (catalogGroup == null)
				return;

            String searchString     = edtSearchFor.Text;
            bool isFavProducer = false;
            // The Tag is unboxed to the enum; it holds an enum value because only root nodes,
            // which carry enum tags, are copied into it.
            if (ultraTextEditorCat.Tag != null && ( (SelectedProducerNode) ultraTextEditorCat.Tag == SelectedProducerNode.FavoredProducer))
            {
                isFavProducer = true;
            }

			// Starts as a category filter with the raw text; the branches below overwrite ID,
			// SearchString and Type.
			ProducerCatalogFilterProduct filterSettings = new ProducerCatalogFilterProduct(catalogGroup.CategoryID, searchString,
                ProducerCatalog.CatalogFilterEnum.Category, isFavProducer);


            // Stripping "*" and "%" means input made only of wildcards, such as "**", counts as
            // empty.
            searchString = searchString.Replace("*", "").Replace("%", "");

            // An empty CategoryID means "all entries": a text-phrase search that keeps the
            // unstripped text, so "*abc%" stays "*abc%" here, while with a category it becomes
            // "abc".
            if (catalogGroup.CategoryID.Length <= 0)
            {
                if (searchString.Length <= 0)
                {
                    filterSettings.ID = "";
                    filterSettings.SearchString = "";
                    filterSettings.Type = CatalogFilterEnum.Textphrase;
                }
                else if (searchString.Length > 0)
                {
                    filterSettings.ID = "";
					filterSettings.SearchString = edtSearchFor.Text;
                    filterSettings.Type = CatalogFilterEnum.Textphrase;
                }
            }
            else if (catalogGroup.CategoryID.Length > 0)
            {
                if (searchString.Length > 0)
                {
                    filterSettings.ID = catalogGroup.CategoryID;
                    filterSettings.SearchString = searchString;
                    filterSettings.Type = CatalogFilterEnum.Category;
                }
                else if (searchString.Length <= 0)
                {
                    filterSettings.ID = catalogGroup.CategoryID;
                    filterSettings.SearchString = "";
                    filterSettings.Type = CatalogFilterEnum.Category;
                }
            }

			// The event is raised only when a handler is attached.
			if (ProducerCatalogSearchClicked != null)
			{
				ProducerCatalogSearchEventArgs args = new ProducerCatalogSearchEventArgs(filterSettings);
				ProducerCatalogSearchClicked(this, args);
			}
		}

		/// <summary>
		/// Applies only to the "CategoryTree" button; it widens the drop-down to the editor's width
		/// and collapses the tree so each opening starts folded.
		/// </summary>
		private void producerLines_BeforeEditorButtonDropDown(object sender, Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs e)
		{
            if (e.Button.Key == "CategoryTree")
			{
				DropDownEditorButton button = e.Button as DropDownEditorButton;
				button.Control.Width = ((Control)sender).Width;
				UltraTree tree = button.Control as UltraTree;
				if (tree != null)
				{
					tree.CollapseAll();
				}
			}
		}

		/// <summary>
		/// Accepts a category node on release after a MouseDown inside a node: it writes the
		/// description, the model object and catalogGroup. Nodes with a null Tag or a producer tag
		/// return early and leave the drop-down open.
		/// </summary>
		private void categoryItemSelectTree_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (_clickedInNode)
			{
				UltraTree tree = sender as UltraTree;
				DropDownEditorButton button = DropDownEditorButton.FromControl(tree);
				
				if (tree != null && button != null)
				{
                    if (tree.SelectedNodes.Count > 0)
                    {
                        if (tree.SelectedNodes[0].Tag == null)
                            return;

                        if (tree.SelectedNodes[0].Tag is Torvolio.CyGUI.Controls.CatalogTreeView.CatalogTreeNodeProducerInfo)
                            return;
						
                        CategoryDescriptionDatabaseModel group = (CategoryDescriptionDatabaseModel)tree.SelectedNodes[0].Tag;
						
						button.Editor.Value = group.CategoryDescription;
						button.Editor.Tag = group;
						this.catalogGroup = group;
					}
					// Closes the drop-down also when nothing is selected.
					button.CloseUp();
				}
			}
		}

		/// <summary>
		/// Shared by both trees; it decides whether the next MouseUp counts as a node click.
		/// </summary>
		private void categoryItemSelectTree_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			_clickedInNode = false;

			if (e.Button == MouseButtons.Left)
			{
				UltraTree tree = sender as UltraTree;
				if (tree != null)
				{
					Infragistics.Win.UIElement element = tree.UIElement.ElementFromPoint(new Point(e.X, e.Y));
					if (element != null && !(element is ExpansionIndicatorUIElement))
					{
						if (element.GetAncestor(typeof(NodeClientAreaUIElement)) != null)
							_clickedInNode = true;
					}
				}
			}
		}

		/// <summary>
		/// Return chooses the selected category in the same way as a mouse click and marks the key
		/// as handled so it goes no further.
		/// </summary>
		private void categoryItemSelectTree_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyData == System.Windows.Forms.Keys.Return)
			{
				UltraTree tree = sender as UltraTree;
				DropDownEditorButton button = DropDownEditorButton.FromControl(tree);
				
				if (tree != null && button != null)
				{
					if (tree.SelectedNodes.Count > 0)
					{
						if (tree.SelectedNodes[0].Tag == null)
							return;
                                                
						CategoryDescriptionDatabaseModel group = (CategoryDescriptionDatabaseModel)tree.SelectedNodes[0].Tag;
						
						button.Editor.Value = group.CategoryDescription;
						button.Editor.Tag = group;
						this.catalogGroup = group;
					}

					button.CloseUp();
					e.Handled = true;
				}
			}
		}

		/// <summary>
		/// Resizes the form to the height precomputed in the constructor so the expanded price
		/// group fits.
		/// </summary>
		private void expGroupPrice_ExpandedStateChanged(object sender, System.EventArgs e)
		{
			if (expGroupPrice.Expanded)
				this.Height = this.OpenedHeight;
			else 
				this.Height = this.ClosedHeight;
		}

		/// <summary>
		/// The price inputs stay enabled only while "no price" is unchecked; the designer starts it
		/// checked, so they start disabled.
		/// </summary>
		private void chkNoPrice_CheckedChanged(object sender, System.EventArgs e)
		{
			pnlPrice.Enabled = !chkNoPrice.Checked;
		}
		#endregion

		#region Private event handler - inherited
		/// <summary>
		/// Attached to ultraTextEditorCat and ultraTextEditorCategories; replacing each typed
		/// character with '\0' blocks typing, so those editors change only through their
		/// drop-downs.
		/// </summary>
		private void edtSearchFor_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			e.KeyChar = '\0';	
		}
		#endregion

		#region InitializeComponent
		private void InitializeComponent()
		{
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductSearchForm));
            Infragistics.Win.UltraWinEditors.DropDownEditorButton buttonProducer = new Infragistics.Win.UltraWinEditors.DropDownEditorButton("ProducerAndCategoriesTree");
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinEditors.DropDownEditorButton dropDownEditorButton1 = new Infragistics.Win.UltraWinEditors.DropDownEditorButton("CategoryTree");
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            this.grpBackground = new Infragistics.Win.Misc.UltraGroupBox();
            this.grpControls = new Torvolio.CyGUI.Controls.CyGroupBox();
            this.label2 = new System.Windows.Forms.Label();
            this.ultraTextEditorCat = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.btnStartSearch = new System.Windows.Forms.Button();
            this.expGroupPrice = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel3 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.pnlPrice = new System.Windows.Forms.Panel();
            this.checkBox1 = new System.Windows.Forms.CheckBox();
            this.checkBox2 = new System.Windows.Forms.CheckBox();
            this.numericEditor1 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numericEditor2 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkNoPrice = new System.Windows.Forms.CheckBox();
            this.ultraTextEditorCategories = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.grpOptions = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.optionsPanel = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.chkTest2 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.chkTest1 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.edtSearchFor = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.lblSearchIn = new System.Windows.Forms.Label();
            this.lblSearchFor = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.ultraExpandableGroupBoxPanel1 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraExpandableGroupBoxPanel2 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            ((System.ComponentModel.ISupportInitialize)(this.grpBackground)).BeginInit();
            this.grpBackground.SuspendLayout();
            this.grpControls.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditorCat)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.expGroupPrice)).BeginInit();
            this.expGroupPrice.SuspendLayout();
            this.ultraExpandableGroupBoxPanel3.SuspendLayout();
            this.pnlPrice.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditorCategories)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpOptions)).BeginInit();
            this.grpOptions.SuspendLayout();
            this.optionsPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chkTest2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkTest1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtSearchFor)).BeginInit();
            this.SuspendLayout();
            // 
            // grpBackground
            // 
            appearance1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(139)))), ((int)(((byte)(169)))), ((int)(((byte)(229)))));
            appearance1.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(100)))), ((int)(((byte)(135)))), ((int)(((byte)(220)))));
            appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.VerticalBump;
            this.grpBackground.Appearance = appearance1;
            this.grpBackground.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.RoundedSolid;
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
            this.grpControls.Controls.Add(this.label2);
            this.grpControls.Controls.Add(this.ultraTextEditorCat);
            this.grpControls.Controls.Add(this.btnStartSearch);
            this.grpControls.Controls.Add(this.expGroupPrice);
            this.grpControls.Controls.Add(this.ultraTextEditorCategories);
            this.grpControls.Controls.Add(this.grpOptions);
            this.grpControls.Controls.Add(this.edtSearchFor);
            this.grpControls.Controls.Add(this.lblSearchIn);
            this.grpControls.Controls.Add(this.lblSearchFor);
            this.grpControls.Controls.Add(this.label1);
            this.grpControls.CornerRadius = 6;
            this.grpControls.GroupTitle = "";
            this.grpControls.Name = "grpControls";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // ultraTextEditorCat
            // 
            buttonProducer.Key = "ProducerAndCategoriesTree";
            this.ultraTextEditorCat.ButtonsRight.Add(buttonProducer);
            resources.ApplyResources(this.ultraTextEditorCat, "ultraTextEditorCat");
            this.ultraTextEditorCat.Name = "ultraTextEditorCat";
            this.ultraTextEditorCat.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.edtSearchFor_KeyPress);
            // 
            // btnStartSearch
            // 
            resources.ApplyResources(this.btnStartSearch, "btnStartSearch");
            this.btnStartSearch.Name = "btnStartSearch";
            this.btnStartSearch.UseVisualStyleBackColor = true;
            this.btnStartSearch.Click += new System.EventHandler(this.btnStartSearch_Click);
            // 
            // expGroupPrice
            // 
            resources.ApplyResources(this.expGroupPrice, "expGroupPrice");
            this.expGroupPrice.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.RoundedSolid;
            appearance2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(223)))), ((int)(((byte)(247)))));
            this.expGroupPrice.ContentAreaAppearance = appearance2;
            this.expGroupPrice.Controls.Add(this.ultraExpandableGroupBoxPanel3);
            this.expGroupPrice.Expanded = false;
            this.expGroupPrice.ExpandedSize = new System.Drawing.Size(311, 110);
            this.expGroupPrice.ExpansionIndicator = Infragistics.Win.Misc.GroupBoxExpansionIndicator.CheckBox;
            appearance3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(223)))), ((int)(((byte)(247)))));
            appearance3.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance3.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(223)))), ((int)(((byte)(247)))));
            this.expGroupPrice.HeaderAppearance = appearance3;
            this.expGroupPrice.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.expGroupPrice.Name = "expGroupPrice";
            this.expGroupPrice.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2003;
            this.expGroupPrice.ExpandedStateChanged += new System.EventHandler(this.expGroupPrice_ExpandedStateChanged);
            // 
            // ultraExpandableGroupBoxPanel3
            // 
            this.ultraExpandableGroupBoxPanel3.Controls.Add(this.pnlPrice);
            this.ultraExpandableGroupBoxPanel3.Controls.Add(this.chkNoPrice);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel3, "ultraExpandableGroupBoxPanel3");
            this.ultraExpandableGroupBoxPanel3.Name = "ultraExpandableGroupBoxPanel3";
            // 
            // pnlPrice
            // 
            this.pnlPrice.Controls.Add(this.checkBox1);
            this.pnlPrice.Controls.Add(this.checkBox2);
            this.pnlPrice.Controls.Add(this.numericEditor1);
            this.pnlPrice.Controls.Add(this.numericEditor2);
            resources.ApplyResources(this.pnlPrice, "pnlPrice");
            this.pnlPrice.Name = "pnlPrice";
            // 
            // checkBox1
            // 
            resources.ApplyResources(this.checkBox1, "checkBox1");
            this.checkBox1.Name = "checkBox1";
            this.checkBox1.UseVisualStyleBackColor = true;
            // 
            // checkBox2
            // 
            resources.ApplyResources(this.checkBox2, "checkBox2");
            this.checkBox2.Name = "checkBox2";
            this.checkBox2.UseVisualStyleBackColor = true;
            // 
            // numericEditor1
            // 
            this.numericEditor1.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor1.DecimalPlaces = 2;
            resources.ApplyResources(this.numericEditor1, "numericEditor1");
            this.numericEditor1.MaxValue = 100000D;
            this.numericEditor1.Name = "numericEditor1";
            // 
            // numericEditor2
            // 
            this.numericEditor2.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor2.DecimalPlaces = 2;
            resources.ApplyResources(this.numericEditor2, "numericEditor2");
            this.numericEditor2.MaxValue = 1000000D;
            this.numericEditor2.Name = "numericEditor2";
            // 
            // chkNoPrice
            // 
            resources.ApplyResources(this.chkNoPrice, "chkNoPrice");
            this.chkNoPrice.Checked = true;
            this.chkNoPrice.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkNoPrice.Name = "chkNoPrice";
            this.chkNoPrice.UseVisualStyleBackColor = true;
            this.chkNoPrice.CheckedChanged += new System.EventHandler(this.chkNoPrice_CheckedChanged);
            // 
            // ultraTextEditorCategories
            // 
            dropDownEditorButton1.Key = "CategoryTree";
            this.ultraTextEditorCategories.ButtonsRight.Add(dropDownEditorButton1);
            resources.ApplyResources(this.ultraTextEditorCategories, "ultraTextEditorCategories");
            this.ultraTextEditorCategories.Name = "ultraTextEditorCategories";
            this.ultraTextEditorCategories.BeforeEditorButtonDropDown += new Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventHandler(this.producerLines_BeforeEditorButtonDropDown);
            this.ultraTextEditorCategories.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.edtSearchFor_KeyPress);
            // 
            // grpOptions
            // 
            resources.ApplyResources(this.grpOptions, "grpOptions");
            this.grpOptions.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.RoundedSolid;
            appearance4.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(223)))), ((int)(((byte)(247)))));
            this.grpOptions.ContentAreaAppearance = appearance4;
            this.grpOptions.Controls.Add(this.optionsPanel);
            this.grpOptions.ExpandedSize = new System.Drawing.Size(309, 85);
            this.grpOptions.ExpansionIndicator = Infragistics.Win.Misc.GroupBoxExpansionIndicator.CheckBox;
            appearance5.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(223)))), ((int)(((byte)(247)))));
            appearance5.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(214)))), ((int)(((byte)(223)))), ((int)(((byte)(247)))));
            this.grpOptions.HeaderAppearance = appearance5;
            this.grpOptions.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.grpOptions.Name = "grpOptions";
            this.grpOptions.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2003;
            // 
            // optionsPanel
            // 
            this.optionsPanel.Controls.Add(this.chkTest2);
            this.optionsPanel.Controls.Add(this.chkTest1);
            resources.ApplyResources(this.optionsPanel, "optionsPanel");
            this.optionsPanel.Name = "optionsPanel";
            // 
            // chkTest2
            // 
            appearance6.FontData.BoldAsString = resources.GetString("resource.BoldAsString");
            this.chkTest2.Appearance = appearance6;
            resources.ApplyResources(this.chkTest2, "chkTest2");
            this.chkTest2.Name = "chkTest2";
            // 
            // chkTest1
            // 
            appearance7.FontData.BoldAsString = resources.GetString("resource.BoldAsString1");
            appearance7.FontData.Name = resources.GetString("resource.Name");
            this.chkTest1.Appearance = appearance7;
            resources.ApplyResources(this.chkTest1, "chkTest1");
            this.chkTest1.Name = "chkTest1";
            // 
            // edtSearchFor
            // 
            resources.ApplyResources(this.edtSearchFor, "edtSearchFor");
            this.edtSearchFor.Name = "edtSearchFor";
            // 
            // lblSearchIn
            // 
            resources.ApplyResources(this.lblSearchIn, "lblSearchIn");
            this.lblSearchIn.Name = "lblSearchIn";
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
            // ultraExpandableGroupBoxPanel1
            // 
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel1, "ultraExpandableGroupBoxPanel1");
            this.ultraExpandableGroupBoxPanel1.Name = "ultraExpandableGroupBoxPanel1";
            // 
            // ultraExpandableGroupBoxPanel2
            // 
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel2, "ultraExpandableGroupBoxPanel2");
            this.ultraExpandableGroupBoxPanel2.Name = "ultraExpandableGroupBoxPanel2";
            // 
            // ProductSearchForm
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.grpBackground);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.KeyPreview = true;
            this.Name = "ProductSearchForm";
            this.ShowInTaskbar = false;
            this.TopMost = true;
            this.Closed += new System.EventHandler(this.ProductSearchForm_Closed);
            this.Shown += new System.EventHandler(this.Form1_Shown);
            this.SizeChanged += new System.EventHandler(this.Form1_Resize);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ProductSearchForm_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.grpBackground)).EndInit();
            this.grpBackground.ResumeLayout(false);
            this.grpControls.ResumeLayout(false);
            this.grpControls.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditorCat)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.expGroupPrice)).EndInit();
            this.expGroupPrice.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel3.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel3.PerformLayout();
            this.pnlPrice.ResumeLayout(false);
            this.pnlPrice.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditorCategories)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpOptions)).EndInit();
            this.grpOptions.ResumeLayout(false);
            this.optionsPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.chkTest2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkTest1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtSearchFor)).EndInit();
            this.ResumeLayout(false);
        }
		#endregion

		/// <summary>
		/// Repaints on show when DWM composition is enabled.
		/// </summary>
		private void Form1_Shown(object sender, EventArgs e)
		{
			if ( Torvolio.PrilaZo.SystemConfig.IsDwmCompositionEnabled )
				Refresh();
		}

		/// <summary>
		/// Also repaints after each size change while composition is enabled.
		/// </summary>
		private void Form1_Resize(object sender, EventArgs e)
		{
			if (Torvolio.PrilaZo.SystemConfig.IsDwmCompositionEnabled)
				Refresh();
		}

        /// <summary>
        /// Copies the filtered first-level categories into a new list; if the database returns
        /// null, _categoryList becomes an empty list rather than null.
        /// </summary>
        private void loadCategoryList()
        {
            ArrayList categoryList = new ArrayList();
            ProdukttextDB db = new ProdukttextDB(Torvolio.PrilaZo.GlobalConfig.DatabasePath);
            ArrayList categories = db.GetVicaboFirstLevelCategoriesFiltered();
            if (categories != null)
            {
                foreach (CategoryDescriptionDatabaseModel category in categories)
                {
                    categoryList.Add(category);
                }
            }
            _categoryList = categoryList;
        }
		#region Private methods
		/// <summary>
		/// Baut die Produkt-Gruppen im Baum auf
		/// </summary>
        private void buildCategoryTreeView()
        {
            // create the treeview
            categoryItemSelectTree = new UltraTree();
            // Stays hidden until the editor button shows it as its drop-down.
            categoryItemSelectTree.Visible = false;
            categoryItemSelectTree.Size = new System.Drawing.Size(379, 200);
            categoryItemSelectTree.MouseUp += new MouseEventHandler(categoryItemSelectTree_MouseUp);
            categoryItemSelectTree.MouseDown += new MouseEventHandler(categoryItemSelectTree_MouseDown);
            categoryItemSelectTree.KeyDown += new KeyEventHandler(categoryItemSelectTree_KeyDown);
            // Added to the form's controls, then assigned as the drop-down of the "CategoryTree"
            // button.
            this.Controls.Add(categoryItemSelectTree);
            ((DropDownEditorButton)this.ultraTextEditorCategories.ButtonsRight["CategoryTree"]).Control = categoryItemSelectTree;
        }

        /// <summary>
        /// Builds the producer drop-down tree; it reuses the category MouseDown handler to set
        /// _clickedInNode.
        /// </summary>
        private void buildProducerTreeView()
        {
            // create the treeview
            producerTreeView = new UltraTree();
            producerTreeView.Visible = false;
            producerTreeView.Size = new System.Drawing.Size(379, 200);
            producerTreeView.AfterCheck += new AfterNodeChangedEventHandler(producerTreeView_AfterCheck);
            producerTreeView.MouseDown += new MouseEventHandler(categoryItemSelectTree_MouseDown);
            producerTreeView.MouseUp += new MouseEventHandler(producerTreeView_MouseUp);
            this.Controls.Add(producerTreeView);
            ((DropDownEditorButton)this.ultraTextEditorCat.ButtonsRight["ProducerAndCategoriesTree"]).Control = producerTreeView;
        }

        /// <summary>
        /// Only a click on a root node sets the producer scope: its text and enum tag go to
        /// ultraTextEditorCat and the drop-down closes. Clicks on producer children leave it open
        /// so their checkboxes can be toggled.
        /// </summary>
        private void producerTreeView_MouseUp(object sender, MouseEventArgs e)
        {
            if (_clickedInNode)
            {
                // get the editor button
                UltraTree tree = sender as UltraTree;
                DropDownEditorButton button = DropDownEditorButton.FromControl(tree);

                // is a root node selected?
                if (tree != null && tree.SelectedNodes.Count > 0 && tree.SelectedNodes[0].Parent == null)
                {
                    // get the editor
                    if (tree.SelectedNodes.Count > 0)
                    {
                        this.ultraTextEditorCat.Text = tree.SelectedNodes[0].Text;
                        this.ultraTextEditorCat.Tag = tree.SelectedNodes[0].Tag;
                        this.ultraTextEditorCat.CloseEditorButtonDropDowns();
                    }
                    else
                        return;
                }
            }
        }

        /// <summary>
        /// Clears _clickedInNode so toggling a checkbox does not count as a selection, then handles
        /// only producer children of the preferred root. It matches that root by comparing its Key
        /// with the resource string used to create it.
        /// </summary>
        private void producerTreeView_AfterCheck(object sender, NodeEventArgs e)
        {
            _clickedInNode = false;
            if (e.TreeNode.Parent != null)
            {
                if (e.TreeNode.Parent.Key == (string)ResourceHelper.GetString("strPreferredCompanies"))
                {
                    if (e.TreeNode.Tag is CatalogTreeNodeProducerInfo)
                    {
                        // Adds a producer that is checked and not yet listed; any other change
                        // removes it, and removing an absent item changes nothing.
                        if (e.TreeNode.CheckedState == CheckState.Checked && !_producers.Contains(e.TreeNode.Tag))
                        {
                            _producers.Add(e.TreeNode.Tag);
                        }
                        else
                        {
                            _producers.Remove(e.TreeNode.Tag);
                        }
                        // Saves the whole list after every single change.
                        ProducerDB.SetPreferredCompanies(_producers);
                    }
                }
            }
        }
		/// <summary>
		/// Befüllt die Combobox mit Einträgen
		/// </summary>
        private void fillCombo()
        {
            // Fills the category tree from _categoryList, with a "no entries" node if the list is
            // null.
            if (_categoryList != null)
            {
                CategoryDescriptionDatabaseModel catalog = new CategoryDescriptionDatabaseModel();
                catalog.CategoryID = "";
                catalog.CategoryDescription = allEntriesText;
                catalog.ItemType = CategoryItemType.TopLevel;
                // The synthetic "all entries" item has an empty CategoryID, which makes the search
                // click use a text-phrase filter.
                _categoryList.Insert(0, catalog);

                foreach (CategoryDescriptionDatabaseModel nodeInfo in _categoryList)
                {
                    UltraTreeNode node = new UltraTreeNode();
                    node.Text = nodeInfo.CategoryDescription;
                    node.Tag = nodeInfo;
                    // Only top-level items with a non-empty ID get children, and only one level
                    // deep, with a new database handler for each such item.
                    if (nodeInfo.ItemType == CategoryItemType.TopLevel && nodeInfo.CategoryID != null && nodeInfo.CategoryID.Length > 0)
                    {
                        ProdukttextDB db = new ProdukttextDB(Torvolio.PrilaZo.GlobalConfig.DatabasePath);
                        ArrayList subs;
                        subs = db.GetAllVicaboSubCategoriesFiltered(nodeInfo.CategoryID);
                        if (subs != null)
                        {
                            foreach (CategoryDescriptionDatabaseModel sub in subs)
                            {
                                UltraTreeNode sub_node = new UltraTreeNode();
                                sub_node.Text = sub.CategoryDescription;
                                sub_node.Tag = sub;
                                node.Nodes.Add(sub_node);
                            }
                        }
                    }
                    categoryItemSelectTree.Nodes.Add(node);
                }
            }
            else
            {
                UltraTreeNode node = new UltraTreeNode();
                node.Text = this.noEntriesText;
                this.categoryItemSelectTree.Nodes.Add(node);
            }
        }


        /// <summary>
        /// Puts every producer under the preferred-companies root as a checkbox node, leaving the
        /// all-producers root without children.
        /// </summary>
        private void fillProducerTreeView()
        {
            ProducerDB producerDB = new ProducerDB(Torvolio.PrilaZo.GlobalConfig.DatabasePath);
            ArrayList producers = producerDB.GetProducerAscending();
            // The overload taking true supplies the set of producers shown checked; it also
            // replaces _producers.
            _producers = producerDB.GetProducerAscending(true);
            UltraTreeNode rootProducerNode = new UltraTreeNode(ResourceHelper.GetString("strProducerTreeName"));
            UltraTreeNode rootFavoredProducerNode = new UltraTreeNode(ResourceHelper.GetString("strPreferredCompanies"));
            producerTreeView.Nodes.Add(rootProducerNode);
            producerTreeView.Nodes.Add(rootFavoredProducerNode);

            rootProducerNode.Tag = SelectedProducerNode.AllProducer;
            rootFavoredProducerNode.Tag = SelectedProducerNode.FavoredProducer;
            foreach (CatalogTreeNodeProducerInfo desc in producers)
            {
                UltraTreeNode child = new UltraTreeNode();
                child.Text = desc.PreviewDescription;
                child.Override.NodeStyle = NodeStyle.CheckBox;
                // A producer is checked when IndexOf finds it, which depends on how
                // CatalogTreeNodeProducerInfo compares for equality.
                if (_producers.IndexOf(desc) > -1)
                    child.CheckedState = CheckState.Checked;
                else
                    child.CheckedState = CheckState.Unchecked;
                child.Tag = desc;
                rootFavoredProducerNode.Nodes.Add(child);
            }

            // The default scope is all producers, matching the enum tag on the first root node.
            this.ultraTextEditorCat.Text = ResourceHelper.GetString("strProducerTreeName");
            this.ultraTextEditorCat.Tag = SelectedProducerNode.AllProducer;
        }
        #endregion
    }
}
