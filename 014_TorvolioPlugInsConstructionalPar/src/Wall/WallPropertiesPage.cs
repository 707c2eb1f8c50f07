/*
 * Shows and edits a wall's properties on a dialog page: its type, length, width, height, bearing
 * depth, position text and reveal lines, and for each wall face its material, texture transform,
 * paneling thickness and line style. OnInitDialogPage fills the lists and captures the starting
 * thickness, the story height, the inner-wall flag and the layout properties found among the
 * dialog data objects. UpdateDialogData then copies values between the controls and a
 * BaseWallProperties, in the direction it is asked for. The updatingDialogData flag is raised
 * during both steps, so UpdateDialogData and the face-list handler return at once on the change
 * events those fills trigger. For inner walls, a face's list position and its material index
 * (selMat) can differ by one, and the paneling and face-line lists are indexed from material 2.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyMath;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CaltaRa.Materials;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
	public partial class WallPropertiesPage : CyUserDialogPage
	{
		/// <summary>
		/// Positions in cboAdjustment are cast to and from these values, so the combo items must
		/// stay in Left, Center, Right order; Center always produces a zero center-line adjustment.
		/// </summary>
		public enum ReferenceSide
		{
			Left   = 0,
			Center = 1,
			Right  = 2
		}

		private System.Windows.Forms.GroupBox grpCommon;
		private System.Windows.Forms.Label lblWallType;
		private System.Windows.Forms.ComboBox cboWallType;
		private System.Windows.Forms.GroupBox grpDimensions;
		private NumericEditor edtWidth;
		private System.Windows.Forms.Label lblWidth;
		private System.Windows.Forms.Label lblLength;
		private NumericEditor edtLength;
		private System.Windows.Forms.Label lblHeight;
		private NumericEditor edtHeight;
		private System.Windows.Forms.Label lblAdjustment;
		private System.Windows.Forms.ComboBox cboAdjustment;
		private System.Windows.Forms.RadioButton rbHeightAutomatic;
		private System.Windows.Forms.RadioButton rbHeight;
		private System.Windows.Forms.GroupBox grpWallSides;
		private System.Windows.Forms.Button btnTransfer;
		private LinePropertiesPreview linePropsPreview;
		private System.Windows.Forms.Label lblLineProperties;
		private System.Windows.Forms.Label lblWallFace;
		private System.Windows.Forms.ComboBox cboWallFace;
		private Torvolio.CyCore.Graphics3D.TextureTransformSelector aecTexTransDlg;
		private AECMaterialSelector aecMaterialSelector;
		private System.Windows.Forms.GroupBox grpRevealLines;
		private System.Windows.Forms.Label lblRevealLineProps;
		private LinePropertiesPreview prvRevealLine;
		private System.Windows.Forms.GroupBox grpBearingDepth;
		private NumericEditor edtBearingDepth;
		private System.Windows.Forms.Label lblBearingDepth;
		private System.Windows.Forms.CheckBox chkUseLayoutBearing;
		private NumericEditor edtPanelThickness;
		private System.Windows.Forms.Label lblPanelingThickness;
		private System.Windows.Forms.Label lblMaterial;

		/// <summary>
		/// Thickness read when the page initialises; SetCenterLineAdjustment measures its shift
		/// from this value, and cboAdjustment stays disabled while the current thickness nearly
		/// equals it.
		/// </summary>
		private double oldWallThickness;
		/// <summary>
		/// Half of the thickness change, as last computed by SetCenterLineAdjustment; for example,
		/// going from 0.24 to 0.30 gives 0.03.
		/// </summary>
		private double centerLineMove;
		/// <summary>
		/// Set only for non-bearer walls that belong to a document; when true, the face list leaves
		/// out material 2, so list positions from 2 upward map to a material index one higher.
		/// </summary>
		private bool isInnerWall;
		/// <summary>
		/// Material index of the selected face, not its position in cboWallFace; this index minus 2
		/// selects the entry in PanelingThickness and WallFaceLineProps.
		/// </summary>
		private int selMat;

		/// <summary>
		/// First layout properties object among the dialog data objects, or null; when present it
		/// supplies thickness and bearing depth, and its ThicknessChanged event stays subscribed
		/// until Dispose.
		/// </summary>
		private CaltaRa.Elements.Layer.BaseLayoutProperties layout;

		private System.Windows.Forms.CheckBox chkPositionText;
		private System.Windows.Forms.Label lblPosTextValue;
		private readonly System.ComponentModel.Container components;

		/// <summary>
		/// Height stored on the wall when automatic height is checked; initialisation replaces this
		/// value with the wall's own height, and then with the parent story's height when there is
		/// a parent story.
		/// </summary>
		private double storyHeight = 2.8;

		public WallPropertiesPage() : this(false) {}

		public WallPropertiesPage(bool preInitialize)
		{
			// A pre-initialised page reads only its size and caption from the resources and builds
			// no controls; PostInitialize calls InitializeComponent later, so the control fields
			// stay null until then.
			if (preInitialize == true)
			{
				preInitialized = true;

				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(WallPropertiesPage));
				preInitSize = (System.Drawing.Size) resources.GetObject("$this.Size");
				preInitText = resources.GetString("$this.Text");
				return;
			}

			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing == true && components != null)
				components.Dispose();

			base.Dispose(disposing);

			// Removes the handler that OnInitDialogPage added to the layout; a new delegate with
			// the same target and method compares equal, so the -= finds the one that was added.
			BaseWallProperties wp = this.Data as BaseWallProperties;
			if (this.layout != null && wp != null)
				layout.ThicknessChanged -= new CaltaRa.Elements.Layer.ThicknessChangedFunc(wp.OnThicknessChanged);
		}

		public override void PostInitialize()
		{
			base.PostInitialize();

			// Builds the controls that the preInitialize constructor skipped.
			InitializeComponent();
		}

		#region Overridden
		/// <summary>
		/// Request initialization of the dialog page.
		/// </summary>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e) 
		{
			// Length is never editable on this page; its value is only shown and then written back
			// unchanged.
			edtLength.Enabled = false;

			BaseWallProperties dialogData = this.Data as BaseWallProperties;
			if (dialogData == null)
				return;
			
			// Captured before any control is filled, so later edits to the width are compared
			// against the stored thickness.
			this.oldWallThickness = dialogData.Thickness;
			this.storyHeight      = dialogData.Height;
			BaseWall parentWall = dialogData.Parent as BaseWall;
			
			if (parentWall != null)
			{
				// Bearers and walls without a document get no position text and are never treated
				// as inner walls.
				if (!(parentWall is BaseBearer) && parentWall.Document != null)
				{
					lblPosTextValue.Text = parentWall.PosName + " " + parentWall.PosNumber.ToString();
					this.isInnerWall = parentWall.IsInnerWall();
				}
				if (parentWall.ParentStory != null)
					storyHeight = parentWall.ParentStory.Height;
			}

			// Must be known before the lists are filled and before UpdateDialogData runs, because
			// it supplies thickness and bearing depth.
			layout = this.GetLayout();

			// While this flag is up, change events raised by filling the lists return early in the
			// face-list handler; the finally block lowers it even if a step throws.
			updatingDialogData = true;
			try
			{
				this.InitializeWallSideDialog(dialogData);
				// Depends on isInnerWall, set above, to build the face list and selMat.
				this.InitializeWallSideLocal(dialogData);
				this.InitializeDimensionsDialog();

				linePropsPreview.LineProperties = new LineProperties();
				prvRevealLine.LineProperties = dialogData.RevealLineProps;

				try
				{
					// If selMat lies outside TextureTransformList, the exception is caught and
					// logged, and the selector keeps the transform it already had.
					aecTexTransDlg.TextureTransform = dialogData.TextureTransformList[selMat];
				}
				catch
				{
					Logging.Log(this, "BaseWallProperties.TextureTransformList: Invalid indizies, index outside the bounds of the array.");
				}
			}
			finally
			{
				updatingDialogData = false;
			}

			// From here on, the wall properties follow thickness changes of the layout.
			if (this.layout != null)
				this.layout.ThicknessChanged += new CaltaRa.Elements.Layer.ThicknessChangedFunc(dialogData.OnThicknessChanged);
			
			base.OnInitDialogPage(sender, e);
		}

		/// <summary>
		/// Request to save or read the input.
		/// </summary>
		/// <param name="updateDialogData">If true, save the input, else read it.</param>
		/// <returns>
		/// 'CyGUI.UpdateDialogDataResult.Succeeded' if the update action is done successfully,
		/// 'CyGUI.UpdateDialogDataResult.Failed' for update failure
		/// 'CyGUI.UpdateDialogDataResult.WritePropWarning' for WriteProperties-warnings,
		/// 'CyGUI.UpdateDialogDataResult.WritePropWarning' for ValidData-warnings,
		/// 'CyGUI.UpdateDialogDataResult.Refused' will refuse OK and Apply operation.
		/// </returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData) 
		{
			// Control values set during a fill raise change events that can lead back here;
			// returning Succeeded at once avoids a nested copy.
			if (this.updatingDialogData)
				return UpdateDialogDataResult.Succeeded;

			BaseWallProperties dialogData = this.Data as BaseWallProperties;
			if (dialogData == null)
				return UpdateDialogDataResult.Failed;

			this.updatingDialogData = true;
			UpdateDialogDataResult result;

			try
			{
				if (updateDialogData)
				{
					// When the type combo is disabled (corner or skew wall, or no parent), the
					// wall type is not written.
					if (cboWallType.Enabled == true)
						dialogData.WallType = (WallType)this.cboWallType.SelectedIndex;
					dialogData.Length     = edtLength.Value;
					dialogData.Thickness  = edtWidth.Value;
					// Height is first taken from the editor and then replaced by storyHeight when
					// automatic is checked; for example, automatic height with a story height of
					// 3.0 stores 3.0, whatever the editor shows.
					dialogData.AutoHeight = rbHeightAutomatic.Checked;
					dialogData.Height     = edtHeight.Value;

					if (rbHeightAutomatic.Checked == true)
						dialogData.Height = this.storyHeight;
					dialogData.ShowAutoPositionText = chkPositionText.Checked;

					// Only faces at list position 2 or higher carry a paneling thickness and a
					// line style; positions 0 and 1 have neither.
					if (cboWallFace.SelectedIndex >= 2)
					{
						// For example, selMat 3 gives selPanel 1. An index outside the list falls
						// back to entry 0, and an empty list writes nothing.
						int selPanel = this.selMat - 2;
						if (selPanel >= 0 && selPanel < dialogData.PanelingThickness.Count)
							dialogData.PanelingThickness[selPanel] = edtPanelThickness.Value;
						else if (dialogData.PanelingThickness.Count > 0)
							dialogData.PanelingThickness[0] = edtPanelThickness.Value;

						// The preview's values are copied into the existing entry; the entry
						// itself is not replaced.
						LineProperties prp = null;
						if (selPanel >= 0 && selPanel < dialogData.WallFaceLineProps.Count)
							prp = dialogData.WallFaceLineProps[selPanel];
						else if (dialogData.WallFaceLineProps.Count > 0)
							prp = dialogData.WallFaceLineProps[0];

						if (prp != null)
							prp.CopyValuesFrom(this.linePropsPreview.LineProperties);
					}
					dialogData.RevealLineProps.CopyValuesFrom(prvRevealLine.LineProperties);
					dialogData.UseLayoutBearing = chkUseLayoutBearing.Checked;

					if (this.layout != null)
					{
						// With layout bearing on, the layout's depth is put into the editor first,
						// so the next line stores the layout value rather than a typed one.
						if (dialogData.UseLayoutBearing)
						{
							dialogData.BearingDepth = this.layout.BearingDepth;
							edtBearingDepth.Value = dialogData.BearingDepth;
						}
						dialogData.BearingDepth = edtBearingDepth.Value;
						// The layout is adjusted to the thickness just written from the width
						// editor.
						this.layout.AdjustLayout(dialogData.Thickness);
					}

					// The write path reports WritePropertiesWarning and the read path reports
					// ValidDataWarning; neither reports Succeeded.
					result = UpdateDialogDataResult.WritePropertiesWarning;
				}
				else
				{
					if (cboWallType.Enabled)
						cboWallType.SelectedIndex = (int)dialogData.WallType;
					rbHeightAutomatic.Checked = dialogData.AutoHeight;
					rbHeight.Checked          = !dialogData.AutoHeight;
					edtBearingDepth.Value     = dialogData.BearingDepth;
					// Stays zero unless a face at position 2 or higher is selected and has
					// paneling data.
					edtPanelThickness.Value   = 0;
					chkPositionText.Checked   = dialogData.ShowAutoPositionText;

					if (cboWallFace.SelectedIndex >= 2)
					{
						int selPanel = this.selMat - 2;
						if (selPanel >= 0 && selPanel < dialogData.PanelingThickness.Count)
							edtPanelThickness.Value = (double)dialogData.PanelingThickness[selPanel];					
						else if (dialogData.PanelingThickness.Count > 0)
							edtPanelThickness.Value = (double)dialogData.PanelingThickness[0];

						if (selPanel >= 0 && selPanel < dialogData.WallFaceLineProps.Count)
							linePropsPreview.LineProperties.CopyValuesFrom(dialogData.WallFaceLineProps[selPanel]);
						else if (dialogData.WallFaceLineProps.Count > 0)
							linePropsPreview.LineProperties.CopyValuesFrom(dialogData.WallFaceLineProps[0]);
						// The preview object was changed in place, so it is repainted explicitly.
						linePropsPreview.Invalidate();
					}

					if (this.layout != null)
					{
						// With a layout present, the layout's thickness replaces the wall's stored
						// thickness before the width editor is filled below.
						dialogData.Thickness = this.layout.Thickness;

						if (dialogData.UseLayoutBearing)
						{
							chkUseLayoutBearing.Checked = true;
							dialogData.BearingDepth     = this.layout.BearingDepth;
							edtBearingDepth.Value       = this.layout.BearingDepth;
						}
					}
					else
						chkUseLayoutBearing.Checked = false;

					edtLength.Value    = dialogData.Length;
					edtWidth.Value     = dialogData.Thickness;
					edtHeight.Value    = dialogData.Height;
					prvRevealLine.LineProperties.CopyValuesFrom(dialogData.RevealLineProps);
					prvRevealLine.Invalidate();

					result = UpdateDialogDataResult.ValidDataWarning;
				}
				
				// Runs after either direction, so the center-line offset follows the thickness now
				// held in dialogData.
				this.SetCenterLineAdjustment(dialogData);

				// For example, old 0.24 and current 0.24 disable the reference-side choice, while
				// a current 0.30 enables it.
				cboAdjustment.Enabled    = !Torvolio.CyMath.Util.NearEqual(oldWallThickness, dialogData.Thickness);
				edtHeight.Enabled        = rbHeight.Checked;
				// A bearing depth that comes from the layout cannot be typed in.
				edtBearingDepth.Enabled  = !dialogData.UseLayoutBearing;
			}
			finally 
			{
				this.updatingDialogData = false;
			}
			
			return result;
		}
		#endregion

		#region Internal
		/// <summary>
		/// Returns the first BaseLayoutProperties among the dialog data objects, or null when there
		/// is none.
		/// </summary>
		private CaltaRa.Elements.Layer.BaseLayoutProperties GetLayout()
		{
			CaltaRa.Elements.Layer.BaseLayoutProperties layout = null;
			foreach(var obj in this.Data.DialogDataObjects)
			{
				layout = obj as CaltaRa.Elements.Layer.BaseLayoutProperties;
				if (layout != null)
					break;
			}
			return layout;
		}

		private void InitializeWallSideDialog(BaseWallProperties props)
		{
			// Five descriptions are added; list positions are cast straight to WallType elsewhere,
			// so position i stands for type i.
			for (int i = 0; i < 5; i++)
				cboWallType.Items.Add(BaseWallProperties.GetTypeDescription(i));

			// The type cannot be changed for corner or skew walls, or when the properties have no
			// parent.
			if (props.Parent == null || props.WallType == WallType.Corner || props.WallType == WallType.Skew)
				cboWallType.Enabled = false;
			// Types beyond DoubleInclined leave the combo without a selection. Setting the index
			// raises cboWallType_SelectedIndexChanged, which returns because the index equals
			// props.WallType.
			if (props.WallType >= 0 && props.WallType <= WallType.DoubleInclined)
				cboWallType.SelectedIndex = (int)props.WallType;
		}

		/// <summary>
		/// Fills the face list from the material list. For an inner wall, material index 2 is left
		/// out, so list positions and material indices no longer line up one to one. The last
		/// material reported as integrated becomes the preselection; if none is reported, index 2
		/// is used, or index 1 for an inner wall. selMat holds the material index, not the list position.
		/// </summary>
		private void InitializeWallSideLocal(BaseWallProperties props)
		{
			if (props == null)
				return;

			// For example, an inner wall with five materials lists 0, 1, 3 and 4; if material 4 is
			// reported as integrated, list position 3 is selected and selMat becomes 4.
			int selIndex = 2;
			for (int i = 0; i < props.Materials.Count; i++)
			{
				if (this.isInnerWall == true && i == 2)
					continue;

				bool integrated;
				var desc = props.GetMatWallFaceDescription(i, out integrated);
				this.cboWallFace.Items.Add(desc);
				if (integrated)
					selIndex = i;
			}
			
			// For an inner wall, 2 can remain only when no integrated material was found, since i
			// == 2 is skipped in the loop.
			if (this.isInnerWall == true && selIndex == 2)
				selIndex = 1;

			// For an inner wall, materials after the skipped one sit one list position lower
			// than their material index.
			if (this.isInnerWall == true && selIndex > 2)
				this.cboWallFace.SelectedIndex = (selIndex - 1);
			else
				this.cboWallFace.SelectedIndex = selIndex;

			this.selMat = selIndex;

			// With no materials, the selector is left untouched.
			if (props.Materials.Count > 0)
				aecMaterialSelector.InitializeSelection(props.Materials, selIndex);
		}

		private void InitializeDimensionsDialog()
		{
			// Center is the starting choice, and the combo stays disabled until the thickness
			// differs from oldWallThickness.
			cboAdjustment.SelectedIndex = (int)ReferenceSide.Center;
			cboAdjustment.Enabled       = false;
		}

		private void aecMaterialSelector_MaterialChanged(object sender, EventArgs e)
		{
			// Marks the selector's current material as Edited if it is not already, then reports a
			// visual sub-parameter change.
			if ((aecMaterialSelector.Material.MaterialFlags & MaterialFlags.Edited) != MaterialFlags.Edited)
				aecMaterialSelector.Material.MaterialFlags |= MaterialFlags.Edited;
			base.OnVisualSubParamChanged(sender, e);
		}

		private void linePropsPreview_LinePropsPreviewChanged(object sender, PropertiesPreviewEventArgs e)
		{
			// A change to the face line style is reported as non-visual, the same way as a reveal
			// line change.
			base.OnNonVisualParamChanged(sender, e);
		}

		private void prvLineProperties_LinePropsPreviewChanged(object sender, PropertiesPreviewEventArgs e)
		{
			base.OnNonVisualParamChanged(sender, e);
		}

		private void btnTransfer_Click(object sender, EventArgs e)
		{
			BaseWallProperties dialogData = this.Data as BaseWallProperties;
			if (dialogData == null)
				return;

			// Only after Yes is the face preview's line style copied into every entry of
			// WallFaceLineProps, including the faces that are not selected; the data is changed
			// directly, and no change notification is raised here.
			if (System.Windows.Forms.MessageBox.Show(this, ResourceHelper.GetString("strTransferLinedates"), ResourceHelper.GetString("strCaptionTransferLinedates"), System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
			{
				foreach (LineProperties prp in dialogData.WallFaceLineProps)
				{
					prp.CopyValuesFrom(linePropsPreview.LineProperties);
				}
			}
		}

		private void cboWallType_SelectedIndexChanged(object sender, EventArgs e)
		{
			BaseWallProperties props = this.Data as BaseWallProperties;
			if (props == null)
				return;

			// A selection equal to the current type is ignored, which also covers the index set
			// during initialisation.
			if (cboWallType.SelectedIndex == (int)props.WallType)
				return;

			// Both templates are looked up using the selected list position as the type index; if
			// either one is missing, nothing changes.
			BaseWallProperties wallTypeProps            = (BaseWallProperties)Application.BaseProps.FindBaseProperties(typeof(BaseWall), cboWallType.SelectedIndex, typeof(BaseWallProperties));
			CaltaRa.Elements.Layer.BaseLayoutProperties wallTypeProplist = (CaltaRa.Elements.Layer.BaseLayoutProperties)Application.BaseProps.FindBaseProperties(typeof(BaseWall), cboWallType.SelectedIndex, typeof(CaltaRa.Elements.Layer.BaseLayoutProperties));

			if (wallTypeProps == null || wallTypeProplist == null)
				return;

			props.WallType = wallTypeProps.WallType;
			// The intersection mode is taken over only for DoubleInclined walls.
			if (wallTypeProps.WallType == WallType.DoubleInclined)
				props.IntersectionMode = wallTypeProps.IntersectionMode;

			if (this.layout != null)
			{
				// The layout takes every value of the type's template, and the width editor then
				// shows the new thickness; setting the editor also raises its ValueChanged event,
				// which is wired to OnVisualParamChanged.
				this.layout.CopyValuesFrom(wallTypeProplist);

				edtWidth.Value = this.layout.Thickness;
			}
			this.OnDialogPageChanged(this, e);
		}

		private void cboAdjustment_SelectedIndexChanging(object sender, EventArgs e)
		{
			// While the combo is enabled, a selection change raises nothing from here.
			if (cboAdjustment.Enabled)
				return;
			
			BaseWallProperties dialogData = this.Data as BaseWallProperties;
			if (dialogData == null)
				return;

			// A change on the disabled combo enables it only when the properties belong to a
			// BaseWall, and it reports a pending page change in either case.
			if (dialogData.Parent is BaseWall)
			{
				cboAdjustment.Enabled = true;
			}
			base.OnDialogPageChanging(this, e);
		}

		private void SetCenterLineAdjustment(BaseWallProperties dialogData)
		{
			// Center resets the offset to zero, whatever the thickness.
			if (this.cboAdjustment.SelectedIndex == (int)ReferenceSide.Center)
				dialogData.CenterLineAdjustment.CopyValuesFrom(Vector3.zeroVector);
			else
			{
				// Without a parent BaseWall, the stored adjustment stays as it was.
				if (dialogData != null && dialogData.Parent != null)
				{
					BaseWall wall = dialogData.Parent as BaseWall;
					if (wall == null)
						return;

					double newWallThickness = dialogData.Thickness;
					// For example, going from 0.24 to 0.30 gives 0.03; a thinner wall gives a
					// negative move.
					centerLineMove          = 0.5 * (newWallThickness - oldWallThickness);
					Vector2 vec             = new Vector2();
					vec.x                   = wall.Direction.x;
					vec.y                   = wall.Direction.y;

					// The wall's direction is scaled by the move and then turned by Perpendicular,
					// so the offset runs across the wall; with direction (1,0) and a move of 0.03,
					// the vector is (0.03,0) before turning.
					vec.Scale(centerLineMove);
					vec.Perpendicular();

					// The sign flips when the chosen reference side is opposite to the wall side
					// selected on the wall; matching sides keep the perpendicular as computed.
					if (this.cboAdjustment.SelectedIndex == (int)ReferenceSide.Right 
						&& wall.SelectedWallSide == WallFaceLocation.Left)
						vec.Invert();
					
					if (this.cboAdjustment.SelectedIndex == (int)ReferenceSide.Left
						&& wall.SelectedWallSide == WallFaceLocation.Right)
						vec.Invert();

					// Only x and y are written; any other component of the adjustment is left
					// unchanged.
					dialogData.CenterLineAdjustment.x = vec.x;
					dialogData.CenterLineAdjustment.y = vec.y;
				}
			}		
		}

		private void cboWallFace_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Ignored while the page itself is filling the list.
			if (this.updatingDialogData == true)
				return;

			BaseWallProperties data = this.Data as BaseWallProperties;
			if (data == null)
				return;

			// For example, for an inner wall, position 2 becomes selMat 3 and position 1 stays 1;
			// for other walls, position and index are equal.
			this.selMat = cboWallFace.SelectedIndex;

			// The reverse of the shift applied at initialisation: for an inner wall, one is added
			// to the list position from the third entry onward to get the material index.
			if (this.isInnerWall == true && cboWallFace.SelectedIndex >= 2)
				this.selMat = (cboWallFace.SelectedIndex + 1);
			
			// Both face editors are cleared and disabled first, so faces at positions 0 and 1 show
			// nothing editable.
			edtPanelThickness.Value = 0;

			edtPanelThickness.Enabled = false;
			linePropsPreview.Enabled  = false;
			if (cboWallFace.SelectedIndex >= 2)
			{
				// The same rule as the write path: index selMat minus 2, and entry 0 when that
				// index is out of range.
				int selPanel = selMat - 2;
				edtPanelThickness.Enabled = true;
				if (selPanel >= 0 && selPanel < data.PanelingThickness.Count)
					edtPanelThickness.Value = (double)data.PanelingThickness[selPanel];					
				else if (data.PanelingThickness.Count > 0)
					edtPanelThickness.Value = (double)data.PanelingThickness[0];

				linePropsPreview.Enabled = true;
				if (selPanel >= 0 && selPanel < data.WallFaceLineProps.Count)
					linePropsPreview.LineProperties.CopyValuesFrom(data.WallFaceLineProps[selPanel]);
				else if (data.WallFaceLineProps.Count > 0)
					linePropsPreview.LineProperties.CopyValuesFrom(data.WallFaceLineProps[0]);
				linePropsPreview.Invalidate();
			}
			// The material and texture selectors both follow selMat, the material index, not the
			// list position.
			aecMaterialSelector.InitializeSelection(data.Materials, this.selMat);
			aecTexTransDlg.TextureTransform = data.TextureTransformList[this.selMat];
		}

		private void InitializeComponentLayout()
		{
			// Text, sizes and positions come from the page's resources, applied by ApplyResources
			// under each key given below.
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WallPropertiesPage));
			this.grpCommon            = new System.Windows.Forms.GroupBox();
			this.cboWallType          = new System.Windows.Forms.ComboBox();
			this.chkPositionText      = new System.Windows.Forms.CheckBox();
			this.lblWallType          = new System.Windows.Forms.Label();
			this.lblPosTextValue      = new System.Windows.Forms.Label();
			this.grpDimensions        = new System.Windows.Forms.GroupBox();
			this.rbHeight             = new System.Windows.Forms.RadioButton();
			this.rbHeightAutomatic    = new System.Windows.Forms.RadioButton();
			this.cboAdjustment        = new System.Windows.Forms.ComboBox();
			this.lblAdjustment        = new System.Windows.Forms.Label();
			this.edtHeight            = new NumericEditor();
			this.lblHeight            = new System.Windows.Forms.Label();
			this.edtWidth             = new NumericEditor();
			this.edtLength            = new NumericEditor();
			this.lblWidth             = new System.Windows.Forms.Label();
			this.lblLength            = new System.Windows.Forms.Label();
			this.grpWallSides         = new System.Windows.Forms.GroupBox();
			this.lblMaterial          = new System.Windows.Forms.Label();
			this.edtPanelThickness    = new NumericEditor();
			this.lblPanelingThickness = new System.Windows.Forms.Label();
			this.aecMaterialSelector  = new AECMaterialSelector();
			this.cboWallFace          = new System.Windows.Forms.ComboBox();
			this.aecTexTransDlg       = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.lblWallFace          = new System.Windows.Forms.Label();
			this.lblLineProperties    = new System.Windows.Forms.Label();
			this.btnTransfer          = new System.Windows.Forms.Button();
			this.linePropsPreview     = new LinePropertiesPreview();
			this.grpRevealLines       = new System.Windows.Forms.GroupBox();
			this.prvRevealLine        = new LinePropertiesPreview();
			this.lblRevealLineProps   = new System.Windows.Forms.Label();
			this.grpBearingDepth      = new System.Windows.Forms.GroupBox();
			this.chkUseLayoutBearing  = new System.Windows.Forms.CheckBox();
			this.edtBearingDepth      = new NumericEditor();
			this.lblBearingDepth      = new System.Windows.Forms.Label();
			// Layout and initialisation stay suspended until every property is set; each
			// SuspendLayout and BeginInit is matched at the end by ResumeLayout and EndInit.
			this.grpCommon.SuspendLayout();
			this.grpDimensions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.edtHeight).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.edtWidth).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.edtLength).BeginInit();
			this.grpWallSides.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.edtPanelThickness).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.aecMaterialSelector).BeginInit();
			this.grpRevealLines.SuspendLayout();
			this.grpBearingDepth.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.edtBearingDepth).BeginInit();
			((System.ComponentModel.ISupportInitialize)this).BeginInit();
			this.SuspendLayout();
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.cboWallType);
			this.grpCommon.Controls.Add(this.chkPositionText);
			this.grpCommon.Controls.Add(this.lblWallType);
			this.grpCommon.Controls.Add(this.lblPosTextValue);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name    = "grpCommon";
			this.grpCommon.TabStop = false;
			// 
			// cboWallType
			// 
			this.cboWallType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboWallType, "cboWallType");
			this.cboWallType.Name = "cboWallType";
			// 
			// chkPositionText
			// 
			resources.ApplyResources(this.chkPositionText, "chkPositionText");
			this.chkPositionText.Name = "chkPositionText";
			// 
			// lblWallType
			// 
			resources.ApplyResources(this.lblWallType, "lblWallType");
			this.lblWallType.Name = "lblWallType";
			// 
			// lblPosTextValue
			// 
			resources.ApplyResources(this.lblPosTextValue, "lblPosTextValue");
			this.lblPosTextValue.Name = "lblPosTextValue";
			// 
			// grpDimensions
			// 
			this.grpDimensions.Controls.Add(this.rbHeight);
			this.grpDimensions.Controls.Add(this.rbHeightAutomatic);
			this.grpDimensions.Controls.Add(this.cboAdjustment);
			this.grpDimensions.Controls.Add(this.lblAdjustment);
			this.grpDimensions.Controls.Add(this.edtHeight);
			this.grpDimensions.Controls.Add(this.lblHeight);
			this.grpDimensions.Controls.Add(this.edtWidth);
			this.grpDimensions.Controls.Add(this.edtLength);
			this.grpDimensions.Controls.Add(this.lblWidth);
			this.grpDimensions.Controls.Add(this.lblLength);
			resources.ApplyResources(this.grpDimensions, "grpDimensions");
			this.grpDimensions.Name    = "grpDimensions";
			this.grpDimensions.TabStop = false;
			// 
			// rbHeight
			// 
			resources.ApplyResources(this.rbHeight, "rbHeight");
			this.rbHeight.Name                    = "rbHeight";
			this.rbHeight.TabStop                 = true;
			this.rbHeight.UseVisualStyleBackColor = true;
			// 
			// rbHeightAutomatic
			// 
			resources.ApplyResources(this.rbHeightAutomatic, "rbHeightAutomatic");
			// Automatic height is checked by default.
			this.rbHeightAutomatic.Checked                 = true;
			this.rbHeightAutomatic.Name                    = "rbHeightAutomatic";
			this.rbHeightAutomatic.TabStop                 = true;
			this.rbHeightAutomatic.UseVisualStyleBackColor = true;
			// 
			// cboAdjustment
			// 
			this.cboAdjustment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			// The three items come from the resources, and their order must match ReferenceSide
			// because positions are cast to it.
			this.cboAdjustment.Items.AddRange(new object[] {
				resources.GetString("cboAdjustment.Items"),
				resources.GetString("cboAdjustment.Items1"),
				resources.GetString("cboAdjustment.Items2")});
			resources.ApplyResources(this.cboAdjustment, "cboAdjustment");
			this.cboAdjustment.Name = "cboAdjustment";
			// 
			// lblAdjustment
			// 
			resources.ApplyResources(this.lblAdjustment, "lblAdjustment");
			this.lblAdjustment.Name = "lblAdjustment";
			// 
			// edtHeight
			// 
			this.edtHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.edtHeight, "edtHeight");
			// Height accepts 0.01 to 1000, and length accepts 0.001 to 1000; width gets only a
			// lower bound of 0.001 here.
			this.edtHeight.MaxValue  = 1000d;
			this.edtHeight.MinValue  = 0.01;
			this.edtHeight.Name      = "edtHeight";
			this.edtHeight.ValueType = NumericValueType.Length;
			// 
			// lblHeight
			// 
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// edtWidth
			// 
			this.edtWidth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.edtWidth, "edtWidth");
			this.edtWidth.MinValue  = 0.001;
			this.edtWidth.Name      = "edtWidth";
			this.edtWidth.ValueType = NumericValueType.Length;
			// 
			// edtLength
			// 
			this.edtLength.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.edtLength, "edtLength");
			this.edtLength.MaxValue  = 1000d;
			this.edtLength.MinValue  = 0.001;
			this.edtLength.Name      = "edtLength";
			this.edtLength.ValueType = NumericValueType.Length;
			// 
			// lblWidth
			// 
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// lblLength
			// 
			resources.ApplyResources(this.lblLength, "lblLength");
			this.lblLength.Name = "lblLength";
			// 
			// grpWallSides
			// 
			this.grpWallSides.Controls.Add(this.lblMaterial);
			this.grpWallSides.Controls.Add(this.edtPanelThickness);
			this.grpWallSides.Controls.Add(this.lblPanelingThickness);
			this.grpWallSides.Controls.Add(this.aecMaterialSelector);
			this.grpWallSides.Controls.Add(this.cboWallFace);
			this.grpWallSides.Controls.Add(this.aecTexTransDlg);
			this.grpWallSides.Controls.Add(this.lblWallFace);
			this.grpWallSides.Controls.Add(this.lblLineProperties);
			this.grpWallSides.Controls.Add(this.btnTransfer);
			this.grpWallSides.Controls.Add(this.linePropsPreview);
			resources.ApplyResources(this.grpWallSides, "grpWallSides");
			this.grpWallSides.Name    = "grpWallSides";
			this.grpWallSides.TabStop = false;
			// 
			// lblMaterial
			// 
			resources.ApplyResources(this.lblMaterial, "lblMaterial");
			this.lblMaterial.Name = "lblMaterial";
			// 
			// edtPanelThickness
			// 
			this.edtPanelThickness.BackColor = System.Drawing.Color.Transparent;
			// The resource key and Name differ from the field name, so renaming the key would lose
			// this control's stored layout.
			resources.ApplyResources(this.edtPanelThickness, "edtPanelingThickness");
			this.edtPanelThickness.Name      = "edtPanelingThickness";
			this.edtPanelThickness.ValueType = NumericValueType.Length;
			// 
			// lblPanelingThickness
			// 
			resources.ApplyResources(this.lblPanelingThickness, "lblPanelingThickness");
			this.lblPanelingThickness.Name = "lblPanelingThickness";
			// 
			// aecMaterialSelector
			// 
			this.aecMaterialSelector.DynamicList = false;
			resources.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
			this.aecMaterialSelector.Name = "aecMaterialSelector";
			this.aecMaterialSelector.MaterialChanged += new System.EventHandler(this.aecMaterialSelector_MaterialChanged);
			// 
			// cboWallFace
			// 
			this.cboWallFace.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboWallFace, "cboWallFace");
			this.cboWallFace.Name = "cboWallFace";
			// 
			// aecTexTransDlg
			// 
			resources.ApplyResources(this.aecTexTransDlg, "textureTransformSelector");
			this.aecTexTransDlg.Name             = "textureTransformSelector";
			this.aecTexTransDlg.TextureTransform = null;
			// 
			// lblWallFace
			// 
			resources.ApplyResources(this.lblWallFace, "lblWallFace");
			this.lblWallFace.Name = "lblWallFace";
			// 
			// lblLineProperties
			// 
			resources.ApplyResources(this.lblLineProperties, "lblLineProperties");
			this.lblLineProperties.Name = "lblLineProperties";
			// 
			// btnTransfer
			// 
			resources.ApplyResources(this.btnTransfer, "btnTransfer");
			this.btnTransfer.Name = "btnTransfer";
			// 
			// linePropsPreview
			// 
			this.linePropsPreview.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner;
			this.linePropsPreview.Cursor      = System.Windows.Forms.Cursors.Hand;
			// The resource key follows the Name, not the field name.
			resources.ApplyResources(this.linePropsPreview, "prvLineProperties");
			this.linePropsPreview.Name    = "prvLineProperties";
			this.linePropsPreview.TabStop = false;
			// 
			// grpRevealLines
			// 
			this.grpRevealLines.Controls.Add(this.prvRevealLine);
			this.grpRevealLines.Controls.Add(this.lblRevealLineProps);
			resources.ApplyResources(this.grpRevealLines, "grpRevealLines");
			this.grpRevealLines.Name    = "grpRevealLines";
			this.grpRevealLines.TabStop = false;
			// 
			// prvRevealLine
			// 
			this.prvRevealLine.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner;
			this.prvRevealLine.Cursor      = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.prvRevealLine, "prvRevealLineProps");
			this.prvRevealLine.Name    = "prvRevealLineProps";
			this.prvRevealLine.TabStop = false;
			// 
			// lblRevealLineProps
			// 
			resources.ApplyResources(this.lblRevealLineProps, "lblRevealLineProps");
			this.lblRevealLineProps.Name = "lblRevealLineProps";
			// 
			// grpBearingDepth
			// 
			this.grpBearingDepth.Controls.Add(this.chkUseLayoutBearing);
			this.grpBearingDepth.Controls.Add(this.edtBearingDepth);
			this.grpBearingDepth.Controls.Add(this.lblBearingDepth);
			resources.ApplyResources(this.grpBearingDepth, "grpBearingDepth");
			this.grpBearingDepth.Name    = "grpBearingDepth";
			this.grpBearingDepth.TabStop = false;
			// 
			// chkUseLayoutBearing
			// 
			resources.ApplyResources(this.chkUseLayoutBearing, "chkUseLayoutBearing");
			this.chkUseLayoutBearing.Name = "chkUseLayoutBearing";
			// 
			// edtBearingDepth
			// 
			this.edtBearingDepth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.edtBearingDepth, "edtBearingDepth");
			this.edtBearingDepth.Name      = "edtBearingDepth";
			this.edtBearingDepth.ValueType = NumericValueType.Length;
			// 
			// lblBearingDepth
			// 
			resources.ApplyResources(this.lblBearingDepth, "lblBearingDepth");
			this.lblBearingDepth.Name = "lblBearingDepth";
			// 
			// WallPropertiesPage
			// 
			this.Controls.Add(this.grpRevealLines);
			this.Controls.Add(this.grpBearingDepth);
			this.Controls.Add(this.grpWallSides);
			this.Controls.Add(this.grpCommon);
			this.Controls.Add(this.grpDimensions);
			this.Name = "WallPropertiesPage";
			resources.ApplyResources(this, "$this");
			this.grpCommon.ResumeLayout(false);
			this.grpCommon.PerformLayout();
			this.grpDimensions.ResumeLayout(false);
			this.grpDimensions.PerformLayout();
			((System.ComponentModel.ISupportInitialize)this.edtHeight).EndInit();
			((System.ComponentModel.ISupportInitialize)this.edtWidth).EndInit();
			((System.ComponentModel.ISupportInitialize)this.edtLength).EndInit();
			this.grpWallSides.ResumeLayout(false);
			this.grpWallSides.PerformLayout();
			((System.ComponentModel.ISupportInitialize)this.edtPanelThickness).EndInit();
			((System.ComponentModel.ISupportInitialize)this.aecMaterialSelector).EndInit();
			this.grpRevealLines.ResumeLayout(false);
			this.grpBearingDepth.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)this.edtBearingDepth).EndInit();
			((System.ComponentModel.ISupportInitialize)this).EndInit();
			this.ResumeLayout(false);
		}
		#endregion


		/// <summary>
		/// Creates the controls (InitializeComponentLayout holds the designer's layout) and connects
		/// their events: sizes and options change the wall, line styles only its drawing.
		/// </summary>
		private void InitializeComponent()
		{
			InitializeComponentLayout();
			this.edtWidth.ValueChanged += new EventHandler(this.OnVisualParamChanged);
			this.edtLength.ValueChanged += new EventHandler(this.OnVisualParamChanged);
			this.edtHeight.ValueChanged += new EventHandler(this.OnVisualParamChanged);
			this.edtBearingDepth.ValueChanged += new EventHandler(this.OnVisualParamChanged);
			this.edtPanelThickness.ValueChanged += new EventHandler(this.OnVisualParamChanged);
			this.rbHeight.CheckedChanged += new EventHandler(this.OnVisualParamChanged);
			this.rbHeightAutomatic.CheckedChanged += new EventHandler(this.OnVisualParamChanged);
			this.chkUseLayoutBearing.CheckedChanged += new EventHandler(this.OnVisualParamChanged);
			this.chkPositionText.CheckedChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.cboWallType.SelectedIndexChanged += new EventHandler(this.cboWallType_SelectedIndexChanged);
			this.cboAdjustment.SelectedIndexChanged += new EventHandler(this.cboAdjustment_SelectedIndexChanging);
			this.cboWallFace.SelectedIndexChanged += new EventHandler(this.cboWallFace_SelectedIndexChanged);
			this.btnTransfer.Click += new EventHandler(this.btnTransfer_Click);
			this.linePropsPreview.PropertiesChanged += new PropertiesChangedEventHandler(this.linePropsPreview_LinePropsPreviewChanged);
			this.prvRevealLine.PropertiesChanged += new PropertiesChangedEventHandler(this.prvLineProperties_LinePropsPreviewChanged);
			this.aecTexTransDlg.TextureTransformed += new EventHandler(this.OnTextureTransformed);
		}

	}
}
