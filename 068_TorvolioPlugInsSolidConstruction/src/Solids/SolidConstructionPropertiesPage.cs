/*
 * Edits a SolidConstructionProperties object taken from the page's Data: a preview of its line
 * properties, a show-material checkbox, and a material list where each material has its own
 * texture transform. OnInitDialogPage must run before any material handler, because it stores the
 * object in sp, which those handlers use without a null check. The new, delete and optimize
 * handlers change sp.Materials and sp.TexTransformList. These two lists are indexed by the same
 * combo index, so both must always change together. Each handler then calls UpdateMaterialCombo,
 * which refills the combo and also refreshes the material combos on the container's other pages.
 * The materialsChanging flag makes the selector's MaterialChanged handler ignore changes that the
 * code makes itself.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Resources;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.SolidConstruction;

namespace Torvolio.PlugIns.SolidConstruction.Solids
{
	/// <summary>
	/// Dialog page for the properties of a solid construction.
	/// </summary>
public class SolidConstructionPropertiesPage : CyUserDialogPage 
{ 
	// Ignore updates flag
	bool materialsChanging = false;

	// Material properties
	SolidConstructionProperties sp = null;

	#region Properties
	#endregion //Properties
    
	#region Dialog form controls
	private System.Windows.Forms.GroupBox grpView2D;
	private Label lblLineProperties;
	private AECMaterialSelector aecMaterialSelector;
	/// <summary>
	/// Shows and edits the texture transform that sits at the selected material's index in
	/// sp.TexTransformList.
	/// </summary>
	private Torvolio.CyCore.Graphics3D.TextureTransformSelector textureTransformSelector;
	private Button btnDelMaterial;
	private Button btnNewMaterial;
	private Label lblMaterial;
	private CheckBox chkShowMaterial; 
	private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvLineProperties;
	private GroupBox grpMaterials;
	/// <summary>
	/// Its SelectedIndex is used directly as an index into both sp.Materials and
	/// sp.TexTransformList.
	/// </summary>
	private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterial;
	private Label lblMaterialEdit;
	private Button btnOptimizeMaterials;
	#endregion

	#region Constructor, Init
	/// <summary>
	/// Instance of invisible page for initialisations (otherwise PostInitialize causes troubles on initialisation)
	/// </summary>
	private const int pageInstance = 1;

	/// <summary>
	/// Default constructor
	/// Note: This constructor must be without parameters for automatic instantiation!
	/// </summary>
	public SolidConstructionPropertiesPage() : this(false) 
	{
	}


	/// <summary>
	/// Constructor
	/// </summary>
	/// <param name="preInitialize">True if the dialog page is used for initialisation, otherwise false</param>
	public SolidConstructionPropertiesPage(bool preInitialize)
	{
		// When preInitialize is true, no controls are built; only the size and caption are read,
		// and PostInitialize must create the controls before the page is used.
		if(preInitialize)
		{
			// PreInitialize dialog page
			this.preInitialized = true;

			// These "$this" keys are the same resource entries that InitializeFormControls applies
			// to the page.
			ResourceManager resources = new ResourceManager(typeof(SolidConstructionPropertiesPage));
			preInitSize = (Size)resources.GetObject("$this.Size");
			preInitText = resources.GetString("$this.Text");

			// Returning here leaves every control field null until PostInitialize calls
			// InitializeComponent.
			return;
		}

		// Init dialog page
		InitializeComponent();
	}

	/// <summary>
	/// Post initialize this dialog page.
	/// </summary>
	public override void PostInitialize()
	{
		base.PostInitialize();

		// Builds the controls for a page that was constructed in pre-initialize mode.
		InitializeComponent();
	}

	/// <summary>
	/// Perform dialog page initializations
	/// </summary>
	/// <param name="sender">The control that requests initializations</param>
	/// <param name="e">Doesn't contain any event data</param>
	protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
	{
		// Caching the object in the field is what lets the material event handlers later use sp
		// without checking it for null.
		sp = Data as SolidConstructionProperties;

		if (sp == null)
			throw new BaseInvalidOperationException("This page is intended for 'SolidConstructionProperties' only!");

		// Initialize line properties
		prvLineProperties.LineProperties = sp.LineProps;

		// Initialize material combo box
		UpdateMaterialCombo();

		// The base call runs only after the preview and the combo have been filled from sp.
		base.OnInitDialogPage(sender, e);
	}
    
	/// <summary>
	/// Perform actions after the page is activated on its container.
	/// </summary>
	/// <param name="sender">The container of the page.</param>
	/// <param name="psea">Event data that contains the reason to activate the page.</param>
	public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
	{
		base.OnPageActivated(sender, psea);

		if (sp != null)
		{
			// Activating this page clears any node selection and reports it as a NodeSelected
			// change, so listeners see that no node is selected.
			sp.SelectedNode = null;
			OnDialogPageChanged(this, new CyDialogChangeEventArgs(DialogChangeReason.NodeSelected, psea));
		}
	}
	#endregion //Constructor, Init

	#region Update Dialog Panel Data
	/// <summary>
	/// Update dialog panel controls
	/// </summary>
	/// <param name="updateDialogData">If true, the UpdateDialogData is set to the controls, 
	/// else the controls are updated</param>
	protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
	{
		// Setting chkShowMaterial.Checked raises CheckedChanged, so any nested call made during an
		// update returns InvalidArgument without touching the data.
		if (updatingDialogData)
			return UpdateDialogDataResult.InvalidArgument;

		// This local sp hides the field and re-reads Data on every call.
		SolidConstructionProperties sp = Data as SolidConstructionProperties;

		if (sp == null)
			return UpdateDialogDataResult.InvalidParameter;

		updatingDialogData = true;

		try
		{
			// True copies the controls into the data and asks for a structure update; false loads
			// the controls from the data.
			if (updateDialogData)
			{
				sp.ShowMaterial = (bool)chkShowMaterial.Checked;
			
				return UpdateDialogDataResult.UpdateStructures;
			}
			else
			{
				chkShowMaterial.Checked = sp.ShowMaterial;
			
				return UpdateDialogDataResult.ok;
			}
		}
		finally
		{
			// The finally block clears the flag even if a cast or an assignment throws, so later
			// updates are not blocked.
			updatingDialogData = false;
		}
	}
	#endregion //UpdateDialogData

	#region Dialog Controls Managment
	#region Material
	/// <summary>
	/// Select a material.
	/// </summary>
	private void cbolMaterial_SelectedIndexChanged(object sender, System.EventArgs e)
	{
		// The flag makes the MaterialChanged events raised by InitializeSelection below be
		// ignored, so they do not trigger another combo refresh.
		materialsChanging = true;

		try
		{
			int matIdx = cboMaterial.SelectedIndex;
			aecMaterialSelector.InitializeSelection(sp.Materials, matIdx);
			// Uses the same index as the material, which relies on TexTransformList staying
			// aligned with Materials.
			textureTransformSelector.TextureTransform = sp.TexTransformList[matIdx];

			// Dependent on number of materials, enable delete
			btnDelMaterial.Enabled = sp.Materials.Count > 1;
			// Like delete, optimize is offered only when there are at least two materials.
			btnOptimizeMaterials.Enabled = sp.Materials.Count > 1;
		}
		finally
		{
			materialsChanging = false;
		}
	}

	/// <summary>
	/// Create a new material based on the currently selected one.
	/// </summary>
	private void btnNewMaterial_Click(object sender, System.EventArgs e)
	{
		int matIdx = cboMaterial.SelectedIndex;

		// With nothing selected there is no source to copy from, so the click does nothing.
		if (matIdx < 0)
			return;

		IAECMaterial material = (IAECMaterial)sp.Materials[matIdx].Clone();
		// For example, with button text "New" and two existing names that start with "New", the
		// copy is named "New #3".
		material.Name = CreateNewMaterialName(btnNewMaterial.Text);
		// The copy gets its own visual material and a reset visual index, so it does not share the
		// source material's.
		material.CloneVisuMaterial();
		material.ResetVisuMaterialIndex();

		int newIdx = sp.Materials.Add(material);
		// Appending the cloned transform keeps newIdx valid in both lists.
		sp.TexTransformList.Add((Torvolio.CyMath.Transform3D)sp.TexTransformList[matIdx].Clone());

		// Update combo box
		UpdateMaterialCombo();

		// Selecting the copy raises SelectedIndexChanged, which loads it into the material
		// selector and the transform selector.
		cboMaterial.SelectedIndex = newIdx;

		OnNonVisualParamChanged(sender, e);
	}

	/// <summary>
	/// Delete selected material.
	/// </summary>
	private void btnDelMaterial_Click(object sender, System.EventArgs e)
	{
		// Don't delete if it is the only one
		if (sp.Materials.Count <= 1)
			return;

		int matIdx = cboMaterial.SelectedIndex;

		if (matIdx < 0)
			return;

		// Delete material from project
		sp.Materials[matIdx].DisposeVisuMaterial();
		// Removing at the same index from both lists keeps them aligned.
		sp.Materials.RemoveAt(matIdx);
		sp.TexTransformList.RemoveAt(matIdx);
		// The solid tree's root gets the removed index and the remaining count so that it can
		// adjust the material indices stored in the tree.
		sp.SolidTree.Root.FixMaterialIndices(matIdx, sp.Materials.Count);

		// Update combo box
		UpdateMaterialCombo();

		// After a deletion, the selection always returns to the first material.
		cboMaterial.SelectedIndex = 0;

		OnVisualParamChanged(sender, e);
	}

	private void btnOptimizeMaterials_Click(object sender, EventArgs e)
	{
		// Optimizing may shrink the list; UpdateMaterialCombo then clamps the old selection into
		// the new range.
		sp.OptimizeMaterials();
		UpdateMaterialCombo();
		OnVisualParamChanged(sender, e);
	}
	
	/// <summary>
	/// The material has changed, apply.
	/// </summary>
	private void OnAecMaterialSelector_MaterialChanged(object sender, System.EventArgs e)
	{
		// Skips events caused by the code's own selection changes, so that they are not reported
		// as user edits.
		if (materialsChanging)
			return;

		// Update combo box
		UpdateMaterialCombo();

		OnMaterialChanged(sender, e);
	}
	#endregion //Material
	#endregion// Dialog Controls Managment

	#region Dialog Controls Initialisation
	/// <summary>
	/// Initialize dialog page and its components.
	/// </summary>
	private void InitializeComponent()
	{
		InitializeFormControls();

		// Set initial properties...
		initiallyFocusedControl = cboMaterial;
	
		prvLineProperties.PropertiesChanged            += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(OnNonVisualParamChanged);
		chkShowMaterial.CheckedChanged                 += new System.EventHandler(OnNonVisualParamChanged); 
		textureTransformSelector.TextureTransformed    += new System.EventHandler(OnTextureTransformed);
	}

	/// <summary>
	/// Update material combo
	/// </summary>
	private void UpdateMaterialCombo()
	{
		// The previous value is restored instead of false, so a caller that had already set the
		// flag keeps it set.
		bool oldChanging = materialsChanging;
		materialsChanging = true;

		try
		{
			int matIdx = cboMaterial.SelectedIndex;

			sp.PopulateMaterialComboBox(cboMaterial);

			// Clamping example: an old index of 4 with 3 items becomes 2, and -1 becomes 0; an
			// empty combo ends up at -1.
			if (matIdx < 0)
				matIdx = 0;

			if (matIdx >= cboMaterial.Items.Count)
				matIdx = cboMaterial.Items.Count-1;

			// The SelectedIndexChanged handler does not check materialsChanging, so if this
			// assignment changes the index it still reloads the selectors.
			cboMaterial.SelectedIndex = matIdx;

			// The other pages may show material combos for the same material list, so each one
			// except this page is refreshed.
			foreach (CyPageNode pageNode in PageNode.DialogPageContainer.PageNodes)
			{
				if (PageNode != pageNode)
					CheckAndUpdatePageMaterials(pageNode.DialogPage);
			}
		}
		finally
		{
			materialsChanging = oldChanging;
		}
	}

	/// <summary>
	/// The count includes every name that merely starts with baseName, including names that do not
	/// follow the "#n" pattern; if sp is null, baseName is returned unchanged.
	/// </summary>
	private string CreateNewMaterialName(string baseName)
	{
		if (sp == null)
			return baseName;

		int numThisName = 0;
		foreach (IAECMaterial material in sp.Materials)
		{
			if (material.Name.StartsWith(baseName))
				++numThisName;
		}

		return String.Format("{0} #{1}", baseName, numThisName+1);
	}
	
	/// <summary>
	/// Walks the page tree depth-first and refreshes the combos of every CsgNodeDialogPage found in
	/// it.
	/// </summary>
	private static void CheckAndUpdatePageMaterials(CyDialogPage page)
	{
		if (page == null)
			return;

		// Everything that has a material combo box gets updated here.
		// This is necessary if the dialog page is still opened and has a different SolidConstructionProperties as
		// its parent...
		CsgNodeDialogPage csgNodeDialogPage = page as CsgNodeDialogPage;
		if (csgNodeDialogPage != null)
			csgNodeDialogPage.UpdateMaterialCombos();

		foreach (object subDialogPage in page.PageNodes)
			CheckAndUpdatePageMaterials(((CyPageNode)subDialogPage).DialogPage);
	}
	
	/// <summary>
	/// Creates the controls and lays them out from resources. The combo, selector and button
	/// handlers are attached here, while the preview, checkbox and transform handlers are attached
	/// in InitializeComponent.
	/// </summary>
	void InitializeFormControls()
	{
		ComponentResourceManager resources = new ComponentResourceManager(typeof(SolidConstructionPropertiesPage));
		this.grpView2D = new System.Windows.Forms.GroupBox();
		this.chkShowMaterial = new System.Windows.Forms.CheckBox();
		this.prvLineProperties = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
		this.lblLineProperties = new System.Windows.Forms.Label();
		this.grpMaterials = new System.Windows.Forms.GroupBox();
		this.lblMaterialEdit = new System.Windows.Forms.Label();
		this.btnOptimizeMaterials = new System.Windows.Forms.Button();
		this.cboMaterial = new Torvolio.CyGUI.Controls.MaterialComboBox();
		this.textureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
		this.aecMaterialSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
		this.btnDelMaterial = new System.Windows.Forms.Button();
		this.btnNewMaterial = new System.Windows.Forms.Button();
		this.lblMaterial = new System.Windows.Forms.Label();
		this.grpView2D.SuspendLayout();
		this.grpMaterials.SuspendLayout();
		((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
		this.SuspendLayout();
		// 
		// grpView2D
		// 
		this.grpView2D.Controls.Add(this.chkShowMaterial);
		this.grpView2D.Controls.Add(this.prvLineProperties);
		this.grpView2D.Controls.Add(this.lblLineProperties);
		resources.ApplyResources(this.grpView2D, "grpView2D");
		this.grpView2D.Name = "grpView2D";
		this.grpView2D.TabStop = false;
		// 
		// chkShowMaterial
		// 
		resources.ApplyResources(this.chkShowMaterial, "chkShowMaterial");
		this.chkShowMaterial.Name = "chkShowMaterial";
		this.chkShowMaterial.UseVisualStyleBackColor = true;
		// 
		// prvLineProperties
		// 
		this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
		resources.ApplyResources(this.prvLineProperties, "prvLineProperties");
		this.prvLineProperties.Name = "prvLineProperties";
		// 
		// lblLineProperties
		// 
		resources.ApplyResources(this.lblLineProperties, "lblLineProperties");
		this.lblLineProperties.Name = "lblLineProperties";
		// 
		// grpMaterials
		// 
		this.grpMaterials.Controls.Add(this.lblMaterialEdit);
		this.grpMaterials.Controls.Add(this.btnOptimizeMaterials);
		this.grpMaterials.Controls.Add(this.cboMaterial);
		this.grpMaterials.Controls.Add(this.textureTransformSelector);
		this.grpMaterials.Controls.Add(this.aecMaterialSelector);
		this.grpMaterials.Controls.Add(this.btnDelMaterial);
		this.grpMaterials.Controls.Add(this.btnNewMaterial);
		this.grpMaterials.Controls.Add(this.lblMaterial);
		resources.ApplyResources(this.grpMaterials, "grpMaterials");
		this.grpMaterials.Name = "grpMaterials";
		this.grpMaterials.TabStop = false;
		// 
		// lblMaterialEdit
		// 
		resources.ApplyResources(this.lblMaterialEdit, "lblMaterialEdit");
		this.lblMaterialEdit.Name = "lblMaterialEdit";
		// 
		// btnOptimizeMaterials
		// 
		resources.ApplyResources(this.btnOptimizeMaterials, "btnOptimizeMaterials");
		this.btnOptimizeMaterials.Name = "btnOptimizeMaterials";
		this.btnOptimizeMaterials.UseVisualStyleBackColor = true;
		this.btnOptimizeMaterials.Click += new System.EventHandler(this.btnOptimizeMaterials_Click);
		// 
		// cboMaterial
		// 
		this.cboMaterial.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
		this.cboMaterial.DropDownHeight = 274;
		this.cboMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
		this.cboMaterial.DropDownWidth = 180;
		resources.ApplyResources(this.cboMaterial, "cboMaterial");
		this.cboMaterial.Name = "cboMaterial";
		this.cboMaterial.SelectedIndexChanged += new System.EventHandler(this.cbolMaterial_SelectedIndexChanged);
		// 
		// textureTransformSelector
		// 
		resources.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
		this.textureTransformSelector.Name = "textureTransformSelector";
		// Stays empty until a material is selected and its transform is loaded.
		this.textureTransformSelector.TextureTransform = null;
		// 
		// aecMaterialSelector
		// 
		resources.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
		this.aecMaterialSelector.Name = "aecMaterialSelector";
		this.aecMaterialSelector.MaterialChanged += new System.EventHandler(this.OnAecMaterialSelector_MaterialChanged);
		// 
		// btnDelMaterial
		// 
		resources.ApplyResources(this.btnDelMaterial, "btnDelMaterial");
		this.btnDelMaterial.Name = "btnDelMaterial";
		this.btnDelMaterial.UseVisualStyleBackColor = true;
		this.btnDelMaterial.Click += new System.EventHandler(this.btnDelMaterial_Click);
		// 
		// btnNewMaterial
		// 
		resources.ApplyResources(this.btnNewMaterial, "btnNewMaterial");
		this.btnNewMaterial.Name = "btnNewMaterial";
		this.btnNewMaterial.UseVisualStyleBackColor = true;
		this.btnNewMaterial.Click += new System.EventHandler(this.btnNewMaterial_Click);
		// 
		// lblMaterial
		// 
		resources.ApplyResources(this.lblMaterial, "lblMaterial");
		this.lblMaterial.Name = "lblMaterial";
		// 
		// SolidConstructionPropertiesPage
		// 
		this.Controls.Add(this.grpMaterials);
		this.Controls.Add(this.grpView2D);
		this.Name = "SolidConstructionPropertiesPage";
		// Applies the same "$this" resources that the pre-initialize constructor reads.
		resources.ApplyResources(this, "$this");
		this.grpView2D.ResumeLayout(false);
		this.grpView2D.PerformLayout();
		this.grpMaterials.ResumeLayout(false);
		this.grpMaterials.PerformLayout();
		((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this)).EndInit();
		this.ResumeLayout(false);
	}
	#endregion //Dialog Controls Initialisation
}
}
