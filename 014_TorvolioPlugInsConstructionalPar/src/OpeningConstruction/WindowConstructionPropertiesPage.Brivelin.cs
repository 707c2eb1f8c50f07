/*
 * Builds the control tree for the window construction page. A dimensions group holds the opening
 * width, height and parapet-height editors, an element group holds the element width and height
 * editors with a catalog file selector, and a details group holds the construction control.
 * InitializeComponent calls this method and then wires the value-changed handlers that keep
 * opening and element sizes in step through the rabbet offsets. Only the file selector and
 * construction control events are hooked here. Layout is suspended on the page and its groups
 * while children are added and resources applied, then resumed, so positions, sizes and texts come
 * from the resource file.
 */
namespace Torvolio.PlugIns.ConstructionalParts.OpeningConstruction
{
	public partial class WindowConstructionPropertiesPage
	{
		/// <summary>
		/// Holds the opening-side editors edtWidth, edtHeight and edtParapetHeight with their
		/// labels.
		/// </summary>
		private Infragistics.Win.Misc.UltraGroupBox grpDimensions;
		private System.Windows.Forms.Label lblHeight;
		/// <summary>
		/// OnWidthHeightChanged maps this into numElementHeight by adding RabbetTop and
		/// RabbetBottom when a rabbet is set, and subtracting the rolling shutter height only when
		/// LeaveHeight is set.
		/// </summary>
		private Torvolio.CyGUI.Controls.NumericEditor edtHeight;
		/// <summary>
		/// When RabbetType is not None, element width is this value plus RabbetLeft and
		/// RabbetRight, so 1.00 with rabbets of 0.05 each gives 1.10. This editor also gets initial
		/// focus.
		/// </summary>
		private Torvolio.CyGUI.Controls.NumericEditor edtWidth;
		private System.Windows.Forms.Label lblParapetHeight;
		/// <summary>
		/// Written to ParapetHeight on transfer; its ValueChanged goes to OnNonVisualParamChanged
		/// rather than the width/height sync.
		/// </summary>
		private Torvolio.CyGUI.Controls.NumericEditor edtParapetHeight;
		private System.Windows.Forms.Label lblWidth;
		private Infragistics.Win.Misc.UltraGroupBox grpElement;
		/// <summary>
		/// Its FileTypeCategory is assigned after this method runs, in InitializeComponent.
		/// </summary>
		private Torvolio.CyGUI.Controls.CatalogFileSelector catalogFileSelector;
		private System.Windows.Forms.GroupBox grpDetails;
		/// <summary>
		/// Copied to props.Height on transfer; opening height is derived back from it by
		/// InitializeElementHeight.
		/// </summary>
		private Torvolio.CyGUI.Controls.NumericEditor numElementHeight;
		private Torvolio.CyGUI.Controls.NumericEditor numElementWidth;
		private System.Windows.Forms.Label lblElementHeight;
		private System.Windows.Forms.Label lblElementWidth;
		/// <summary>
		/// Filled from the properties by InitializeContent, and its sketch is refreshed when
		/// control values are written back.
		/// </summary>
		private ConstructionControl constructionControl;

