using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Controls;

namespace Torvolio.CyCatalog.Addresses
{
	public class AddressSearchForm : Form
	{
		private UltraTree m_trvCategories;
		private UltraTree m_trvSearchFor;
		private UltraTree m_trvMainCategories;
		private UltraTree m_trvFederalStates;
		private ListView m_lstActivities;
		private bool m_bMouseDown;
		private List<BusinessSegmentInfo> mBusinessSegments;
		private AddressDataHandler mDataHandler;
		private AddressDataFilter mFilter;
		private int mnRetractHeight;
		private int mnExpandHeigth;
		private System.ComponentModel.IContainer components;
		private UltraGroupBox grpBackground;
		private CyGroupBox grpControls;
		private System.Windows.Forms.Button btnStartSearch;
		private System.Windows.Forms.Label lblSearchFor;
		private System.Windows.Forms.Label label1;
		private UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel1;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.CheckBox checkBox1;
		private NumericEditor numericEditor1;
		private System.Windows.Forms.CheckBox checkBox2;
		private NumericEditor numericEditor2;
		private System.Windows.Forms.CheckBox checkBox3;
		private UltraTextEditor ultraTextEditorNames;
		private System.Windows.Forms.Label label2;
		private UltraTextEditor ultraTextEditCategories;
		private System.Windows.Forms.Label label4;
		private UltraTextEditor ultraTextEditFederalStates;
		private System.Windows.Forms.Label label3;
		private UltraTextEditor ultraTextEditMainCategories;
		private UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel2;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.CheckBox checkBox4;
		private NumericEditor numericEditor3;
		private System.Windows.Forms.CheckBox checkBox5;
		private NumericEditor numericEditor4;
		private System.Windows.Forms.CheckBox checkBox6;
		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.TextBox txtName;
		private UltraExpandableGroupBox expGroupPostalArea;
		private UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel4;
		private System.Windows.Forms.Panel pnlPostalCodes;
		private System.Windows.Forms.CheckBox cbxLimitMin;
		private NumericEditor edtLimitMax;
		private System.Windows.Forms.CheckBox cbxLimitMax;
		private NumericEditor edtLimitMin;
		private System.Windows.Forms.CheckBox cbxDisablePostalCodes;

		[System.ComponentModel.Category("SearchAddressForm")]
		[System.ComponentModel.Description("Occurs when search buttom has been clicked.")]
		public event AddressCatalogSearchHandler AddressSearchClicked;

		public AddressSearchForm(AddressDataFilter filter)
		{
			InitializeComponent();

			mnRetractHeight = this.Height;
			mnExpandHeigth = mnRetractHeight + expGroupPostalArea.ExpandedSize.Height - expGroupPostalArea.Height;

			mFilter = filter;
			mDataHandler = new AddressDataHandler();
			mBusinessSegments = mDataHandler.GetBusinessSegments();
			m_trvCategories = new UltraTree();
			m_trvCategories.Width = ultraTextEditorNames.Width;

			//SearchFor
			InitSearchForTree();
			//SearchCategories0
			InitMainCategoriesTree();
			//SearchCategories1
			InitCategoriesTree();
			//FederaleStates
			InitFederalStates();
			m_lstActivities = new ListView();
			m_lstActivities.Width = ultraTextEditCategories.Width;
		}

		private void InitFederalStates()
		{
			m_trvFederalStates = new UltraTree();
			this.m_trvFederalStates.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ultraTree1_MouseDown);
			this.m_trvFederalStates.MouseUp += new System.Windows.Forms.MouseEventHandler(this.ultraTree1_MouseUp);

