/*
 * A dialog page that shows and edits one estate's properties. OnInitDialogPage reads the page's
 * Data as EstateProperties and fills the previews, up to two material selectors with their texture
 * transforms, and the read-only area and perimeter fields. UpdateDialogData then copies the name
 * and the segment length, either from the data into the controls or back from the controls into
 * the data. estateProps is set only during init, so UpdateDialogData reports Invalid until init
 * has found EstateProperties.
 */
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Infragistics.Win.Misc;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.Plugins.Terrain
{
	public partial class	EstatePropertiesPage : CyUserDialogPage
	{
		#region Fields (22) 

		/// <summary>
		/// Stays null when Data was not EstateProperties, which makes UpdateDialogData return
		/// Invalid.
		/// </summary>
		private EstateProperties	estateProps;
		private UltraGroupBox groupBoxDisplay;
		private Torvolio.CyCore.Graphics2D.FillPropertiesPreview fillPropertiesPreview;
		private Label labelFill;
		private Label labelLine;
		private LinePropertiesPreview linePropertiesPreview;
		private Label labelMaterialTop;
		private TextureTransformSelector textureTransformSelectorTop;
		private AECMaterialSelector materialSelectorTop;
		private IContainer components;
		private UltraGroupBox groupBoxGeneral;
		private TextBox textBoxName;
		private Label labelName;
		private Label labelArea;
		private NumericEditor numericEditorArea;
		private Label labelMaterialGround;
		private TextureTransformSelector textureTransformSelectorGround;
		private AECMaterialSelector materialSelectorGround;
		private Label labelPerimeter;
		private NumericEditor numericEditorPerimeter;
		private Label labelSegmentLength;
		private NumericEditor numericEditorSegmentLength;

		#endregion Fields 

		#region Constructors (1) 

		public EstatePropertiesPage()
		{
			InitializeComponent();
			InitializeAdditionalComponent();
		}

		#endregion Constructors 

		#region Methods (6) 

		// Protected Methods (4) 

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// The cast uses as, so a page given other data leaves estateProps null and skips all
			// control setup below.
			estateProps = Data as EstateProperties;
			if (estateProps != null)
			{
				linePropertiesPreview.LineProperties = estateProps.LineProps;
				fillPropertiesPreview.FillProperties = estateProps.FillProps;

				// Material index 0 goes to the top selector and index 1 to the ground selector. A
				// list with one entry fills only the top selector, and an empty list fills
				// neither.
				if (estateProps.Materials.Count > 0)
				{
					materialSelectorTop.InitializeSelection (estateProps.Materials, 0);
					textureTransformSelectorTop.TextureTransform = estateProps.TextureTransformTop;
				}

				if (estateProps.Materials.Count > 1)
				{
					materialSelectorGround.InitializeSelection (estateProps.Materials, 1);
					textureTransformSelectorGround.TextureTransform = estateProps.TextureTransformGround;
				}
				
				// Area and perimeter come from the element's geometry, not from the properties, so
				// they are set only when the parent is a BEstate; otherwise the editors keep
				// whatever they held.
				var estate = estateProps.Parent as BEstate;
				if (estate != null)
				{
					numericEditorArea.Value = estate.ElementPolygon.Area;
					numericEditorPerimeter.Value = estate.Contour.Length;
				}
				// Segment length matters only for spline estates; for any other estate its label
				// and editor are hidden and the editor is disabled.
				labelSegmentLength.Visible = estateProps.IsSpline;
				numericEditorSegmentLength.Visible = estateProps.IsSpline;
				numericEditorSegmentLength.Enabled = estateProps.IsSpline;
			}
			// The base handler runs last, after every control has been filled from the data.
			base.OnInitDialogPage (sender, e);
		}

		/// <summary>
		/// With false, the controls are filled from estateProps and the result is Default. With
		/// true, the name and segment length are written back and the result is SubObjectChanged.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// A nested call made while an update is in progress returns Unchanged and touches
			// neither the data nor the controls.
			if (updatingDialogData)
				return UpdateDialogDataResult.Unchanged;

			updatingDialogData = true;
			if (estateProps == null)
			{
				// The flag is cleared before this early return so that later updates are not all
				// reported as NoOperation.
				updatingDialogData = false;
				return UpdateDialogDataResult.Invalid;
			}

			UpdateDialogDataResult result;
			if (!updateDialogData)
			{
				#region Update controls from data
				textBoxName.Text	= estateProps.ObjectName;
				result			= UpdateDialogDataResult.Default;
				numericEditorSegmentLength.Value		= estateProps.SegmentLength;
				#endregion
			} 
			else
			{
				#region Update data from controls
				estateProps.ObjectName	= textBoxName.Text;
				// The segment length is written back for every estate, even when its editor is
				// hidden because the estate is not a spline.
				estateProps.SegmentLength = numericEditorSegmentLength.Value;
				result			= UpdateDialogDataResult.SubObjectChanged;
				#endregion
			}

			updatingDialogData = false;
			return result;
		}
		
		/// <summary>
		/// Changes in the line and fill previews are both passed on as non-visual parameter
		/// changes.
		/// </summary>
		private void	OnLinePropsChanged		(object sender, PropertiesPreviewEventArgs e)	{ OnNonVisualParamChanged (sender, e); }
		private void	OnFillPropsChanged		(object sender, PropertiesPreviewEventArgs e)	{ OnNonVisualParamChanged (sender, e);	}

		protected override void	OnDialogPageChanged	(object sender, EventArgs e)		
		{ 
			base.OnDialogPageChanged (sender, e); 
		}

		#endregion Methods 
	}
}