		/// <summary>
		/// Designer generated layout of the dialog page
		/// </summary>
		private void InitializeComponent_CyDesigner()
		{
			// ApplyResources looks up entries by the key strings passed below, so a renamed
			// control needs matching resource keys.
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WindowConstructionPropertiesPage));
			this.grpDimensions = new Infragistics.Win.Misc.UltraGroupBox();
			this.edtParapetHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.edtHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.edtWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblParapetHeight = new System.Windows.Forms.Label();
			this.lblHeight = new System.Windows.Forms.Label();
			this.lblWidth = new System.Windows.Forms.Label();
			this.grpElement = new Infragistics.Win.Misc.UltraGroupBox();
			this.numElementHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numElementWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblElementHeight = new System.Windows.Forms.Label();
			this.lblElementWidth = new System.Windows.Forms.Label();
			this.catalogFileSelector = new Torvolio.CyGUI.Controls.CatalogFileSelector();
			this.grpDetails = new System.Windows.Forms.GroupBox();
			this.constructionControl = new ConstructionControl();
			((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).BeginInit();
			// Layout stays suspended until all children and resources are in place, which avoids a
			// relayout for every property set.
			this.grpDimensions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtParapetHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.edtHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.edtWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpElement)).BeginInit();
			this.grpElement.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numElementHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numElementWidth)).BeginInit();
			this.grpDetails.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpDimensions
			// 
			this.grpDimensions.Controls.Add(this.edtParapetHeight);
			this.grpDimensions.Controls.Add(this.edtHeight);
			this.grpDimensions.Controls.Add(this.edtWidth);
			this.grpDimensions.Controls.Add(this.lblParapetHeight);
			this.grpDimensions.Controls.Add(this.lblHeight);
			this.grpDimensions.Controls.Add(this.lblWidth);
			resources.ApplyResources(this.grpDimensions, "grpDimensions");
			this.grpDimensions.Name = "grpDimensions";
			// 
			// edtParapetHeight
			// 
			this.edtParapetHeight.BackColor = System.Drawing.Color.Transparent;
			this.edtParapetHeight.LabelWidth = 24;
			resources.ApplyResources(this.edtParapetHeight, "edtParapetHeight");
			this.edtParapetHeight.Name = "edtParapetHeight";
			// Placeholder start value; UpdateDialogData overwrites it from the dialog data before
			// the page is used.
			this.edtParapetHeight.Value = 1D;
			this.edtParapetHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// edtHeight
			// 
			this.edtHeight.BackColor = System.Drawing.Color.Transparent;
			this.edtHeight.LabelWidth = 24;
			resources.ApplyResources(this.edtHeight, "edtHeight");
			this.edtHeight.Name = "edtHeight";
			this.edtHeight.Value = 1D;
			this.edtHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// edtWidth
			// 
			this.edtWidth.BackColor = System.Drawing.Color.Transparent;
			this.edtWidth.LabelWidth = 24;
			resources.ApplyResources(this.edtWidth, "edtWidth");
			this.edtWidth.Name = "edtWidth";
			this.edtWidth.Value = 1D;
			this.edtWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// lblParapetHeight
			// 
			resources.ApplyResources(this.lblParapetHeight, "lblParapetHeight");
			this.lblParapetHeight.Name = "lblParapetHeight";
			// 
			// lblHeight
			// 
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// lblWidth
			// 
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// grpElement
			// 
			this.grpElement.Controls.Add(this.numElementHeight);
			this.grpElement.Controls.Add(this.numElementWidth);
			this.grpElement.Controls.Add(this.lblElementHeight);
			this.grpElement.Controls.Add(this.lblElementWidth);
			this.grpElement.Controls.Add(this.catalogFileSelector);
			resources.ApplyResources(this.grpElement, "grpElement");
			this.grpElement.Name = "grpElement";
			// 
			// numElementHeight
			// 
			this.numElementHeight.BackColor = System.Drawing.Color.Transparent;
			this.numElementHeight.LabelWidth = 24;
			resources.ApplyResources(this.numElementHeight, "numElementHeight");
			// Element editors set a lower bound of 0.01, while the opening editors above set none
			// here.
			this.numElementHeight.MinValue = 0.01D;
			this.numElementHeight.Name = "numElementHeight";
			this.numElementHeight.Value = 1D;
			this.numElementHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// numElementWidth
			// 
			this.numElementWidth.BackColor = System.Drawing.Color.Transparent;
			this.numElementWidth.LabelWidth = 24;
			resources.ApplyResources(this.numElementWidth, "numElementWidth");
			this.numElementWidth.MinValue = 0.01D;
			this.numElementWidth.Name = "numElementWidth";
			this.numElementWidth.Value = 1D;
			this.numElementWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// lblElementHeight
			// 
			resources.ApplyResources(this.lblElementHeight, "lblElementHeight");
			this.lblElementHeight.Name = "lblElementHeight";
			// 
			// lblElementWidth
			// 
			resources.ApplyResources(this.lblElementWidth, "lblElementWidth");
			this.lblElementWidth.Name = "lblElementWidth";
			// 
			// catalogFileSelector
			// 
			this.catalogFileSelector.Category = Torvolio.CyGUI.Controls.CatalogCategoryType.CassettePartConstruction;
			resources.ApplyResources(this.catalogFileSelector, "catalogFileSelector");
			this.catalogFileSelector.Name = "catalogFileSelector";
			this.catalogFileSelector.SplitButton = false;
			// The handler loads the construction and either takes its size when UseObjectSize is
			// set or pushes the current width and height onto it. It returns early while
			// updatingDialogData is true.
			this.catalogFileSelector.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.OnConstructionFileChanged);
			// 
			// grpDetails
			// 
			this.grpDetails.Controls.Add(this.constructionControl);
			resources.ApplyResources(this.grpDetails, "grpDetails");
			this.grpDetails.Name = "grpDetails";
			this.grpDetails.TabStop = false;
			// 
			// constructionControl
			// 
			resources.ApplyResources(this.constructionControl, "constructionControl");
			this.constructionControl.Name = "constructionControl";
			// OnConstructionChanged checks flags in order: rebuild or material count raise a page
			// change, then material, then texture; anything else counts as a non-visual change.
			this.constructionControl.ConstructionChanged += new ConstructionChangedEventHandler(this.OnConstructionChanged);
			// 
			// WindowConstructionPropertiesPage
			// 
			this.Controls.Add(this.grpDetails);
			this.Controls.Add(this.grpElement);
			this.Controls.Add(this.grpDimensions);
			this.Name = "WindowConstructionPropertiesPage";
			// The "$this" entries give page size and text; the pre-initializing constructor reads
			// the same "$this.Size" and "$this.Text" entries without building any controls.
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).EndInit();
			// Layout is resumed without an immediate pass, then PerformLayout lays out the group
			// once with its final children.
			this.grpDimensions.ResumeLayout(false);
			this.grpDimensions.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtParapetHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.edtHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.edtWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpElement)).EndInit();
			this.grpElement.ResumeLayout(false);
			this.grpElement.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numElementHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numElementWidth)).EndInit();
			this.grpDetails.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			// Resumed last, after all child groups, so the page lays out only once its children
			// are complete.
			this.ResumeLayout(false);
		}
	}
}
