using System;
using System.Windows.Forms;

using Torvolio.CyMath;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

using Torvolio.CaltaRa.Elements.SolidConstruction;

using Torvolio.CySolid.Csg;

namespace Torvolio.PlugIns.SolidConstruction.Solids
{
	/// <summary>
	/// Base page for CSG node editors; subclasses supply the bounds and transform selectors and the
	/// page handles selection, bounds and material changes.
	/// </summary>
	public class CsgNodeDialogPage : CyUserDialogPage
	{
		protected SolidProperties	solidProps;
		protected CsgTreeNode		treeNode;

		/// <summary>
		/// Indicates that this DialogPage will be set as the active page.
		/// </summary>
		/// <remarks>
		/// This methode is called by the container '<see cref="CyDialogPageContainer" />', which contains this DialogPage.<br></br>
		/// Overrides must call methode '<see cref="CyDialogPageContainer.OnPageActivated" />' and must always call the base implementation at last!!
		/// </remarks>
		/// <param name="sender">Object, from which this method is called</param>
		/// <param name="psea">Event parameters</param>
		public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
		{
			if (solidProps != null)
			{
				solidProps.SelectedNode = treeNode;
				CyDialogChangeEventArgs changes					= new CyDialogChangeEventArgs(DialogChangeReason.NodeSelected, psea);
				(changes as CyDialogChangeEventArgs).Data		= treeNode;
				OnDialogPageChanged(this, changes);
			}

			// The base call comes last, as the documented contract requires, after the node is
			// marked selected.
			base.OnPageActivated (sender, psea);
		}


		/// <summary>
		/// Indicates that the dialog-page has changed.
		/// </summary>
		protected override void OnDialogPageChanged(object sender, System.EventArgs e)
		{
			base.OnDialogPageChanged(sender, e);

			// Skipped while data is being copied so bounds are not pushed back during an update.
			if ((updatingDialogData == true) || (solidProps == null) || (treeNode == null))
				return;

			BoundsSelector boundsSel	= BoundsSelector;
			if (boundsSel == null)
				return;

			// A preview object is created when the node has no solid info yet, so Bounds can then
			// be read from it.
			if (treeNode.SolidInfo == null)
				solidProps.CreatePreviewObject();

			// A node that gives no solid yet (a sweep without a profile) has no bounds to show, as
			// OnBoundsChanged has none to take.
			if (treeNode.SolidInfo == null)
				return;

			boundsSel.Boundaries		= treeNode.SolidInfo.Bounds;
		}


		public virtual CsgTreeNode TreeNode
		{
			get
			{
				return treeNode;
			}
			set
			{
				treeNode = value;
				if (treeNode != null)
					preInitText	= treeNode.Name;
			}
		}

		/// <summary>
		/// Null here makes the bounds sync in OnDialogPageChanged and OnBoundsChanged do nothing.
		/// </summary>
		protected virtual BoundsSelector BoundsSelector
		{
			get
			{
				return null;
			}
		}

		protected virtual TransformSelector TransformSelector
		{
			get
			{
				return null;
			}
		}


		/// <summary>
		/// Any bounds have changed.
		/// </summary>
		protected void OnBoundsChanged(object sender, System.EventArgs e)
		{
			if ( (solidProps == null) || (updatingDialogData == true) )
				return;

			BoundsSelector boundsSel		= sender as BoundsSelector;
			TransformSelector trafoSel		= TransformSelector;
			if ((boundsSel == null) || (trafoSel == null))
				return;

			if ((treeNode == null) || (treeNode.SolidInfo == null) || (treeNode.SolidInfo.Bounds == null))
				return;

			// Old bounds come from the node's solid info, new ones from the selector; matching min
			// and max corners mean no change.
			Vector3 boxMin					= treeNode.SolidInfo.Bounds.BoxMin;
			Vector3 boxMax					= treeNode.SolidInfo.Bounds.BoxMax;
			Vector3 boxMinArg				= boundsSel.Boundaries.BoxMin;
			Vector3 boxMaxArg				= boundsSel.Boundaries.BoxMax;

			if ((boxMin.NearEqual(boxMinArg) && boxMax.NearEqual(boxMaxArg)))
				return;

			Vector3 vec1					= new Vector3();
			Vector3 vec2					= new Vector3();
			Vector3 vec3					= new Vector3();
			Vector3 vec4					= new Vector3();
			// The current matrix is split into parts; vec1 is used as scale and vec3 as rotation,
			// and the translation is discarded.
			Matrix4.Decompose(trafoSel.Transformation.Matrix, vec1, vec2, vec3, vec4);

			// get first position
			double cx						= 0.5 * (boxMinArg.x + boxMaxArg.x);
			double cy						= 0.5 * (boxMinArg.y + boxMaxArg.y);
			double cz						= 0.5 * (boxMinArg.z + boxMaxArg.z);

			// scale in new dimensions
			double xScale					= boundsSel.Boundaries.BoxWidth	/ treeNode.SolidInfo.Bounds.BoxWidth;
			double yScale					= boundsSel.Boundaries.BoxDepth	/ treeNode.SolidInfo.Bounds.BoxDepth;
			double zScale					= boundsSel.Boundaries.BoxHeight / treeNode.SolidInfo.Bounds.BoxHeight;
			// The transformation is rebuilt as scale, then rotation, then move to the new box
			// center; the old translation is not kept.
			trafoSel.Transformation.Reset();
			trafoSel.Transformation.Scale(vec1.x * xScale, vec1.y * yScale, vec1.z * zScale);
			trafoSel.Transformation.Rotate(vec3);
			// correct position
			trafoSel.Transformation.Move(cx, cy, cz);
			trafoSel.InvokeTransformationChange();
		}

		
		/// <summary>
		/// Any material index has changed.
		/// </summary>
		protected void OnMaterialIndexChanged(object sender, System.EventArgs e)
		{
			if ( (solidProps == null) || (updatingDialogData == true) )
				return;

			// With exactly one material a change is reported as a material change; otherwise it is
			// reported as a visual parameter change.
			if (solidProps.Materials.Count == 1)
				base.OnMaterialChanged(sender, e);
			else
				base.OnVisualParamChanged(sender, e);
		}


		/// <summary>
		/// After the controls are filled, an edited size goes into the node as the numeric editors of the
		/// other property pages report it (OnVisualParamChanged), and a chosen material to OnMaterialIndexChanged.
		/// </summary>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			base.OnInitDialogPage(sender, e);
			JoinEditors(this);
		}

		private void JoinEditors(Control parent)
		{
			foreach (Control control in parent.Controls)
			{
				if (control is NumericEditor)
					((NumericEditor)control).ValueChanged += new EventHandler(OnVisualParamChanged);
				else if (control is MaterialComboBox)
					((MaterialComboBox)control).SelectedIndexChanged += new EventHandler(OnMaterialIndexChanged);
				else
					JoinEditors(control);
			}
		}

		/// <summary>
		/// Empty by default; pages with material combos override it to refill them.
		/// </summary>
		public virtual void UpdateMaterialCombos()
		{
		}
	}
}
