/*
 * Edits a boolean-operation CSG node through a page with a name box, an operation list and a
 * transform selector. With preInitialize the page keeps only a size and title read from resources,
 * and PostInitialize makes the controls later; otherwise they are made at once. OnInitDialogPage
 * checks the page data and node before handing on to CsgNodeDialogPage. UpdateDialogData copies
 * node values into the controls or back, and the TreeNode setter picks the tree image from the
 * node's operation.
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
	/// Dialog page for the properties of a boolean operation node
	/// </summary>
	public class BooleanOperationPropertiesPage : CsgNodeDialogPage
	{
		private System.Windows.Forms.TextBox					textName;
		private System.Windows.Forms.Label						lblName;
		private System.Windows.Forms.GroupBox					grpCommon;
		private Torvolio.CyGUI.Controls.TransformSelector			transformSelector;
		private System.Windows.Forms.Label						lblBounds;
		private Torvolio.CyGUI.Controls.BoundsSelector				boundsSelector;
		private System.Windows.Forms.Label						lblOperation;
		private System.Windows.Forms.ComboBox					cboOperation;
		private System.Windows.Forms.Label						lblTransformation;

		/// <summary>
		/// Construction
		/// </summary>
		public BooleanOperationPropertiesPage() : this(false)
		{ }


		/// <summary>
		/// Construction
		/// </summary>
		public BooleanOperationPropertiesPage(bool preInitialize)
		{
			// required for Windows.Forms Class Composition Designer support
			if (preInitialize)
			{
				// Only the page size and title come from the resource file here, so the page has
				// them before any control exists; PostInitialize makes the controls afterwards.
				preInitialized = true;
				System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BooleanOperationPropertiesPage));
				this.preInitSize = (System.Drawing.Size)(resources.GetObject("$this.Size"));
				this.preInitText = resources.GetString("$this.Text");
			}
			else
				InitializeComponent();
		}


		public override void PostInitialize()
		{
			base.PostInitialize ();
			// Makes the controls that the preInitialize constructor skipped, after the base step
			// has run.
			InitializeComponent();
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// A wrong Data object or a missing node stops the page with an exception before the
			// base initialization runs.
			solidProps = Data as SolidProperties;
			if (solidProps == null)
				throw new BaseInvalidOperationException("This page is intended for 'SolidConstructionProperties' only!");
			if (treeNode == null)
				throw new BaseInvalidOperationException("This page needs a tree-node-reference!");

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

			// A null solidProps or a node of another type gives InvalidData and leaves both the
			// controls and the node untouched.
			CsgNodeOperation csgNodeO = treeNode as CsgNodeOperation;
			if ((solidProps == null) || (csgNodeO == null))
				return UpdateDialogDataResult.InvalidData;

			// The flag makes the change handlers here and in CsgNodeDialogPage return at once
			// while controls are written, so filling a control does not start another update;
			// finally clears it even when an assignment throws.
			updatingDialogData = true;
			try
			{
				// dialog controls need to be updated ?
				//-------------------------------------
				if (updateDialogData == false)
				{
					textName.Text							= csgNodeO.Name;
					// The combo index and the BooleanOperation value are cast into each other, so
					// the four combo items must stay in the enum's order: item 2 becomes
					// (BooleanOperation)2 when read back.
					cboOperation.SelectedIndex				= (int) csgNodeO.Operation;
					transformSelector.TransformationMatrix	= csgNodeO.Transformation;

					return UpdateDialogDataResult.DataBaseChanged;
				}

				// database needs to be updated?
				//-------------------------------
				csgNodeO.Name											= textName.Text;
				// The page's entry in the page tree shows the same name as the node.
				PageNode.Text											= textName.Text;
				csgNodeO.Operation										= (BooleanOperation) cboOperation.SelectedIndex;

				// If the node's Name setter stored something other than the typed text, the stored
				// name goes back to the text box and the page entry so all three agree.
				if (!string.Equals(csgNodeO.Name, textName.Text))
				{
					textName.Text				= csgNodeO.Name;
					PageNode.Text				= csgNodeO.Name;
				}

				// The selector's values go into the node's existing Transformation object; the
				// property is not pointed at the selector's matrix.
				csgNodeO.Transformation.CopyValuesFrom(transformSelector.TransformationMatrix);
			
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
				// The base setter stores the node and takes its name as the page title before the
				// type is checked here.
				base.TreeNode = value;
				CsgNodeOperation node = treeNode as CsgNodeOperation;
				if (node == null)
					throw new BaseInvalidOperationException("This page needs a node of type 'CsgNodeOperation'!");

				// An operation outside these four cases leaves TreeImage as it was.
				switch (node.Operation)
				{
					case BooleanOperation.Clear :
						TreeImage = ResourceHelper.GetBitmap("imgEditObjectsMerge");
						break;

					case BooleanOperation.Union :
						TreeImage = ResourceHelper.GetBitmap("imgEditObjectsUnion");
						break;

					case BooleanOperation.Intersection :
						TreeImage = ResourceHelper.GetBitmap("imgEditObjectsIntersection");
						break;

					case BooleanOperation.Difference :
						TreeImage = ResourceHelper.GetBitmap("imgEditObjectsDifference");
						break;
				}

				// no bitmap to use
				ListImage = null;
			}
		}

		/// <summary>
		/// Lets CsgNodeDialogPage.OnDialogPageChanged show the node's solid bounds in this
		/// selector; the base returns null, which skips that step.
		/// </summary>
		protected override BoundsSelector BoundsSelector
		{
			get
			{
				return boundsSelector;
			}
		}

		/// <summary>
		/// Gives CsgNodeDialogPage the selector whose transformation its bounds handler rewrites;
		/// with null that handler returns at once.
		/// </summary>
		protected override TransformSelector TransformSelector
		{
			get
			{
				return transformSelector;
			}
		}

		/// <summary>
		/// Any bounds have changed.
		/// </summary>
		private void OnBoundsChanged(object sender, System.EventArgs e)
		{
			if ((treeNode == null) || (treeNode.SolidInfo == null) || (treeNode.SolidInfo.Bounds == null))
				return;

			double xScale		= boundsSelector.Boundaries.BoxWidth	/ treeNode.SolidInfo.Bounds.BoxWidth;
			double yScale		= boundsSelector.Boundaries.BoxDepth	/ treeNode.SolidInfo.Bounds.BoxDepth;
			double zScale		= boundsSelector.Boundaries.BoxHeight	/ treeNode.SolidInfo.Bounds.BoxHeight;

			Vector3 vCenter		= treeNode.SolidInfo.Bounds.SphereCenter;
			Vector3 vCenterArr	= boundsSelector.Boundaries.SphereCenter;

			if (vCenter.NearEqual(vCenterArr) && Util.NearEqual(xScale, 1.0) && Util.NearEqual(yScale, 1.0) && Util.NearEqual(zScale, 1.0))
				return;

			// scale in new dimensions
			transformSelector.Transformation.Move(-treeNode.SolidInfo.Bounds.SphereCenter);
			transformSelector.Transformation.Scale(xScale, yScale, zScale);
			transformSelector.Transformation.Move(treeNode.SolidInfo.Bounds.SphereCenter);
			// correct position
			transformSelector.Transformation.Move(boundsSelector.Boundaries.SphereCenter - treeNode.SolidInfo.Bounds.SphereCenter);
			transformSelector.InvokeTransformationChange();
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BooleanOperationPropertiesPage));
			this.textName = new System.Windows.Forms.TextBox();
			this.lblName = new System.Windows.Forms.Label();
			this.grpCommon = new System.Windows.Forms.GroupBox();
			this.lblOperation = new System.Windows.Forms.Label();
			this.cboOperation = new System.Windows.Forms.ComboBox();
			this.lblBounds = new System.Windows.Forms.Label();
			this.boundsSelector = new Torvolio.CyGUI.Controls.BoundsSelector();
			this.transformSelector = new Torvolio.CyGUI.Controls.TransformSelector();
			this.lblTransformation = new System.Windows.Forms.Label();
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
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.lblOperation);
			this.grpCommon.Controls.Add(this.cboOperation);
			this.grpCommon.Controls.Add(this.lblBounds);
			this.grpCommon.Controls.Add(this.boundsSelector);
			this.grpCommon.Controls.Add(this.transformSelector);
			this.grpCommon.Controls.Add(this.lblTransformation);
			this.grpCommon.Controls.Add(this.textName);
			this.grpCommon.Controls.Add(this.lblName);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name = "grpCommon";
			this.grpCommon.TabStop = false;
			// 
			// lblOperation
			// 
			resources.ApplyResources(this.lblOperation, "lblOperation");
			this.lblOperation.Name = "lblOperation";
			// 
			// cboOperation
			// 
			this.cboOperation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboOperation.Items.AddRange(new object[] {
															  resources.GetString("cboOperation.Items"),
															  resources.GetString("cboOperation.Items1"),
															  resources.GetString("cboOperation.Items2"),
															  resources.GetString("cboOperation.Items3")});
			resources.ApplyResources(this.cboOperation, "cboOperation");
			this.cboOperation.Name = "cboOperation";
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
			// transformSelector
			// 
			resources.ApplyResources(this.transformSelector, "transformSelector");
			this.transformSelector.Name = "transformSelector";
			this.transformSelector.SplitButton = false;
			this.transformSelector.UseVisualStyleBackColor = true;
			// 
			// lblTransformation
			// 
			resources.ApplyResources(this.lblTransformation, "lblTransformation");
			this.lblTransformation.Name = "lblTransformation";
			// 
			// BooleanOperationPropertiesPage
			// 
			this.Controls.Add(this.grpCommon);
			this.Name = "BooleanOperationPropertiesPage";
			resources.ApplyResources(this, "$this");
			this.grpCommon.ResumeLayout(false);
			this.grpCommon.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
