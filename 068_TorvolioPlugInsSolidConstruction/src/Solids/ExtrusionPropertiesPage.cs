/*
 * Edits an extrusion CSG node: its name, a body, top and bottom material, its transformation and
 * its height. A preInitialize construction keeps only the resource size and title, and
 * PostInitialize makes the controls later. OnInitDialogPage fills the three material lists before
 * the base call. UpdateDialogData moves values from the node to the controls or back, and the
 * updatingDialogData flag keeps the change handlers quiet while it writes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.PrilaZo;

using Torvolio.CyMath;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using Torvolio.CaltaRa.Elements.SolidConstruction;

using Torvolio.CySolid.Csg;

namespace Torvolio.PlugIns.SolidConstruction.Solids
{
	/// <summary>
	/// Dialog page for the properties of an extrusion node
	/// </summary>
	public class ExtrusionPropertiesPage : CsgNodeDialogPage
	{
		private System.Windows.Forms.TextBox						textName;
		private System.Windows.Forms.Label							lblName;
		private Torvolio.CyGUI.Controls.NumericEditor					numHeight;
		private System.Windows.Forms.Label							lblHeight;
		private System.Windows.Forms.GroupBox						grpParameters;
		private Torvolio.CyGUI.Controls.TransformSelector				transformSelector;
		private Torvolio.CyGUI.Controls.MaterialComboBox					cboMaterial;
		private System.Windows.Forms.Label							lblMaterial;
		private System.Windows.Forms.Label							lblTransformation;
		private System.Windows.Forms.Label							lblMaterialBottom;
		private System.Windows.Forms.Label							lblMaterialTop;
		private Torvolio.CyGUI.Controls.MaterialComboBox					cboMaterialBottom;
		private Torvolio.CyGUI.Controls.MaterialComboBox					cboMaterialTop;
		private System.Windows.Forms.Label							lblBounds;
		private Torvolio.CyGUI.Controls.BoundsSelector					boundsSelector;
		private System.Windows.Forms.GroupBox						grpCommon;

		/// <summary>
		/// Construction
		/// </summary>
		public ExtrusionPropertiesPage() : this(false)
		{ }


		/// <summary>
		/// Construction
		/// </summary>
		public ExtrusionPropertiesPage(bool preInitialize)
		{
			// required for Windows.Forms Class Composition Designer support
			if (preInitialize)
			{
				// No controls exist yet, so only the size and title are read; PostInitialize later
				// calls InitializeComponent.
				preInitialized = true;
				System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ExtrusionPropertiesPage));
				this.preInitSize = (System.Drawing.Size)(resources.GetObject("$this.Size"));
				this.preInitText = resources.GetString("$this.Text");
			}
			else
				InitializeComponent();
		}


		public override void PostInitialize()
		{
			base.PostInitialize ();

			InitializeComponent();
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// No node check happens here; UpdateMaterialCombos copes with a missing node by
			// selecting the first entry.
			solidProps = Data as SolidProperties;
			if (solidProps == null)
				throw new BaseInvalidOperationException("This page is intended for 'SolidConstructionProperties' only!");

			// The lists are filled with the guard flag set and before the base call wires the
			// combos to OnMaterialIndexChanged, so this first selection is not reported as a
			// material change.
			UpdateMaterialCombos();

			base.OnInitDialogPage (sender, e);
		}


		/// <summary>
		/// Updates the dialog-data or the data-base with the dialog-data.
		/// </summary>
		/// <returns>
		/// <para><see cref="UpdateDialogDataResult.NoChanges" /> - if nothing changed</para>
		/// <para><see cref="UpdateDialogDataResult.DataBaseChanged" /> - if the data base and the dialog-data are unchanged and have changed</para>
		/// <para><see cref="UpdateDialogDataResult.VisualParamChanged" /> - if the visual parameters has changed (such as the position-vector or the orientations, but not the parameter which will affect the model entity edges)</para>
		/// <para><see cref="UpdateDialogDataResult.ParameterChanged" /> - if the parameter which will affect the model entity edges were changed</para>
		/// <para><see cref="UpdateDialogDataResult.MaterialChanged" /> - if a matiral has changed</para>
		/// </returns>
		protected override UpdateDialogDataResult	UpdateDialogData(bool updateDialogData)
		{
			// at first it has to be checked, that the dialog data is not uptodate!
			//---------------------------------------------------------------------
			if (updatingDialogData)
				return UpdateDialogDataResult.NoChanges;

			// A missing solidProps or a node that is not an extrusion yields InvalidData with
			// nothing written.
			CsgNodeExtrusion csgNodeE = treeNode as CsgNodeExtrusion;
			if ((solidProps == null) || (csgNodeE == null))
				return UpdateDialogDataResult.InvalidData;

			// While set, the flag makes OnMaterialIndexChanged and the other change handlers
			// return at once; finally resets it even after an exception.
			updatingDialogData = true;
			try
			{
				// dialog controls need to be updated ?
				//-------------------------------------
				if (updateDialogData == false)
				{
					textName.Text							= csgNodeE.Name;
					// Each combo index is used directly as the node's material index, so the lists
					// must keep the order PopulateMaterialComboBox gives them: TopMatIndex 2
					// selects the third entry.
					cboMaterial.SelectedIndex				= csgNodeE.MaterialIndex;
					cboMaterialTop.SelectedIndex			= csgNodeE.TopMatIndex;
					cboMaterialBottom.SelectedIndex			= csgNodeE.BottomMatIndex;
					transformSelector.TransformationMatrix	= csgNodeE.Transformation;
					numHeight.Value							= csgNodeE.Height;

					return UpdateDialogDataResult.DataBaseChanged;
				}

				// database needs to be updated?
				//-------------------------------
				csgNodeE.Name											= textName.Text;
				// The page entry in the page tree takes the new name as well.
				PageNode.Text											= textName.Text;
				csgNodeE.MaterialIndex									= cboMaterial.SelectedIndex;
				csgNodeE.TopMatIndex									= cboMaterialTop.SelectedIndex;
				csgNodeE.BottomMatIndex									= cboMaterialBottom.SelectedIndex;
				// Values are copied into the node's existing Transformation object; the selector's
				// matrix is not handed to the node.
				csgNodeE.Transformation.CopyValuesFrom(transformSelector.TransformationMatrix);
				// Height comes straight from the editor, whose MinValue InitializeComponent sets
				// to 0.001.
				csgNodeE.Height											= numHeight.Value;
			
				return UpdateDialogDataResult.VisualParamChanged;
			}
			finally
			{
				updatingDialogData = false;
			}
		}

		public override CsgTreeNode TreeNode
		{
			get
			{
				return treeNode;
			}
			set
			{
				base.TreeNode = value;
				// The base setter has already stored the node and taken its name as the title by
				// the time a node of another type is rejected here.
				if (treeNode as CsgNodeExtrusion == null)
					throw new BaseInvalidOperationException("This page needs a node of type 'CsgNodeExtrusion'!");
			}
		}

		/// <summary>
		/// Hands CsgNodeDialogPage this page's bounds selector, so its OnDialogPageChanged can show
		/// the solid's bounds here.
		/// </summary>
		protected override BoundsSelector BoundsSelector
		{
			get
			{
				return boundsSelector;
			}
		}

		protected override TransformSelector TransformSelector
		{
			get
			{
				return transformSelector;
			}
		}


		/// <summary>
		/// Refills all three lists from solidProps and reselects the node's indices, so
		/// BottomMatIndex 1 picks the second entry; with no extrusion node each list falls back to
		/// index 0. The flag stops OnMaterialIndexChanged from treating the refill as a user
		/// choice.
		/// </summary>
		public override void UpdateMaterialCombos()
		{
			if (solidProps == null)
				return;

			updatingDialogData = true;
			try
			{
				CsgNodeExtrusion csgNodeE = treeNode as CsgNodeExtrusion;

				solidProps.PopulateMaterialComboBox(cboMaterial);
				if(csgNodeE != null)
					cboMaterial.SelectedIndex = csgNodeE.MaterialIndex;
				else
					cboMaterial.SelectedIndex = 0;

				solidProps.PopulateMaterialComboBox(cboMaterialTop);
				if(csgNodeE != null)
					cboMaterialTop.SelectedIndex = csgNodeE.TopMatIndex;
				else
					cboMaterialTop.SelectedIndex = 0;

				solidProps.PopulateMaterialComboBox(cboMaterialBottom);
				if(csgNodeE != null)
					cboMaterialBottom.SelectedIndex = csgNodeE.BottomMatIndex;
				else
					cboMaterialBottom.SelectedIndex = 0;
			}
			finally
			{
				updatingDialogData = false;
			}
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ExtrusionPropertiesPage));
			this.textName = new System.Windows.Forms.TextBox();
			this.lblName = new System.Windows.Forms.Label();
			this.numHeight = new NumericEditor();
			this.lblHeight = new System.Windows.Forms.Label();
			this.grpParameters = new System.Windows.Forms.GroupBox();
			this.grpCommon = new System.Windows.Forms.GroupBox();
			this.lblBounds = new System.Windows.Forms.Label();
			this.boundsSelector = new Torvolio.CyGUI.Controls.BoundsSelector();
			this.lblMaterialBottom = new System.Windows.Forms.Label();
			this.lblMaterialTop = new System.Windows.Forms.Label();
			this.cboMaterialBottom = new Torvolio.CyGUI.Controls.MaterialComboBox();
			this.cboMaterialTop = new Torvolio.CyGUI.Controls.MaterialComboBox();
			this.transformSelector = new Torvolio.CyGUI.Controls.TransformSelector();
			this.cboMaterial = new Torvolio.CyGUI.Controls.MaterialComboBox();
			this.lblMaterial = new System.Windows.Forms.Label();
			this.lblTransformation = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
			this.grpParameters.SuspendLayout();
			this.grpCommon.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// textName
			// 
			resources.ApplyResources(this.textName, "txtName");
			this.textName.Name = "txtName";
			// 
			// lblName
			// 
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// numHeight
			// 
			this.numHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numHeight, "numHeight");
			this.numHeight.MinValue = 0.001;
			this.numHeight.Name = "numHeight";
			this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// lblHeight
			// 
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// grpParameters
			// 
			this.grpParameters.Controls.Add(this.lblHeight);
			this.grpParameters.Controls.Add(this.numHeight);
			resources.ApplyResources(this.grpParameters, "grpParameters");
			this.grpParameters.Name = "grpParameters";
			this.grpParameters.TabStop = false;
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.lblBounds);
			this.grpCommon.Controls.Add(this.boundsSelector);
			this.grpCommon.Controls.Add(this.lblMaterialBottom);
			this.grpCommon.Controls.Add(this.lblMaterialTop);
			this.grpCommon.Controls.Add(this.cboMaterialBottom);
			this.grpCommon.Controls.Add(this.cboMaterialTop);
			this.grpCommon.Controls.Add(this.transformSelector);
			this.grpCommon.Controls.Add(this.cboMaterial);
			this.grpCommon.Controls.Add(this.lblMaterial);
			this.grpCommon.Controls.Add(this.lblTransformation);
			this.grpCommon.Controls.Add(this.textName);
			this.grpCommon.Controls.Add(this.lblName);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name = "grpCommon";
			this.grpCommon.TabStop = false;
			// 
			// lblBounds
			// 
			resources.ApplyResources(this.lblBounds, "lblBounds");
			this.lblBounds.Name = "lblBounds";
			// 
			// boundsSelector
			// 
			resources.ApplyResources(this.boundsSelector, "boundsSelector");
			this.boundsSelector.Name = "boundsSelector";
			this.boundsSelector.SplitButton = false;
			this.boundsSelector.UseVisualStyleBackColor = true;
			// 
			// lblMaterialBottom
			// 
			resources.ApplyResources(this.lblMaterialBottom, "lblMaterialBottom");
			this.lblMaterialBottom.Name = "lblMaterialBottom";
			// 
			// lblMaterialTop
			// 
			resources.ApplyResources(this.lblMaterialTop, "lblMaterialTop");
			this.lblMaterialTop.Name = "lblMaterialTop";
			// 
			// cboMaterialBottom
			// 
			this.cboMaterialBottom.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.cboMaterialBottom.DropDownHeight = 274;
			this.cboMaterialBottom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboMaterialBottom.DropDownWidth = 180;
			resources.ApplyResources(this.cboMaterialBottom, "cboMaterialBottom");
			this.cboMaterialBottom.Name = "cboMaterialBottom";
			// 
			// cboMaterialTop
			// 
			this.cboMaterialTop.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.cboMaterialTop.DropDownHeight = 274;
			this.cboMaterialTop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboMaterialTop.DropDownWidth = 180;
			resources.ApplyResources(this.cboMaterialTop, "cboMaterialTop");
			this.cboMaterialTop.Name = "cboMaterialTop";
			// 
			// transformSelector
			// 
			resources.ApplyResources(this.transformSelector, "transformSelector");
			this.transformSelector.Name = "transformSelector";
			this.transformSelector.SplitButton = false;
			this.transformSelector.UseVisualStyleBackColor = true;
			// 
			// cboMaterial
			// 
			this.cboMaterial.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
			this.cboMaterial.DropDownHeight = 274;
			this.cboMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboMaterial.DropDownWidth = 180;
			resources.ApplyResources(this.cboMaterial, "cboMaterial");
			this.cboMaterial.Name = "cboMaterial";
			// 
			// lblMaterial
			// 
			resources.ApplyResources(this.lblMaterial, "lblMaterial");
			this.lblMaterial.Name = "lblMaterial";
			// 
			// lblTransformation
			// 
			resources.ApplyResources(this.lblTransformation, "lblTransformation");
			this.lblTransformation.Name = "lblTransformation";
			// 
			// ExtrusionPropertiesPage
			// 
			this.Controls.Add(this.grpParameters);
			this.Controls.Add(this.grpCommon);
			this.Name = "ExtrusionPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
			this.grpParameters.ResumeLayout(false);
			this.grpParameters.PerformLayout();
			this.grpCommon.ResumeLayout(false);
			this.grpCommon.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
