/*
 * Edits the outside and inside sills of an opening through one shared set of editors, with a combo
 * box choosing which sill those editors show. UpdateDialogData moves values between the chosen
 * sill and the editors in either direction, and afterwards always runs UpdateControls, which
 * redraws a 2D cross-section preview and sets which controls are enabled or visible. The
 * updatingDialogData flag blocks nested calls while control values are being set. Editor change
 * events are passed to the base page's handlers. With preInitialize, only the size and title are
 * read from resources, and the controls are built later in PostInitialize.
 */
using System;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using static Torvolio.CyMath.Util;
namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	public class SillPropertiesPage : CyUserDialogPage
	{
		/// <summary>
		/// Index 0 means Outside and 1 means Inside; UpdateDialogData,
		/// cboSelectSill_SelectedIndexChanged and the AddPrimitive link in DrawSill all rely on
		/// this mapping.
		/// </summary>
		private ComboBox cboSelectSill;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Holds the same reference as sillProperties.Outside or sillProperties.Inside, not a copy,
		/// so the reference comparisons that pick the highlight colour and the visible material
		/// group work. It stays null until the first load.
		/// </summary>
		private SillData currentSill;
		private Infragistics.Win.Misc.UltraGroupBox grpMaterialInside;

		public SillPropertiesPage() : this(false)
		{
		}

		/// <summary>
		/// With preInitialize true, the page reads only its size and text, so it can be listed
		/// cheaply; InitializeControls then runs from PostInitialize instead.
		/// </summary>
		public SillPropertiesPage(bool preInitialize)
		{
			if (preInitialize)
			{
				preInitialized = true;
				ResourceManager resourceManager = new ResourceManager(typeof(SillPropertiesPage));
				this.preInitSize = (System.Drawing.Size)resourceManager.GetObject("$this.Size");
				this.preInitText = resourceManager.GetString("$this.Text");
				return;
			}
			this.InitializeControls();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		public override void PostInitialize()
		{
			base.PostInitialize();
			this.InitializeControls();
		}

		/// <summary>
		/// When updateDialogData is true, editor values are written into the selected sill; when
		/// false, the editors are loaded from currentSill. Reentry returns NoUpdating, because
		/// setting control values raises change events that can lead back here. Data of any type
		/// other than SillProperties gives WrongPageIdentifier.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (this.updatingDialogData)
			{
				return UpdateDialogDataResult.NoUpdating;
			}
			SillProperties sillProperties = base.Data as SillProperties;
			if (sillProperties == null)
			{
				return UpdateDialogDataResult.WrongPageIdentifier;
			}
			this.updatingDialogData = true;
            UpdateDialogDataResult result;
			if (updateDialogData)
			{
				// currentSill is resolved again from the combo box so the values go into the sill
				// whose data the editors show.
				this.currentSill = ((this.cboSelectSill.SelectedIndex == 0) ? sillProperties.Outside : sillProperties.Inside);
				this.currentSill.Type = (SillType)this.optSillType.CheckedIndex;
				this.currentSill.Thickness = this.edtThickness.Value;
				this.currentSill.ExtendDepth = this.edtExtendDepth.Value;
				this.currentSill.ExtendLeft = this.edtExtendLeft.Value;
				this.currentSill.ExtendRight = this.edtExtendRight.Value;
				this.currentSill.Type = (SillType)this.optSillType.CheckedIndex;
				this.currentSill.Angle = this.edtAngle.Value;
				this.currentSill.BottomUsesAngle = this.chkBottomUsesAngle.Checked;
				this.currentSill.FrontOrthogonalToTop = this.chkFrontOrthogonalToTop.Checked;
				result = UpdateDialogDataResult.Success;
			}
			else
			{
				// On first load, the Outside sill is selected by default.
				if (this.currentSill == null)
				{
					this.currentSill = sillProperties.Outside;
				}
				// Setting SelectedIndex can raise SelectedIndexChanged, which calls back into
				// UpdateDialogData(false); because the flag is already set, that nested call
				// returns NoUpdating at once.
				this.cboSelectSill.SelectedIndex = ((this.currentSill == sillProperties.Outside) ? 0 : 1);
				this.optSillType.CheckedIndex = (int)this.currentSill.Type;
				this.edtThickness.Value = this.currentSill.Thickness;
				this.edtExtendDepth.Value = this.currentSill.ExtendDepth;
				this.edtExtendLeft.Value = this.currentSill.ExtendLeft;
				this.edtExtendRight.Value = this.currentSill.ExtendRight;
				this.edtAngle.Value = this.currentSill.Angle;
				this.chkBottomUsesAngle.Checked = this.currentSill.BottomUsesAngle;
				this.chkFrontOrthogonalToTop.Checked = this.currentSill.FrontOrthogonalToTop;
				result = UpdateDialogDataResult.DialogUpdated;
			}
			this.UpdateControls(sillProperties);
			this.updatingDialogData = false;
			return result;
		}

		/// <summary>
		/// The material selectors are set up only when the properties hold at least two materials.
		/// The outside group is moved onto the inside group's location, so both share one spot and
		/// UpdateControls shows only one of them.
		/// </summary>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			SillProperties sillProperties = base.Data as SillProperties;
			if (sillProperties == null)
			{
				return;
			}
			if (((AECProperties)sillProperties).Materials.Count >= 2)
			{
				this.aecMaterialSelectorInside.InitializeSelection(((AECProperties)sillProperties).Materials, sillProperties.InsideMaterial);
				this.aecMaterialSelectorOutside.InitializeSelection(((AECProperties)sillProperties).Materials, sillProperties.OutsideMaterial);
			}
			this.grpMaterialOutside.Location = this.grpMaterialInside.Location;
			if (sillProperties.Inside != null)
			{
				this.textureTransformSelectorInside.TextureTransform = sillProperties.Inside.TextureTransform;
			}
			if (sillProperties.Outside != null)
			{
				this.textureTransformSelectorOutside.TextureTransform = sillProperties.Outside.TextureTransform;
			}
			base.OnInitDialogPage(sender, e);
		}

		private void InitializeControls()
		{
			this.InitializeComponent();
			// The numeric editors report through ValueChanging, so the preview can react while a
			// value is still being edited, not only after it is committed.
			this.optSillType.ValueChanged += base.OnVisualMediumSubParamChanged;
			this.chkBottomUsesAngle.CheckedChanged += base.OnVisualMediumSubParamChanged;
			this.chkFrontOrthogonalToTop.CheckedChanged += base.OnVisualMediumSubParamChanged;
			this.edtAngle.ValueChanging += base.OnVisualMediumSubParamChanged;
			this.edtExtendDepth.ValueChanging += base.OnVisualMediumSubParamChanged;
			this.edtExtendRight.ValueChanging += base.OnVisualMediumSubParamChanged;
			this.edtExtendLeft.ValueChanging += base.OnVisualMediumSubParamChanged;
			this.edtThickness.ValueChanging += base.OnVisualMediumSubParamChanged;
			this.aecMaterialSelectorInside.MaterialChanged += base.OnMaterialChanged;
			this.textureTransformSelectorInside.TextureTransformed += base.OnTextureTransformed;
			this.aecMaterialSelectorOutside.MaterialChanged += base.OnMaterialChanged;
			this.textureTransformSelectorOutside.TextureTransformed += base.OnTextureTransformed;
		}

		/// <summary>
		/// A Nonexisting sill type disables the angle panel and dimensions; BoxWithPointedEnd
		/// disables both angle check boxes. Each material group is enabled by its own sill's type
		/// but is visible only for the selected sill.
		/// </summary>
		private void UpdateControls(SillProperties properties)
		{
			this.DrawPreview(properties);
			if (this.currentSill != null)
			{
				this.pnlAngle.Enabled = (this.currentSill.Type != SillType.Nonexisting);
				this.grpDimensions.Enabled = this.pnlAngle.Enabled;
				this.chkFrontOrthogonalToTop.Enabled = (this.currentSill.Type != SillType.BoxWithPointedEnd);
				this.chkBottomUsesAngle.Enabled = this.chkFrontOrthogonalToTop.Enabled;
			}
			if (properties != null)
			{
				this.grpMaterialOutside.Enabled = (properties.Outside.Type != SillType.Nonexisting);
				this.grpMaterialInside.Enabled = (properties.Inside.Type != SillType.Nonexisting);
				if (this.currentSill != null)
				{
					this.grpMaterialOutside.Visible = (this.currentSill == properties.Outside);
					this.grpMaterialInside.Visible = (this.currentSill == properties.Inside);
				}
			}
		}

		/// <summary>
		/// Works in a square world whose side is the fixed 0.365 wall plus the depth of each
		/// existing sill, plus a 10% margin on each side. Example: outside depth 0.2 and inside
		/// depth 0.1 give 0.665, a margin of 0.0665, and a world size of 0.798.
		/// </summary>
		private void DrawPreview(SillProperties properties)
		{
            this.sketchSill.Clear(true);
			if (properties == null)
			{
				return;
			}
			double wallThickness = 0.365;
			double worldSize = wallThickness;
			if (properties.Outside.Type != SillType.Nonexisting)
			{
				worldSize += properties.Outside.ExtendDepth;
			}
			if (properties.Inside.Type != SillType.Nonexisting)
			{
				worldSize += properties.Inside.ExtendDepth;
			}
			double margin = worldSize / 10.0;
			worldSize += 2.0 * margin;
			sketchSill.WorldWidth = worldSize;
			sketchSill.WorldHeight = worldSize;
			Vector2List wallPoints = new Vector2List();
			// The wall starts at margin plus the inside sill depth, which leaves room on the left
			// for the inside sill. Its outer y comes from the control's height-to-width ratio, and
			// the other edge is fixed at 0.25.
			wallPoints.Add(new Vector2(margin + ((properties.Inside.Type != SillType.Nonexisting) ? properties.Inside.ExtendDepth : 0.0), 1.0 - (double)sketchSill.Height / (double)sketchSill.Width));
			wallPoints.Add(new Vector2(wallPoints[0].x + wallThickness, wallPoints[0].y));
			wallPoints.Add(new Vector2(wallPoints[1].x, 0.25));
			wallPoints.Add(new Vector2(wallPoints[0].x, 0.25));
			Poly2 polygon = new Poly2(wallPoints);
            var spwall = new SketchPolygon(this.sketchSill, polygon);
            spwall.Filling.FillStyle = Torvolio.CyGUI.Drawing.FillStyle.Hatched;
            spwall.Filling.HatchStyle = HatchStyle.LightDownwardDiagonal;
			this.sketchSill.AddPrimitive(spwall);
			Vector2List concretePoints = new Vector2List();
			double concreteWidth = 0.1;
			// Centres a 0.1-wide strip in the wall: with the wall starting at 0.1665, the left
			// edge is 0.1665 + 0.1825 - 0.05 = 0.299.
			double concreteLeft = wallPoints[0].x + wallThickness / 2.0 - concreteWidth / 2.0;
			concretePoints.Add(new Vector2(concreteLeft, wallPoints[2].y));
			concretePoints.Add(new Vector2(concreteLeft + concreteWidth, concretePoints[0].y));
			// The strip's far end is the world width scaled by the control's height/width ratio,
			// so it reaches the drawing's edge along y.
			concretePoints.Add(new Vector2(concretePoints[1].x, this.sketchSill.WorldWidth * (double)this.sketchSill.Height / (double)this.sketchSill.Width));
			concretePoints.Add(new Vector2(concretePoints[0].x, this.sketchSill.WorldWidth * (double)this.sketchSill.Height / (double)this.sketchSill.Width));
			polygon = new Poly2(concretePoints);
            var spconcrete = new SketchPolygon(this.sketchSill, polygon);
            spconcrete.Filling.FillStyle = Torvolio.CyGUI.Drawing.FillStyle.Solid;
			spconcrete.Filling.FillColor = System.Drawing.Color.Gray;
			spconcrete.ImageTiled = true;
			this.sketchSill.AddPrimitive(spconcrete);
			// The outside sill is drawn before the inside one, and each call returns at once for a
			// Nonexisting sill.
			this.DrawSill(concretePoints, wallPoints, true, properties.Outside);
			this.DrawSill(concretePoints, wallPoints, false, properties.Inside);
		}

		/// <summary>
		/// Sill length runs from the concrete strip's edge to the wall face on that side.
		/// Continuing the example, inside is 0.299 - 0.1665 = 0.1325 and outside is 0.5315 - 0.399
		/// = 0.1325; the two are equal because the strip is centred.
		/// </summary>
		private void DrawSill(Vector2List concretePoints, Vector2List wallPoints, bool outside, SillData sill)
		{
			if (sill.Type == SillType.Nonexisting)
			{
				return;
			}
			double length;
			if (outside)
			{
				length = wallPoints[1].x - concretePoints[1].x;
			}
			else
			{
				length = concretePoints[0].x - wallPoints[0].x;
			}
			Poly3 profile = sill.CreateProfile(length);
			if (outside)
			{
				// The outside profile is turned half a turn about the X axis so that it faces the
				// opposite way from the inside profile.
				profile.Rotate(Vector3.zeroVector, Vector3.unitX, System.Math.PI);
			}
			Poly2 profile2D = new Poly2(profile, CyMath.Util.AxisType.Z);
			if (!outside)
			{
				profile2D.Rotate(System.Math.PI / 2.0);
			}
			else
			{
				profile2D.Rotate(System.Math.PI / 2.0);
			}
			// Each profile is anchored at the concrete edge on its own side; concretePoints[1].y
			// equals the wall's 0.25 edge.
			profile2D.Translate(concretePoints[outside ? 1 : 0].x, concretePoints[1].y);

			var sketchPoly = new Poly2(profile2D);
            // The selected sill is filled red and the other light blue.
            var sillsketch = new SketchPolygon(sketchSill, sketchPoly)
                    {
                        Filling = {FillStyle = Torvolio.CyGUI.Drawing.FillStyle.Solid, FillColor = (currentSill == sill ? System.Drawing.Color.Red : System.Drawing.Color.LightBlue)},
                        ImageTiled = true
                    };

            if (sill.Type == SillType.BoxWithPointedEnd)
			{
				sillsketch.LineProps.Width = 2f;
				if (this.currentSill == sill)
				{
					sillsketch.LineProps.LineColor = System.Drawing.Color.Red;
				}
			}
			// The polygon is linked to combo box entry 0 (outside) or 1 (inside).
			this.sketchSill.AddPrimitive(sillsketch, this.cboSelectSill, outside ? 0 : 1);
			if (currentSill == sill)
			{
			    // The angle marker is drawn only for the selected sill, at the profile's height
			    // above the strip's base; for BoxWithPointedEnd the sill thickness is subtracted
			    // from that height first.
			    double height = profile2D.GetPointMax(AxisType.Y).y - profile2D.GetPointMin(AxisType.Y).y;
				if (sill.Type == SillType.BoxWithPointedEnd)
				{
					height -= sill.Thickness;
				}
				Vector2 refPoint = outside ? new Vector2(concretePoints[1].x, concretePoints[0].y + height) : new Vector2(concretePoints[0].x, concretePoints[0].y + height);
                var msrangle = new SketchMeasureAngle(this.sketchSill, refPoint, -sill.Angle);
                // The offset and turning direction are mirrored between the two sides so that each
                // marker opens away from the wall.
                msrangle.Offset = outside ? new Vector2(5.0, -5.0) : new Vector2(-5.0, -5.0);
				msrangle.Alignment = AngleAlignment.DOWN;
				msrangle.Direction = (outside ? MoveDirection.CounterClockWise : MoveDirection.ClockWise);
				this.sketchSill.AddPrimitive(msrangle, this.edtAngle);
			}
		}

		/// <summary>
		/// Switches currentSill to the newly chosen sill and then reloads the editors from it.
		/// </summary>
		private void cboSelectSill_SelectedIndexChanged(object sender, EventArgs e)
		{
			SillProperties sillProperties = base.Data as SillProperties;
			if (sillProperties == null)
			{
				return;
			}
			this.currentSill = ((this.cboSelectSill.SelectedIndex == 0) ? sillProperties.Outside : sillProperties.Inside);
			this.UpdateDialogData(false);
		}

		/// <summary>
		/// Sets editor limits: the angle runs from π/2 (shown as 90°) to 3.0543 rad, shown in
		/// degrees; thickness runs from 0.001 to 1; extend depth goes up to 1; left and right
		/// extensions go up to 3. The three option items, in order, map to SillType values through
		/// CheckedIndex.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SillPropertiesPage));
			Infragistics.Win.ValueListItem valueListItem = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
			this.cboSelectSill = new ComboBox();
			this.grpMaterialInside = new Infragistics.Win.Misc.UltraGroupBox();
			this.aecMaterialSelectorInside = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.textureTransformSelectorInside = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.sketchSill = new SketchDynamic();
			this.grpAppearance = new Infragistics.Win.Misc.UltraGroupBox();
			this.optSillType = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.pnlAngle = new Panel();
			this.chkBottomUsesAngle = new CheckBox();
			this.chkFrontOrthogonalToTop = new CheckBox();
			this.lblAngle = new Label();
			this.edtAngle = new NumericEditor();
			this.grpDimensions = new Infragistics.Win.Misc.UltraGroupBox();
			this.lblExtendRight = new Label();
			this.lblExtendLeft = new Label();
			this.lblExtend = new Label();
			this.lblThickness = new Label();
			this.edtExtendDepth = new NumericEditor();
			this.edtExtendRight = new NumericEditor();
			this.edtExtendLeft = new NumericEditor();
			this.edtThickness = new NumericEditor();
			this.grpMaterialOutside = new Infragistics.Win.Misc.UltraGroupBox();
			this.aecMaterialSelectorOutside = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.textureTransformSelectorOutside = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			((System.ComponentModel.ISupportInitialize)(this.grpMaterialInside)).BeginInit();
			this.grpMaterialInside.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorInside)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpAppearance)).BeginInit();
			this.grpAppearance.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.optSillType)).BeginInit();
			this.pnlAngle.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtAngle)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).BeginInit();
			this.grpDimensions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtExtendDepth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.edtExtendRight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.edtExtendLeft)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.edtThickness)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpMaterialOutside)).BeginInit();
			this.grpMaterialOutside.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorOutside)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			base.SuspendLayout();
			this.cboSelectSill.DropDownStyle = ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboSelectSill, "cboSelectSill");
			this.cboSelectSill.Items.AddRange(new object[]
			{
				resources.GetString("cboSelectSill.Items"),
				resources.GetString("cboSelectSill.Items1")
			});
			this.cboSelectSill.Name = "cboSelectSill";
			this.cboSelectSill.SelectedIndexChanged += this.cboSelectSill_SelectedIndexChanged;
			this.grpMaterialInside.Controls.Add(this.aecMaterialSelectorInside);
			this.grpMaterialInside.Controls.Add(this.textureTransformSelectorInside);
			resources.ApplyResources(this.grpMaterialInside, "grpMaterialInside");
			this.grpMaterialInside.Name = "grpMaterialInside";
			resources.ApplyResources(this.aecMaterialSelectorInside, "aecMaterialSelectorInside");
			this.aecMaterialSelectorInside.Name = "aecMaterialSelectorInside";
			resources.ApplyResources(this.textureTransformSelectorInside, "textureTransformSelectorInside");
			this.textureTransformSelectorInside.Name = "textureTransformSelectorInside";
			this.textureTransformSelectorInside.TextureTransform = null;
			resources.ApplyResources(this.sketchSill, "sketchSill");
			this.sketchSill.BackColor = System.Drawing.Color.White;
			this.sketchSill.DecimalPlaces = 4;
			this.sketchSill.Name = "sketchSill";
			this.sketchSill.VirtualSize = new System.Drawing.Size(240, 318);
			this.grpAppearance.Controls.Add(this.optSillType);
			this.grpAppearance.Controls.Add(this.pnlAngle);
			resources.ApplyResources(this.grpAppearance, "grpAppearance");
			this.grpAppearance.Name = "grpAppearance";
			this.grpAppearance.UseMnemonic = false;
			this.optSillType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem.DataValue = "Default Item";
			resources.ApplyResources(valueListItem, "valueListItem1");
			valueListItem2.DataValue = "ValueListItem1";
			resources.ApplyResources(valueListItem2, "valueListItem2");
			valueListItem3.DataValue = "ValueListItem2";
			resources.ApplyResources(valueListItem3, "valueListItem3");
			this.optSillType.Items.AddRange(new Infragistics.Win.ValueListItem[]
			{
				valueListItem,
				valueListItem2,
				valueListItem3
			});
			this.optSillType.ItemSpacingHorizontal = 25;
			resources.ApplyResources(this.optSillType, "optSillType");
			this.optSillType.Name = "optSillType";
			this.pnlAngle.Controls.Add(this.chkBottomUsesAngle);
			this.pnlAngle.Controls.Add(this.chkFrontOrthogonalToTop);
			this.pnlAngle.Controls.Add(this.lblAngle);
			this.pnlAngle.Controls.Add(this.edtAngle);
			resources.ApplyResources(this.pnlAngle, "pnlAngle");
			this.pnlAngle.Name = "pnlAngle";
			resources.ApplyResources(this.chkBottomUsesAngle, "chkBottomUsesAngle");
			this.chkBottomUsesAngle.Name = "chkBottomUsesAngle";
			resources.ApplyResources(this.chkFrontOrthogonalToTop, "chkFrontOrthogonalToTop");
			this.chkFrontOrthogonalToTop.Name = "chkFrontOrthogonalToTop";
			resources.ApplyResources(this.lblAngle, "lblAngle");
			this.lblAngle.Name = "lblAngle";
			this.edtAngle.BackColor = System.Drawing.Color.Transparent;
			this.edtAngle.LabelVisibility = LabelVisibility.Hidden;
			resources.ApplyResources(this.edtAngle, "edtAngle");
			this.edtAngle.MaxValue = 3.0543;
			this.edtAngle.MinValue = 1.5708;
			this.edtAngle.Name = "edtAngle";
			this.edtAngle.Value = 1.5708;
			this.edtAngle.ValueType = NumericValueType.Degree;
			this.grpDimensions.Controls.Add(this.lblExtendRight);
			this.grpDimensions.Controls.Add(this.lblExtendLeft);
			this.grpDimensions.Controls.Add(this.lblExtend);
			this.grpDimensions.Controls.Add(this.lblThickness);
			this.grpDimensions.Controls.Add(this.edtExtendDepth);
			this.grpDimensions.Controls.Add(this.edtExtendRight);
			this.grpDimensions.Controls.Add(this.edtExtendLeft);
			this.grpDimensions.Controls.Add(this.edtThickness);
			resources.ApplyResources(this.grpDimensions, "grpDimensions");
			this.grpDimensions.Name = "grpDimensions";
			resources.ApplyResources(this.lblExtendRight, "lblExtendRight");
			this.lblExtendRight.Name = "lblExtendRight";
			resources.ApplyResources(this.lblExtendLeft, "lblExtendLeft");
			this.lblExtendLeft.Name = "lblExtendLeft";
			resources.ApplyResources(this.lblExtend, "lblExtend");
			this.lblExtend.Name = "lblExtend";
			resources.ApplyResources(this.lblThickness, "lblThickness");
			this.lblThickness.Name = "lblThickness";
			resources.ApplyResources(this.edtExtendDepth, "edtExtendDepth");
			this.edtExtendDepth.BackColor = System.Drawing.Color.Transparent;
			this.edtExtendDepth.LabelVisibility = LabelVisibility.Hidden;
			this.edtExtendDepth.MaxValue = 1.0;
			this.edtExtendDepth.Name = "edtExtendDepth";
			this.edtExtendDepth.Value = 1.0;
			this.edtExtendDepth.ValueType = NumericValueType.Length;
			resources.ApplyResources(this.edtExtendRight, "edtExtendRight");
			this.edtExtendRight.BackColor = System.Drawing.Color.Transparent;
			this.edtExtendRight.LabelVisibility = LabelVisibility.Hidden;
			this.edtExtendRight.MaxValue = 3.0;
			this.edtExtendRight.Name = "edtExtendRight";
			this.edtExtendRight.Value = 1.0;
			this.edtExtendRight.ValueType = NumericValueType.Length;
			resources.ApplyResources(this.edtExtendLeft, "edtExtendLeft");
			this.edtExtendLeft.BackColor = System.Drawing.Color.Transparent;
			this.edtExtendLeft.LabelVisibility = LabelVisibility.Hidden;
			this.edtExtendLeft.MaxValue = 3.0;
			this.edtExtendLeft.Name = "edtExtendLeft";
			this.edtExtendLeft.Value = 1.0;
			this.edtExtendLeft.ValueType = NumericValueType.Length;
			resources.ApplyResources(this.edtThickness, "edtThickness");
			this.edtThickness.BackColor = System.Drawing.Color.Transparent;
			this.edtThickness.LabelVisibility = LabelVisibility.Hidden;
			this.edtThickness.MaxValue = 1.0;
			this.edtThickness.MinValue = 0.001;
			this.edtThickness.Name = "edtThickness";
			this.edtThickness.Value = 1.0;
			this.edtThickness.ValueType = NumericValueType.Length;
			this.grpMaterialOutside.Controls.Add(this.aecMaterialSelectorOutside);
			this.grpMaterialOutside.Controls.Add(this.textureTransformSelectorOutside);
			resources.ApplyResources(this.grpMaterialOutside, "grpMaterialOutside");
			this.grpMaterialOutside.Name = "grpMaterialOutside";
			resources.ApplyResources(this.aecMaterialSelectorOutside, "aecMaterialSelectorOutside");
			this.aecMaterialSelectorOutside.Name = "aecMaterialSelectorOutside";
			resources.ApplyResources(this.textureTransformSelectorOutside, "textureTransformSelectorOutside");
			this.textureTransformSelectorOutside.Name = "textureTransformSelectorOutside";
			this.textureTransformSelectorOutside.TextureTransform = null;
			base.Controls.Add(this.grpMaterialOutside);
			base.Controls.Add(this.grpMaterialInside);
			base.Controls.Add(this.sketchSill);
			base.Controls.Add(this.grpAppearance);
			base.Controls.Add(this.grpDimensions);
			base.Controls.Add(this.cboSelectSill);
			this.Name = "SillPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.grpMaterialInside)).EndInit();
			this.grpMaterialInside.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorInside)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpAppearance)).EndInit();
			this.grpAppearance.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.optSillType)).EndInit();
			this.pnlAngle.ResumeLayout(false);
			this.pnlAngle.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtAngle)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).EndInit();
			this.grpDimensions.ResumeLayout(false);
			this.grpDimensions.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtExtendDepth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.edtExtendRight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.edtExtendLeft)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.edtThickness)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpMaterialOutside)).EndInit();
			this.grpMaterialOutside.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelectorOutside)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			base.ResumeLayout(false);
		}

	    /// <summary>
	    /// The inside and outside material selectors and texture selectors mirror each other, and
	    /// each pair is wired to the same base handlers.
	    /// </summary>
	    private CaltaRa.Materials.AECMaterialSelector aecMaterialSelectorInside;
	    private CyCore.Graphics3D.TextureTransformSelector textureTransformSelectorInside;
	    private SketchDynamic sketchSill;
	    private Infragistics.Win.Misc.UltraGroupBox grpAppearance;
	    private Infragistics.Win.UltraWinEditors.UltraOptionSet optSillType;
	    private Panel pnlAngle;
	    private CheckBox chkBottomUsesAngle;
	    private CheckBox chkFrontOrthogonalToTop;
	    private Label lblAngle;
	    private NumericEditor edtAngle;
	    private Infragistics.Win.Misc.UltraGroupBox grpDimensions;
	    private Label lblExtendRight;
	    private Label lblExtendLeft;
	    private Label lblExtend;
	    private Label lblThickness;
	    private NumericEditor edtExtendDepth;
	    private NumericEditor edtExtendRight;
	    private NumericEditor edtExtendLeft;
	    private NumericEditor edtThickness;
	    private Infragistics.Win.Misc.UltraGroupBox grpMaterialOutside;
	    private CaltaRa.Materials.AECMaterialSelector aecMaterialSelectorOutside;
	    private CyCore.Graphics3D.TextureTransformSelector textureTransformSelectorOutside;
	}
}