			foreach (object s in mDataHandler.GetFederalStates().Values)
			{
				UltraTreeNode n = new UltraTreeNode(s.ToString());
				n.Override.NodeStyle = NodeStyle.CheckBox;
				// marked federal states
				if(this.mFilter.FederaleStates.Contains(mDataHandler.FederalStates.GetKey(mDataHandler.FederalStates.IndexOfValue(n.Text))))
				{
					n.CheckedState = CheckState.Checked;
				}
				if(!m_trvFederalStates.Nodes.Exists(n.Key))
				{
					m_trvFederalStates.Nodes.Add(n);
				}
			}

			DropDownEditorButton db = this.ultraTextEditFederalStates.ButtonsRight["FederaleStates"] as DropDownEditorButton;
			if(db != null)
			{
				db.Control = m_trvFederalStates;
				db.Control.Width = ultraTextEditFederalStates.Width;
				db.Tag = this.ultraTextEditFederalStates;
				db.AfterCloseUp += new EditorButtonEventHandler(Button_AfterCloseUp);
				db.Control.Height = 16 * m_trvFederalStates.Nodes.Count;
			}
			this.ultraTextEditFederalStates.Text = GetString(this.m_trvFederalStates);
		}

		private void InitCategoriesTree()
		{
			m_trvCategories = new UltraTree();
			this.m_trvCategories.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ultraTree1_MouseDown);
			this.m_trvCategories.MouseUp += new System.Windows.Forms.MouseEventHandler(this.ultraTree1_MouseUp);

			foreach (BusinessSegmentInfo seg in mBusinessSegments)
			{
				foreach(String s in seg.Names)
				{
					UltraTreeNode n = new UltraTreeNode(s); 
					n.Override.NodeStyle = NodeStyle.CheckBox;
					if(this.mFilter.BusinessFilter.Names.Contains(mDataHandler.Occupations.GetKey(mDataHandler.Occupations.IndexOfValue(n.Text))))
					{
						n.CheckedState = CheckState.Checked;
					}
					m_trvCategories.Nodes.Add(n);
				}
			}

			DropDownEditorButton db = this.ultraTextEditorNames.ButtonsRight["CategoryTree"] as DropDownEditorButton;
			if(db != null)
			{
				db.Control = m_trvCategories;
				db.Control.Width = ultraTextEditorNames.Width;
				db.Control.Height = 16 * m_trvCategories.Nodes.Count;
				db.Tag = this.ultraTextEditorNames;
				db.AfterCloseUp += new EditorButtonEventHandler(Button_AfterCloseUp);
			}

			this.ultraTextEditorNames.Text = GetString(this.m_trvCategories);
		}

		private void InitSearchForTree()
		{
			m_trvSearchFor = new UltraTree();
			this.m_trvSearchFor.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ultraTree1_MouseDown);
			this.m_trvSearchFor.MouseUp += new System.Windows.Forms.MouseEventHandler(this.ultraTree1_MouseUp);

			foreach (BusinessSegmentInfo seg in mBusinessSegments)
			{
				foreach (String s in seg.Categories)
				{
					UltraTreeNode n = new UltraTreeNode(s);
					n.Override.NodeStyle = NodeStyle.CheckBox;
					if(this.mFilter.BusinessFilter.Categories.Contains(mDataHandler.Categories.GetKey(mDataHandler.Categories.IndexOfValue(s))))
					{
						n.CheckedState = CheckState.Checked;
					}
					m_trvSearchFor.Nodes.Add(n);
				}
			}

			DropDownEditorButton db = this.ultraTextEditCategories.ButtonsRight["ActivitiesList"] as DropDownEditorButton;
			if(db != null)
			{
				db.Control = m_trvSearchFor;
				db.Control.Width = ultraTextEditCategories.Width;
				db.AfterCloseUp += new EditorButtonEventHandler(Button_AfterCloseUp);
				db.Tag = this.ultraTextEditCategories;
				db.Control.Height = 16 * m_trvSearchFor.Nodes.Count;
			}
			this.ultraTextEditCategories.Text = GetString(this.m_trvSearchFor);
		}

		private void InitMainCategoriesTree()
		{
			m_trvMainCategories = new UltraTree();
			this.m_trvMainCategories.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ultraTree1_MouseDown);
			this.m_trvMainCategories.MouseUp += new System.Windows.Forms.MouseEventHandler(this.ultraTree1_MouseUp);

			foreach (BusinessSegmentInfo seg in mBusinessSegments)
			{
				foreach (String s in seg.MainCategories)
				{
					UltraTreeNode n = new UltraTreeNode(s);
					n.Override.NodeStyle = NodeStyle.CheckBox;
					if(this.mFilter.BusinessFilter.MainCategories.Contains(mDataHandler.MainCategories.GetKey(mDataHandler.MainCategories.IndexOfValue(n.Text))))
					{
						n.CheckedState = CheckState.Checked;
					}
					m_trvMainCategories.Nodes.Add(n);
				}
			}

			DropDownEditorButton db = this.ultraTextEditMainCategories.ButtonsRight["ActivitiesList"] as DropDownEditorButton;
			if(db != null)
			{
				db.Control = m_trvMainCategories;
				db.Control.Width = ultraTextEditMainCategories.Width;
				db.AfterCloseUp += new EditorButtonEventHandler(Button_AfterCloseUp);
				db.Tag = this.ultraTextEditMainCategories;
				db.Control.Height = 16 * m_trvMainCategories.Nodes.Count;
			}
			this.ultraTextEditMainCategories.Text = GetString(this.m_trvMainCategories);
		}

		private void ultraTree1_MouseUp(object sender, MouseEventArgs e)
		{
			if(m_bMouseDown)
			{
				UltraTree tree = sender as UltraTree;

				DropDownEditorButton.FromControl(tree);
			}
		}

		private void ultraTree1_MouseDown(object sender, MouseEventArgs e)
		{
			this.m_bMouseDown = false;

			if(e.Button == MouseButtons.Left)
			{
				UltraTree tree = sender as UltraTree;

				if(tree != null)
				{
					UIElement mouseElem = tree.UIElement.ElementFromPoint(new Point(e.X, e.Y));
				//Make sure that the mouse wasn't clicked on the expansion indicator
					if (mouseElem != null && !(mouseElem is ExpansionIndicatorUIElement))
					{
						if (mouseElem.GetAncestor(typeof(NodeClientAreaUIElement)) != null)
						{
							this.m_bMouseDown = true;
						}
					}
				}
			}
		}

		private void Button_AfterCloseUp(object sender, EditorButtonEventArgs e)
		{
			DropDownEditorButton button = sender as DropDownEditorButton;

			if(button != null)
			{
				UltraTextEditor editor = button.Tag as UltraTextEditor;
				if(editor != null)
				{
					UltraTree tree = button.Control as UltraTree;
					if(tree != null)
						editor.Text = GetString(tree);
				}
			}		
		}

		private string GetString(UltraTree tree)
		{
			string s = string.Empty;
			for(int i=0; i<tree.Nodes.Count; i++)
			{
				UltraTreeNode n = tree.Nodes[i];
				if(n.CheckedState == CheckState.Checked)
					s += n.Text + ", ";
			}
			if(!string.IsNullOrEmpty(s))
			{
				s = s.Remove(s.Length -2, 2);
			}
			else // Add default text
			{
				s = ResourceHelper.GetString("strAddressAllCategories");
			}
			return s;
		}
		
		private void btnStartSearch_Click(object sender, System.EventArgs e)
		{
			mFilter = new AddressDataFilter();
			// Add selected search options
			foreach(UltraTreeNode node in m_trvCategories.Nodes)
			{
				if(node.CheckedState == CheckState.Checked)
				{
					string key = mDataHandler.Occupations.GetKey(mDataHandler.Occupations.IndexOfValue(node.Text));
					mFilter.BusinessFilter.Names.Add(key);
				}

			}
			foreach(UltraTreeNode node in m_trvSearchFor.Nodes)
			{
				if(node.CheckedState == CheckState.Checked)
				{
					string key = mDataHandler.Categories.GetKey(mDataHandler.Categories.IndexOfValue(node.Text));
					mFilter.BusinessFilter.Categories.Add(key);
				}
			}
			foreach(UltraTreeNode node in m_trvMainCategories.Nodes)
			{
				if(node.CheckedState == CheckState.Checked)
				{
					string key = mDataHandler.MainCategories.GetKey(mDataHandler.MainCategories.IndexOfValue(node.Text));
					mFilter.BusinessFilter.MainCategories.Add(key);
				}
			}
			foreach(UltraTreeNode node in m_trvFederalStates.Nodes)
			{
				if(node.CheckedState == CheckState.Checked)
				{
					string key = mDataHandler.FederalStates.GetKey(mDataHandler.FederalStates.IndexOfValue(node.Text));
					mFilter.FederaleStates.Add(key);
				}
			}

			if(!cbxDisablePostalCodes.Checked)
			{
				mFilter.PostalCodeSearchOptions = PostalCodeSearchOption.LowerUpperLimit;
				if(cbxLimitMax.Checked) 
					mFilter.PostalCodeMax = edtLimitMax.Value.ToString();

				if(cbxLimitMin.Checked)
					mFilter.PostalCodeMin = edtLimitMin.Value.ToString();
			}
			else
			{
				mFilter.PostalCodeSearchOptions = PostalCodeSearchOption.All;
			}
			// Add user specified search name

			mFilter.Name = this.txtName.Text;
			// Create new custom event args
			AddressCatalogSearchEventArgs args = new AddressCatalogSearchEventArgs(mFilter);

			// Notify user by event that search buttom has been clicked
			if(AddressSearchClicked != null ) 
			{
				AddressSearchClicked(this, args);
			}
		}

		private void expGroupPostalArea_ExpandedStateChanging(object sender, System.ComponentModel.CancelEventArgs e)
		{
			if(!expGroupPostalArea.Expanded)
			{
				this.Height = this.mnExpandHeigth;
			}
			else
			{
				this.Height = this.mnRetractHeight;
			}
		}

		#region Logical child handling 
		// Enable/Disable logical children when parents checked state has been changed
		private void cbxDisablePostalCodes_CheckedChanged(object sender, System.EventArgs e)
		{
			this.cbxLimitMin.Enabled  = !cbxDisablePostalCodes.Checked;
			this.cbxLimitMax.Enabled  = !cbxDisablePostalCodes.Checked;
			this.edtLimitMin.Enabled  = !cbxDisablePostalCodes.Checked;
			this.edtLimitMax.Enabled  = !cbxDisablePostalCodes.Checked;
		}

		#endregion Logical child handling

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if ( components != null )
				{
					components.Dispose();
				}
			}					
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AddressSearchForm));
			Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
			DropDownEditorButton dropDownEditorButton5 = new DropDownEditorButton("FederaleStates");
			DropDownEditorButton dropDownEditorButton2 = new DropDownEditorButton("ActivitiesList");
			DropDownEditorButton dropDownEditorButton3 = new DropDownEditorButton("ActivitiesList");
			DropDownEditorButton dropDownEditorButton4 = new DropDownEditorButton("CategoryTree");
			this.grpBackground = new UltraGroupBox();
			this.grpControls = new CyGroupBox();
			this.expGroupPostalArea = new UltraExpandableGroupBox();
			this.ultraExpandableGroupBoxPanel4 = new UltraExpandableGroupBoxPanel();
			this.pnlPostalCodes = new System.Windows.Forms.Panel();
			this.cbxLimitMin = new System.Windows.Forms.CheckBox();
			this.edtLimitMax = new NumericEditor();
			this.cbxLimitMax = new System.Windows.Forms.CheckBox();
			this.edtLimitMin = new NumericEditor();
			this.cbxDisablePostalCodes = new System.Windows.Forms.CheckBox();
			this.lblName = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.ultraTextEditFederalStates = new UltraTextEditor();
			this.btnStartSearch = new System.Windows.Forms.Button();
			this.label3 = new System.Windows.Forms.Label();
			this.ultraTextEditMainCategories = new UltraTextEditor();
			this.label2 = new System.Windows.Forms.Label();
			this.ultraTextEditCategories = new UltraTextEditor();
			this.ultraTextEditorNames = new UltraTextEditor();
			this.lblSearchFor = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.ultraExpandableGroupBoxPanel1 = new UltraExpandableGroupBoxPanel();
			this.panel1 = new System.Windows.Forms.Panel();
			this.checkBox1 = new System.Windows.Forms.CheckBox();
			this.numericEditor1 = new NumericEditor();
			this.checkBox2 = new System.Windows.Forms.CheckBox();
			this.numericEditor2 = new NumericEditor();
			this.checkBox3 = new System.Windows.Forms.CheckBox();
			this.ultraExpandableGroupBoxPanel2 = new UltraExpandableGroupBoxPanel();
			this.panel2 = new System.Windows.Forms.Panel();
			this.checkBox4 = new System.Windows.Forms.CheckBox();
			this.numericEditor3 = new NumericEditor();
			this.checkBox5 = new System.Windows.Forms.CheckBox();
			this.numericEditor4 = new NumericEditor();
			this.checkBox6 = new System.Windows.Forms.CheckBox();
			((System.ComponentModel.ISupportInitialize)(this.grpBackground)).BeginInit();
			this.grpBackground.SuspendLayout();
			this.grpControls.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.expGroupPostalArea)).BeginInit();
			this.expGroupPostalArea.SuspendLayout();
			this.ultraExpandableGroupBoxPanel4.SuspendLayout();
			this.pnlPostalCodes.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtLimitMax)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.edtLimitMin)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraTextEditFederalStates)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraTextEditMainCategories)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraTextEditCategories)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraTextEditorNames)).BeginInit();
			this.ultraExpandableGroupBoxPanel1.SuspendLayout();
			this.panel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor2)).BeginInit();
			this.ultraExpandableGroupBoxPanel2.SuspendLayout();
			this.panel2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor3)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor4)).BeginInit();
			this.SuspendLayout();
			// 
			// grpBackground
			// 
			appearance1.BackColor = Color.FromArgb(139, 169, 229);
			appearance1.BackColor2 = Color.FromArgb(100, 135, 220);
			appearance1.BackGradientStyle = GradientStyle.Vertical;
			this.grpBackground.Appearance = appearance1;
			this.grpBackground.BorderStyle = GroupBoxBorderStyle.Rounded;
			this.grpBackground.Controls.Add(this.grpControls);
			resources.ApplyResources(this.grpBackground, "grpBackground");
			this.grpBackground.Name = "grpBackground";
			// 
			// grpControls
			// 
			resources.ApplyResources(this.grpControls, "grpControls");
			this.grpControls.BackgroundColor = Color.FromArgb(214, 223, 247);
			this.grpControls.BorderColor = Color.White;
			this.grpControls.BorderWidth = 1f;
			this.grpControls.Controls.Add(this.expGroupPostalArea);
			this.grpControls.Controls.Add(this.lblName);
			this.grpControls.Controls.Add(this.txtName);
			this.grpControls.Controls.Add(this.label4);
			this.grpControls.Controls.Add(this.ultraTextEditFederalStates);
			this.grpControls.Controls.Add(this.btnStartSearch);
			this.grpControls.Controls.Add(this.label3);
			this.grpControls.Controls.Add(this.ultraTextEditMainCategories);
			this.grpControls.Controls.Add(this.label2);
			this.grpControls.Controls.Add(this.ultraTextEditCategories);
			this.grpControls.Controls.Add(this.ultraTextEditorNames);
			this.grpControls.Controls.Add(this.lblSearchFor);
			this.grpControls.Controls.Add(this.label1);
			this.grpControls.CornerRadius = 6;
			this.grpControls.GroupTitle = "";
			this.grpControls.Name = "grpControls";
			// 
			// expGroupPostalArea
			// 
			resources.ApplyResources(this.expGroupPostalArea, "expGroupPostalArea");
			this.expGroupPostalArea.BorderStyle = GroupBoxBorderStyle.Rounded;
			appearance2.BackColor = Color.FromArgb(214, 223, 247);
			this.expGroupPostalArea.ContentAreaAppearance = appearance2;
			this.expGroupPostalArea.Controls.Add(this.ultraExpandableGroupBoxPanel4);
			this.expGroupPostalArea.Expanded = false;
			this.expGroupPostalArea.ExpandedSize = new Size(345, 122);
			this.expGroupPostalArea.ExpansionIndicator = GroupBoxExpansionIndicator.None;
			appearance3.BackColor = Color.FromArgb(214, 223, 247);
			appearance3.BackGradientStyle = GradientStyle.None;
			appearance3.BorderColor = Color.FromArgb(214, 223, 247);
			this.expGroupPostalArea.HeaderAppearance = appearance3;
			this.expGroupPostalArea.HeaderBorderStyle = UIElementBorderStyle.None;
			this.expGroupPostalArea.Name = "expGroupPostalArea";
			this.expGroupPostalArea.ViewStyle = GroupBoxViewStyle.Office2003;
			this.expGroupPostalArea.ExpandedStateChanging += new System.ComponentModel.CancelEventHandler(this.expGroupPostalArea_ExpandedStateChanging);
			// 
			// ultraExpandableGroupBoxPanel4
			// 
			this.ultraExpandableGroupBoxPanel4.Controls.Add(this.pnlPostalCodes);
			this.ultraExpandableGroupBoxPanel4.Controls.Add(this.cbxDisablePostalCodes);
			resources.ApplyResources(this.ultraExpandableGroupBoxPanel4, "ultraExpandableGroupBoxPanel4");
			this.ultraExpandableGroupBoxPanel4.Name = "ultraExpandableGroupBoxPanel4";
			// 
			// pnlPostalCodes
			// 
			resources.ApplyResources(this.pnlPostalCodes, "pnlPostalCodes");
			this.pnlPostalCodes.Controls.Add(this.cbxLimitMin);
			this.pnlPostalCodes.Controls.Add(this.edtLimitMax);
			this.pnlPostalCodes.Controls.Add(this.cbxLimitMax);
			this.pnlPostalCodes.Controls.Add(this.edtLimitMin);
			this.pnlPostalCodes.Name = "pnlPostalCodes";
			// 
			// cbxLimitMin
			// 
			resources.ApplyResources(this.cbxLimitMin, "chkLowerPostalCode");
			this.cbxLimitMin.Name = "chkLowerPostalCode";
			this.cbxLimitMin.UseVisualStyleBackColor = true;
			// 
			// edtLimitMax
			// 
			this.edtLimitMax.BackColor = Color.Transparent;
			resources.ApplyResources(this.edtLimitMax, "edtUpperPostalCode");
			this.edtLimitMax.MaxValue = 99999D;
			this.edtLimitMax.Name = "edtUpperPostalCode";
			this.edtLimitMax.Value = 99999D;
			// 
			// cbxLimitMax
			// 
			resources.ApplyResources(this.cbxLimitMax, "chkUpperPostalCode");
			this.cbxLimitMax.Name = "chkUpperPostalCode";
			this.cbxLimitMax.UseVisualStyleBackColor = true;
			// 
			// edtLimitMin
			// 
			this.edtLimitMin.BackColor = Color.Transparent;
			resources.ApplyResources(this.edtLimitMin, "edtLowerPostalCode");
			this.edtLimitMin.MaxValue = 99999D;
			this.edtLimitMin.Name = "edtLowerPostalCode";
			// 
			// cbxDisablePostalCodes
			// 
			resources.ApplyResources(this.cbxDisablePostalCodes, "chkWithPostalCodeFilter");
			this.cbxDisablePostalCodes.Name = "chkWithPostalCodeFilter";
			this.cbxDisablePostalCodes.UseVisualStyleBackColor = true;
			this.cbxDisablePostalCodes.CheckedChanged += new System.EventHandler(this.cbxDisablePostalCodes_CheckedChanged);
			// 
			// lblName
			// 
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			// 
			// ultraTextEditFederalStates
			// 
			dropDownEditorButton5.Key = "FederaleStates";
			this.ultraTextEditFederalStates.ButtonsRight.Add(dropDownEditorButton5);
			resources.ApplyResources(this.ultraTextEditFederalStates, "ultraTextEditFederalStates");
			this.ultraTextEditFederalStates.Name = "ultraTextEditFederalStates";
			this.ultraTextEditFederalStates.ShowOverflowIndicator = true;
			// 
			// btnStartSearch
			// 
			resources.ApplyResources(this.btnStartSearch, "btnStartSearch");
			this.btnStartSearch.Name = "btnStartSearch";
			this.btnStartSearch.UseVisualStyleBackColor = true;
			this.btnStartSearch.Click += new System.EventHandler(this.btnStartSearch_Click);
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// ultraTextEditMainCategories
			// 
			dropDownEditorButton2.Key = "ActivitiesList";
			this.ultraTextEditMainCategories.ButtonsRight.Add(dropDownEditorButton2);
			resources.ApplyResources(this.ultraTextEditMainCategories, "ultraTextEditMainCategories");
			this.ultraTextEditMainCategories.Name = "ultraTextEditMainCategories";
			this.ultraTextEditMainCategories.ShowOverflowIndicator = true;
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// ultraTextEditCategories
			// 
			dropDownEditorButton3.Key = "ActivitiesList";
			this.ultraTextEditCategories.ButtonsRight.Add(dropDownEditorButton3);
			resources.ApplyResources(this.ultraTextEditCategories, "ultraTextEditCategories");
			this.ultraTextEditCategories.Name = "ultraTextEditCategories";
			this.ultraTextEditCategories.ShowOverflowIndicator = true;
			// 
			// ultraTextEditorNames
			// 
			dropDownEditorButton4.Key = "CategoryTree";
			this.ultraTextEditorNames.ButtonsRight.Add(dropDownEditorButton4);
			resources.ApplyResources(this.ultraTextEditorNames, "ultraTextEditorNames");
			this.ultraTextEditorNames.Name = "ultraTextEditorNames";
			this.ultraTextEditorNames.ShowOverflowIndicator = true;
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
			this.ultraExpandableGroupBoxPanel1.Controls.Add(this.panel1);
			this.ultraExpandableGroupBoxPanel1.Controls.Add(this.checkBox3);
			resources.ApplyResources(this.ultraExpandableGroupBoxPanel1, "ultraExpandableGroupBoxPanel1");
			this.ultraExpandableGroupBoxPanel1.Name = "ultraExpandableGroupBoxPanel1";
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.checkBox1);
			this.panel1.Controls.Add(this.numericEditor1);
			this.panel1.Controls.Add(this.checkBox2);
			this.panel1.Controls.Add(this.numericEditor2);
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.Name = "panel1";
			// 
			// checkBox1
			// 
			resources.ApplyResources(this.checkBox1, "checkBox1");
			this.checkBox1.Name = "checkBox1";
			this.checkBox1.UseVisualStyleBackColor = true;
			// 
			// numericEditor1
			// 
			this.numericEditor1.BackColor = Color.Transparent;
			resources.ApplyResources(this.numericEditor1, "numericEditor1");
			this.numericEditor1.MaxValue = 99999D;
			this.numericEditor1.Name = "numericEditor1";
			this.numericEditor1.Value = 99999D;
			// 
			// checkBox2
			// 
			resources.ApplyResources(this.checkBox2, "checkBox2");
			this.checkBox2.Name = "checkBox2";
			this.checkBox2.UseVisualStyleBackColor = true;
			// 
			// numericEditor2
			// 
			this.numericEditor2.BackColor = Color.Transparent;
			resources.ApplyResources(this.numericEditor2, "numericEditor2");
			this.numericEditor2.MaxValue = 99999D;
			this.numericEditor2.Name = "numericEditor2";
			// 
			// checkBox3
			// 
			resources.ApplyResources(this.checkBox3, "checkBox3");
			this.checkBox3.Name = "checkBox3";
			this.checkBox3.UseVisualStyleBackColor = true;
			// 
			// ultraExpandableGroupBoxPanel2
			// 
			this.ultraExpandableGroupBoxPanel2.Controls.Add(this.panel2);
			this.ultraExpandableGroupBoxPanel2.Controls.Add(this.checkBox6);
			resources.ApplyResources(this.ultraExpandableGroupBoxPanel2, "ultraExpandableGroupBoxPanel2");
			this.ultraExpandableGroupBoxPanel2.Name = "ultraExpandableGroupBoxPanel2";
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.checkBox4);
			this.panel2.Controls.Add(this.numericEditor3);
			this.panel2.Controls.Add(this.checkBox5);
			this.panel2.Controls.Add(this.numericEditor4);
			resources.ApplyResources(this.panel2, "panel2");
			this.panel2.Name = "panel2";
			// 
			// checkBox4
			// 
			resources.ApplyResources(this.checkBox4, "checkBox4");
			this.checkBox4.Name = "checkBox4";
			this.checkBox4.UseVisualStyleBackColor = true;
			// 
			// numericEditor3
			// 
			this.numericEditor3.BackColor = Color.Transparent;
			resources.ApplyResources(this.numericEditor3, "numericEditor3");
			this.numericEditor3.MaxValue = 99999D;
			this.numericEditor3.Name = "numericEditor3";
			this.numericEditor3.Value = 99999D;
			// 
			// checkBox5
			// 
			resources.ApplyResources(this.checkBox5, "checkBox5");
			this.checkBox5.Name = "checkBox5";
			this.checkBox5.UseVisualStyleBackColor = true;
			// 
			// numericEditor4
			// 
			this.numericEditor4.BackColor = Color.Transparent;
			resources.ApplyResources(this.numericEditor4, "numericEditor4");
			this.numericEditor4.MaxValue = 99999D;
			this.numericEditor4.Name = "numericEditor4";
			// 
			// checkBox6
			// 
			resources.ApplyResources(this.checkBox6, "checkBox6");
			this.checkBox6.Name = "checkBox6";
			this.checkBox6.UseVisualStyleBackColor = true;
			// 
			// AddressSearchForm
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.grpBackground);
			this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
			this.Name = "AddressSearchForm";
			this.ShowInTaskbar = false;
			((System.ComponentModel.ISupportInitialize)(this.grpBackground)).EndInit();
			this.grpBackground.ResumeLayout(false);
			this.grpControls.ResumeLayout(false);
			this.grpControls.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.expGroupPostalArea)).EndInit();
			this.expGroupPostalArea.ResumeLayout(false);
			this.ultraExpandableGroupBoxPanel4.ResumeLayout(false);
			this.pnlPostalCodes.ResumeLayout(false);
			this.pnlPostalCodes.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtLimitMax)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.edtLimitMin)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraTextEditFederalStates)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraTextEditMainCategories)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraTextEditCategories)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraTextEditorNames)).EndInit();
			this.ultraExpandableGroupBoxPanel1.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor2)).EndInit();
			this.ultraExpandableGroupBoxPanel2.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.panel2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor3)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor4)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
