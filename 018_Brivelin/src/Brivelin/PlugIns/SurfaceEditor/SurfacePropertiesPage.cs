/*
 * Edits a surface's size, thickness, offset, per-contour borders and opening flags in a dialog
 * page, and draws a 2D preview of the surface and its openings together with the computed area.
 * UpdateDialogData moves values between the editors and the SurfaceProperties held in Data, in
 * either direction, and then calls ShowPreview to rebuild the sketch. ShowPreview flattens the
 * parent BaseSurface's contours into the plane of the first one and adds sketch polygons in a
 * fixed order. That order is used both to highlight the contour picked in the combo box and, in
 * the mouse handler, to map a clicked polygon back to a combo index. The shared updatingDialogData
 * flag keeps UpdateDialogData from running again while it or OnInitDialogPage is filling the
 * controls.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Surfaces;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SurfaceEditor;
using CyGUI = Torvolio.CyGUI;
using ResourceHelper = Torvolio.PlugIns.SurfaceEditor.ResourceHelper;
using SurfaceContour = Torvolio.CaltaRa.Elements.Surfaces.SurfaceContour;

namespace Brivelin.PlugIns.SurfaceEditor
{
    /// <summary>
    /// Combo index k selects surfaceProperties.Contours[k]: index 0 is the main surface and index k
    /// of 1 or more is opening number k, so that list must stay aligned with the contours of the
    /// parent surface.
    /// </summary>
    public class SurfacePropertiesPage : CyUserDialogPage
    {
        #region Variables

        /// <summary>
        /// Taken from Data in OnInitDialogPage; every read and write of values goes through it, and
        /// UpdateDialogData reports Invalid while it is null.
        /// </summary>
        private SurfaceProperties surfaceProperties;
        private GroupBox grpName;
        /// <summary>
        /// Designer component container, disposed with the page in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private Label lblHeight;
        private Label lblThickness;
        private Label lblWidth;
        private NumericEditor numHeight;
        private NumericEditor numThickness;
        private GroupBox grpSize;
        private Label lblLowerBorder;
        private NumericEditor numLeftBorder;
        private Label lblRightBorder;
        private Label lblUpperBorder;
        private NumericEditor numLowerBorder;
        private NumericEditor numRightBorder;
        private Label blbLeftBorder;
        private CheckBox chkCreateOpening;
        /// <summary>
        /// Preview canvas that ShowPreview clears and refills on every call; the index arithmetic
        /// in the click handler and in the highlight depends on the order its primitives are added.
        /// </summary>
        private SketchDynamic sketchDynamic;
        private Label lblSurfacePoly;
        private NumericEditor numOffset;
        private ComboBox cboPolyType;
        private GroupBox grpSurfaceSettings;
        private NumericEditor numWidth;
        private Torvolio.CaltaRa.Materials.AECMaterialSelector aecMaterialSelector;
        private TextureTransformSelector textureTransformSelector;
        private Label lblTranslation;
        /// <summary>
        /// When checked, Border_ValueChanged copies any border edit to the other three border
        /// editors, and UpdateDialogData enables numUniformBorder.
        /// </summary>
        private CheckBox chkUniformBorder;
        private NumericEditor numUniformBorder;
        private Label lblArea;
        /// <summary>
        /// Shows the net area computed at the end of ShowPreview.
        /// </summary>
        private NumericEditor numArea;
        private Button btnAdjustBase;
        private NumericEditor numUpperBorder;

        #endregion

        #region Constructor/Destructor

        public SurfacePropertiesPage()
            : this(false)
        {

        }

        /// <summary>
        /// With preInitialize set, only the size and caption are read from the resources and
        /// InitializeComponent is skipped, so no child control exists on such a page.
        /// </summary>
        public SurfacePropertiesPage(bool preInitialize)
            : base()
        {
            if (preInitialize)
            {
                this.preInitialized = true;
                System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SurfacePropertiesPage));
                this.preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
                this.preInitText = resources.GetString("$this.Text");
                return;
            }

            this.InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Members

        #region Events

		/// <summary>
		/// Binds the page to Data and fills the combo box before the base initialisation runs.
		/// updatingDialogData stays true meanwhile, so setting SelectedIndex, which raises
		/// Contour_ValueChanged, makes UpdateDialogData return None instead of loading values into
		/// the editors.
		/// </summary>
		protected override void OnInitDialogPage(Object sender, CyInitDialogEventArgs e)
        {
            this.updatingDialogData = true;
            this.surfaceProperties = this.Data as SurfaceProperties;
            // Returns before the flag is cleared, so UpdateDialogData keeps returning None for
            // this page.
            if (this.surfaceProperties == null)
                return;
            BaseSurface surface = this.Data.Parent as BaseSurface;
            // Properties without a parent surface get a BaseSurface built from them, so the
            // preview still has contours to draw; the per-contour settings group is disabled in
            // that case.
            if (surface == null)
            {
                surface = new BaseSurface(this.surfaceProperties);
                this.Data.Parent = surface;
                this.grpSurfaceSettings.Enabled = false;
            }
            // Entries are the main surface, then one opening per further contour of the first
            // surface contour, numbered from 1; for example, three contours give main, opening 1
            // and opening 2.
            this.cboPolyType.Items.Add(ResourceHelper.GetString("strMainSurface"));
            for (int cn = 1; cn < surface.Contours[0].Contours.Count; cn++)
                this.cboPolyType.Items.Add(ResourceHelper.GetString("strOpening") + " " + cn.ToString());
            this.cboPolyType.SelectedIndex = (surface.Contours[0].Contours.Count > 0 ? 0 : -1);

            Poly3 mainPoly = new Poly3(surface.Contours[0][0]);
            mainPoly.Transform(surface.Contours[0][0].GetPolygonPlane().CreateInverseMatrix());
            mainPoly.Closed = true;

            // Only the first material and the first texture transform are shown; empty lists leave
            // the selectors as the designer set them.
            if (this.surfaceProperties.Materials.Count > 0)
                this.aecMaterialSelector.InitializeSelection(this.surfaceProperties.Materials, 0);

            if (this.surfaceProperties.TextureTransformList.Count > 0)
                this.textureTransformSelector.TextureTransform = this.surfaceProperties.TextureTransformList[0];

            this.updatingDialogData = false;

            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// With updateDialogData true the editor values are written into surfaceProperties and
        /// Changed is returned; with false the editors are loaded from it and Loaded is returned.
        /// None comes back while another update is running, Invalid when there are no properties or
        /// no parent surface, and Unchanged if the body threw, since the exception is only logged.
        /// Every call that gets past the guards redraws the preview.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (this.updatingDialogData)
                return UpdateDialogDataResult.None;

            if (this.surfaceProperties == null)
                return UpdateDialogDataResult.Invalid;

            UpdateDialogDataResult result = UpdateDialogDataResult.Unchanged;

            if (!(this.Data.Parent is BaseSurface))
                return UpdateDialogDataResult.Invalid;

            // Set before any editor is touched, so any event raised while editors are assigned
            // that calls back into this method gets None.
            this.updatingDialogData = true;

            try
            {
                if (updateDialogData) //Apply the settings on the surface
                {
                    this.surfaceProperties.Width = this.numWidth.Value;
                    this.surfaceProperties.Height = this.numHeight.Value;
                    this.surfaceProperties.Thickness = this.numThickness.Value;

                    // Border values belong to the contour selected in the combo box; index 0 is
                    // the main surface, whose Create flag is never written here.
                    if (this.cboPolyType.SelectedIndex > -1 && this.surfaceProperties.Contours.Count > 0)
                    {
                        this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].LeftBorder = this.numLeftBorder.Value;
                        this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].RightBorder = this.numRightBorder.Value;
                        this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].UpperBorder = this.numUpperBorder.Value;
                        this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].LowerBorder = this.numLowerBorder.Value;
                        this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].IsUniformBorder = this.chkUniformBorder.Checked;
                        if (this.cboPolyType.SelectedIndex > 0)
                            this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].Create = this.chkCreateOpening.Checked;
                    }

                    this.surfaceProperties.Offset = this.numOffset.Value;
                    result = UpdateDialogDataResult.Changed;
                }
                else //Load the settings from the surface
                {
                    this.numWidth.Value = this.surfaceProperties.Width;
                    this.numHeight.Value = this.surfaceProperties.Height;
                    this.numThickness.Value = this.surfaceProperties.Thickness;
                    this.numOffset.Value = this.surfaceProperties.Offset;

                    // Loading mirrors the write branch, again leaving the Create box untouched for
                    // the main surface.
                    if (this.cboPolyType.SelectedIndex > -1 && this.surfaceProperties.Contours.Count > 0)
                    {
                        this.numLeftBorder.Value = this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].LeftBorder;
                        this.numRightBorder.Value = this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].RightBorder;
                        this.numUpperBorder.Value = this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].UpperBorder;
                        this.numLowerBorder.Value = this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].LowerBorder;
                        this.chkUniformBorder.Checked = this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].IsUniformBorder;
                        if (this.cboPolyType.SelectedIndex > 0)
                            this.chkCreateOpening.Checked = this.surfaceProperties.Contours[this.cboPolyType.SelectedIndex].Create;
                    }

                    result = UpdateDialogDataResult.Loaded;
                }

            }
            catch (Exception ex)
            {
                Logging.Log(this, "UpdateDialogData", ex, LoggingType.Error);
            }
            finally
            {
                // Cleared in finally so that an exception cannot leave the page stuck returning
                // None.
                this.updatingDialogData = false;
            }

            this.ShowPreview();
            // Also enabled when nothing is selected (index -1); only the main surface disables it.
            this.chkCreateOpening.Enabled = (this.cboPolyType.SelectedIndex != 0);
            this.numUniformBorder.Enabled = this.chkUniformBorder.Checked;

            return result;
        }

        /// <summary>
        /// Maps a clicked preview polygon to a combo index, using the primitive order built in
        /// ShowPreview: the background fill, then n reloaded contours, then n-1 drawn openings,
        /// which is 2n items for n contours. Setting SelectedIndex then reloads the editors through
        /// Contour_ValueChanged.
        /// </summary>
        private void sketchDynamic_MouseClick(object sender, MouseEventArgs e)
        {
            if (this.surfaceProperties != null)
            {
                SketchItem item = this.sketchDynamic.FindSketchItem(e.X, e.Y);
                if (item == null)
                    return;

                SketchItemList items = this.sketchDynamic.GetPrimitives();
                int number = items.IndexOf(item);
                // Position 0 is the filled outline behind everything and selects nothing.
                if (number < 1)
                    return;

                if (number == 1)
                {
                    this.cboPolyType.SelectedIndex = 0;
                    return;
                }

                // z is n-1. Example with n = 3 (6 items): position 5, the second drawn opening,
                // has 4 > 2, so it becomes 5-2 = 3 and then 2; position 3, the reloaded contour of
                // opening 2, has 2 not > 2, so it becomes 2.
                int z = items.Count / 2 - 1;
                if (number - 1 > z)
                    number -= z; //Top view - if the poly is over half the list found, we found the top end

                number--;

                this.cboPolyType.SelectedIndex = number;
            }
        }

        /// <summary>
        /// Rebuilds the whole sketch from copies of the parent surface's contours made with
        /// CopyValuesTo; all transforms below act on those copies.
        /// </summary>
        private void ShowPreview()
        {
            this.sketchDynamic.ItemList.Clear();
            BaseSurface surface = this.Data.Parent as BaseSurface;
            if (surface == null)
                return;

            Poly3ExList preview = new Poly3ExList();
            foreach (Poly3Ex ex in surface.Contours)
            {
                Poly3Ex poly = new Poly3Ex();
                ex.CopyValuesTo(poly);
                preview.Add(poly);
            }
            List<SketchPolygon> surfaces = new List<SketchPolygon>();

            // The inverse of the first contour's plane matrix moves every copy into that plane's
            // local frame, so the z coordinate can be dropped below to get 2D outlines.
            Matrix4 plm = preview[0].GetPolygonPlane().CreateInverseMatrix();
            foreach (Poly3Ex poly in preview)
            {
                poly.Transform(plm);
            }

            BBox3 bb = preview.GetBBox();
            // A surface with Direction -1 is turned 180 degrees about Z around its box centre. The
            // box minimum is then moved to the origin, so later sizes can be read from bb.max
            // alone.
            if (surface.Direction == -1)
            {
                preview.Rotate(bb.GetCenter(), Vector3.unitZ, Util.DegreesToRadians(180));
            }
            preview.Translate(new Vector3(-bb.min.x, -bb.min.y, 0));

            bb = preview.GetBBox();

            Poly2ExList drawings = new Poly2ExList();
            for (int i2 = 0; i2 < preview.Count; i2++)
            {
                Poly2Ex poly = new Poly2Ex();
                foreach (Poly3 p3 in preview[i2].Contours)
                {
                    Poly2 p2 = new Poly2();
                    foreach (Vector3 pv in p3.Points)
                    {
                        p2.Points.Add(new Vector2(pv.x, pv.y));
                    }
                    p2.Closed = true;
                    poly.AddContour(p2);
                }
                drawings.Add(poly);
            }

            BBox2 bb2 = drawings[0].GetBBox();
            double extW = (bb2.max.x - bb2.min.x) / 30; //Numbers will show
            double extH = (bb2.max.y - bb2.min.y) / 30;
            // A margin of 1/30 of each extent is added to the world size, and half of it is
            // shifted in on each side; for example, a 300 by 200 outline gets a world of 310 by
            // about 206.7 and a shift of 5 by about 3.3.
            this.sketchDynamic.WorldWidth = bb2.max.x - bb2.min.x + extW;
            this.sketchDynamic.WorldHeight = bb2.max.y - bb2.min.y + extH;

            preview.Translate(new Vector3(extW / 2, extH / 2, 0));
            drawings.Translate(new Vector3(extW / 2, extH / 2, 0));

            // The first item is the outline of the first drawn contour, filled light gray. The
            // loop below adds one drawn polygon per opening: gray outline when its Create flag is
            // off, light blue fill when it is on, with the same contour number used as the index
            // into surfaceProperties.Contours.
            SketchPolygon sp = new SketchPolygon(this.sketchDynamic, drawings[0][0]);
            sp.Filling.FillStyle = CyGUI.Drawing.FillStyle.Solid;
            sp.Filling.FillColor = Color.LightGray;

            surfaces.Add(sp);

            for (int i2 = 1; i2 < drawings[0].Contours.Count; i2++)
            {
                Poly2 poly = drawings[0][i2];
                SketchPolygon osp = new SketchPolygon(this.sketchDynamic, poly);
                if (!this.surfaceProperties.Contours[i2].Create)
                {
                    osp.Filling.BackColor = Color.Transparent;
                    osp.Filling.FillStyle = CyGUI.Drawing.FillStyle.Clear;
                    osp.LineProps.LineColor = Color.Gray;
                }
                else
                {
                    osp.LineProps.LineColor = Color.Black;
                    osp.Filling.FillStyle = CyGUI.Drawing.FillStyle.Solid;
                    osp.Filling.FillColor = Color.LightBlue;
                }

                surfaces.Add(osp);
            }

            // Each contour is recomputed by SurfaceEditor.ibReload from a copy of its property
            // contour with Inverted forced false; without property contours, a contour made from
            // Guid.Empty is used. The main result is inserted at position 1 and opening i at 1+i,
            // which places all reloaded contours between the background fill and the drawn
            // openings.
            for (int i = 0; i < preview[0].Contours.Count; i++)
            {
                SurfaceContour orig;
                if (this.surfaceProperties.Contours.Count > 0)
                    orig = new SurfaceContour(this.surfaceProperties.Contours[i]);
                else
                    orig = new SurfaceContour(Guid.Empty);
                orig.Inverted = false;
                Poly3 poly = SurfaceEditor.ibReload(orig, preview, i);
                Poly2 polyView = new Poly2();
                foreach (Vector3 p in poly.Points)
                    polyView.Points.Add(new Vector2(p.x, p.y));
                if (i == 0)
                {
                    SketchPolygon spr = new SketchPolygon(this.sketchDynamic, polyView);
                    // A texture is drawn only when the material names a base texture; scale,
                    // translation and rotation come from the first texture transform, so that list
                    // must not be empty here.
                    if (this.surfaceProperties.Material.VisuMaterial.BaseTexture != null && !string.IsNullOrEmpty(this.surfaceProperties.Material.VisuMaterial.BaseTexture.Name))
                    {
                        Vector3 scaling = new Vector3();
                        Vector3 translation = new Vector3();
                        Vector3 rotation = new Vector3();
                        Vector3 shearing = new Vector3();

                        Matrix4.Decompose(this.surfaceProperties.TextureTransformList[0].Matrix, scaling, translation, rotation, shearing);
                        spr.ImageRotation = rotation.z;

						ITexture image = SceneManager.LoadTexture(this.surfaceProperties.Material.VisuMaterial.BaseTexture.Name);
						Bitmap tex;
						// If the texture cannot be loaded, a blank 10 by 10 bitmap is tiled
						// instead.
						if (image != null)
							tex = image.CreateBitmap();
						else
							tex = new Bitmap(10, 10);

                        int texWidth;
                        int texHeight;
                        // Tile size in pixels is the pixels per world unit along the longer side
                        // of the box times the world size of one tile (1/scaling); the other side
                        // follows from the scale ratio. Example: 600 usable pixels and bb.max.x =
                        // 300 give 2 px per unit, and with scaling 1/300 by 1/200 the tile is 600
                        // by 400 pixels.
                        if (bb.Width > bb.Height)
                        {
                            texWidth = Util.RoundToInt(((double)this.sketchDynamic.Width - this.sketchDynamic.BaseSketch.Transformation.OffsetX * 2 - 4) / bb.max.x * (1 / scaling.x));
                            texHeight = Util.RoundToInt(texWidth / (1 / scaling.x) * (1 / scaling.y));
                        }
                        else
                        {
                            texHeight = Util.RoundToInt(((double)this.sketchDynamic.Height - this.sketchDynamic.BaseSketch.Transformation.OffsetY * 2 - 4) / (bb.max.y + 0.2) * (1 / scaling.y));
                            texWidth = Util.RoundToInt(texHeight / (1 / scaling.x) * (1 / scaling.y));
                        }

                        // Translation is a fraction of one tile and is turned into a pixel offset;
                        // a size that rounds to zero or below skips the image.
                        if (texWidth > 0 && texHeight > 0)
                        {
                            spr.ImageOffsetX = translation.x * texWidth;
                            spr.ImageOffsetY = translation.y * texHeight;
                            Bitmap resized = new Bitmap(texWidth, texHeight);
                            Graphics iGraph = Graphics.FromImage(resized);
                            iGraph.InterpolationMode = InterpolationMode.HighQualityBilinear;
                            iGraph.DrawImage(tex, 0, 0, resized.Width, resized.Height);
                            iGraph.Dispose();

                            spr.ImageTiled = true;
                            spr.Filling.Image = resized;
                        }
                    }

                    spr.LineProps.Width = 1;
                    surfaces.Insert(1, spr);
                }
                else
                {
                    SketchPolygon spr = new SketchPolygon(this.sketchDynamic, polyView);
                    if (!this.surfaceProperties.Contours[i].Create)
                    {
                        spr.Filling.BackColor = Color.Transparent;
                        spr.Filling.FillStyle = CyGUI.Drawing.FillStyle.Clear;
                        spr.LineProps.LineColor = Color.Gray;
                    }
                    else
                    {
                        spr.LineProps.LineColor = Color.Black;
                        spr.Filling.FillStyle = CyGUI.Drawing.FillStyle.Solid;
                        spr.Filling.FillColor = Color.LightGray;
                    }
                    spr.LineProps.Width = 1;
                    surfaces.Insert(1 + i, spr);
                }
            }

            foreach (SketchPolygon spr in surfaces)
            {
                this.sketchDynamic.AddPrimitive(spr);
            }

            // Highlights the selected contour k: ItemList[k+1] is its reloaded polygon, and
            // ItemList[k+n], with n half the item count, is the matching drawn opening for k of 1
            // or more.
            int index = this.cboPolyType.SelectedIndex + 1;
            this.sketchDynamic.ItemList[index].Element.LineProps.LineColor = Color.Red;
            this.sketchDynamic.ItemList[index + this.sketchDynamic.ItemList.Count / 2 - 1].Element.LineProps.LineColor = Color.Red;
            this.sketchDynamic.Refresh();


            // Net area starts from the reloaded main outline in surfaces[1]. An opening with
            // Create on counts its points inside that outline: with none inside it is ignored,
            // with some inside it is clipped off the outline polygon, and with all inside its area
            // is subtracted. Later tests use only polys[0] of the current result. Example: a 300
            // by 200 outline with a fully inside 100 by 50 opening shows 60000 - 5000 = 55000.
            double openings = 0;
            Poly2List polys = new Poly2List();
            polys.Add(surfaces[1].Polygon);
            for (int i = 1; i < this.surfaceProperties.Contours.Count; i++)
            {
                int subPolys = 0;

                //Do not clip outside the first polygon.
                if (this.surfaceProperties.Contours[i].Create)
                {
                    for (int j = 0; j < surfaces[i + 1].Polygon.Points.Count; j++)
                    {
                        Vector2 pP = surfaces[i + 1].Polygon.Points[j];
                        if (polys[0].IsPointInside(pP, true, true))
                            subPolys++;
                    }
                }
                if (subPolys != 0) //Every point outside the wall removes the polygon
                {
                    if (subPolys < surfaces[i + 1].Polygon.Points.Count)
                        polys = Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference, polys[0], surfaces[i + 1].Polygon);
                    else
                        openings -= surfaces[i + 1].Polygon.Area;
                }
            }

            double area = 0;
            foreach (Poly2 p in polys)
            {
                area += p.Area;
            }
            this.numArea.Value = Util.Round(area + openings, 2);
        }

        /// <summary>
        /// Draws the preview once the base post-initialisation has run, in addition to the redraws
        /// done by UpdateDialogData.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();
            this.ShowPreview();
        }

        /// <summary>
        /// Handles the combo box's SelectedIndexChanged: loads the newly selected contour's borders
        /// into the editors, which also redraws the preview and its highlight.
        /// </summary>
        private void Contour_ValueChanged(object sender, EventArgs e)
        {
            this.UpdateDialogData(false);
        }

        /// <summary>
        /// Handles both ValueChanging and ValueChanged of the four border editors. With uniform
        /// borders on, the sender's value is copied to the other three before the page-changed
        /// notification is raised with the original sender.
        /// </summary>
        private void Border_ValueChanged(object sender, EventArgs e)
        {
            NumericEditor ne = sender as NumericEditor;
            if (ne != null) //Set the other border fields when the uniform border checkbox is on
            {
                if (this.chkUniformBorder.Checked)
                {
                    if (ne != this.numLeftBorder)
                        this.numLeftBorder.Value = ne.Value;
                    if (ne != this.numRightBorder)
                        this.numRightBorder.Value = ne.Value;
                    if (ne != this.numUpperBorder)
                        this.numUpperBorder.Value = ne.Value;
                    if (ne != this.numLowerBorder)
                        this.numLowerBorder.Value = ne.Value;
                }
            }
            this.OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Resets the first texture transform and scales it by 1/Width and 1/Height, for example
        /// 1/300 for Width 300, so that the tile-size formula in ShowPreview makes one tile Width
        /// by Height world units. Requires a non-empty TextureTransformList.
        /// </summary>
        private void btnAdjustBase_Click(object sender, EventArgs e)
        {
            this.surfaceProperties.TextureTransformList[0].Reset();
            this.surfaceProperties.TextureTransformList[0].Scale(1 / this.surfaceProperties.Width, 1 / this.surfaceProperties.Height);
            ShowPreview();
        }

        #endregion

        #endregion


        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SurfacePropertiesPage));
			this.grpName = new System.Windows.Forms.GroupBox();
			this.numArea = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblArea = new System.Windows.Forms.Label();
			this.aecMaterialSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.lblTranslation = new System.Windows.Forms.Label();
			this.textureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.numOffset = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numThickness = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblHeight = new System.Windows.Forms.Label();
			this.lblThickness = new System.Windows.Forms.Label();
			this.lblWidth = new System.Windows.Forms.Label();
			this.grpSize = new System.Windows.Forms.GroupBox();
			this.sketchDynamic = new Torvolio.CyGUI.Sketches.SketchDynamic();
			this.grpSurfaceSettings = new System.Windows.Forms.GroupBox();
			this.numUniformBorder = new Torvolio.CyGUI.Controls.NumericEditor();
			this.chkUniformBorder = new System.Windows.Forms.CheckBox();
			this.lblSurfacePoly = new System.Windows.Forms.Label();
			this.chkCreateOpening = new System.Windows.Forms.CheckBox();
			this.cboPolyType = new System.Windows.Forms.ComboBox();
			this.lblUpperBorder = new System.Windows.Forms.Label();
			this.blbLeftBorder = new System.Windows.Forms.Label();
			this.numLowerBorder = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numRightBorder = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numLeftBorder = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numUpperBorder = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblLowerBorder = new System.Windows.Forms.Label();
			this.lblRightBorder = new System.Windows.Forms.Label();
			this.btnAdjustBase = new System.Windows.Forms.Button();
			this.grpName.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numArea)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numOffset)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numThickness)).BeginInit();
			this.grpSize.SuspendLayout();
			this.grpSurfaceSettings.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numUniformBorder)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numLowerBorder)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numRightBorder)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numLeftBorder)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numUpperBorder)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpName
			// 
			this.grpName.Controls.Add(this.btnAdjustBase);
			this.grpName.Controls.Add(this.numArea);
			this.grpName.Controls.Add(this.lblArea);
			this.grpName.Controls.Add(this.aecMaterialSelector);
			this.grpName.Controls.Add(this.lblTranslation);
			this.grpName.Controls.Add(this.textureTransformSelector);
			this.grpName.Controls.Add(this.numOffset);
			this.grpName.Controls.Add(this.numHeight);
			this.grpName.Controls.Add(this.numWidth);
			this.grpName.Controls.Add(this.numThickness);
			this.grpName.Controls.Add(this.lblHeight);
			this.grpName.Controls.Add(this.lblThickness);
			this.grpName.Controls.Add(this.lblWidth);
			resources.ApplyResources(this.grpName, "grpName");
			this.grpName.Name = "grpName";
			this.grpName.TabStop = false;
			// 
			// numArea
			// 
			this.numArea.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numArea, "numArea");
			this.numArea.MaxValue = 1E+13;
			this.numArea.MinValue = -100;
			this.numArea.Name = "numArea";
			this.numArea.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Integer;
			// 
			// lblArea
			// 
			resources.ApplyResources(this.lblArea, "lblArea");
			this.lblArea.Name = "lblArea";
			// 
			// aecMaterialSelector
			// 
			this.aecMaterialSelector.DynamicList = false;
			resources.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
			this.aecMaterialSelector.Name = "aecMaterialSelector";
			// 
			// lblTranslation
			// 
			resources.ApplyResources(this.lblTranslation, "lblTranslation");
			this.lblTranslation.Name = "lblTranslation";
			// 
			// textureTransformSelector
			// 
			resources.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
			this.textureTransformSelector.Name = "textureTransformSelector";
			this.textureTransformSelector.TextureTransform = null;
			// 
			// numOffset
			// 
			this.numOffset.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numOffset, "numOffset");
			this.numOffset.MinValue = -100;
			this.numOffset.Name = "numOffset";
			this.numOffset.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Integer;
			// 
			// numHeight
			// 
			this.numHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numHeight, "numHeight");
			this.numHeight.Name = "numHeight";
			this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Integer;
			// 
			// numWidth
			// 
			this.numWidth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numWidth, "numWidth");
			this.numWidth.Name = "numWidth";
			this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Integer;
			// 
			// numThickness
			// 
			this.numThickness.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numThickness, "numThickness");
			this.numThickness.MaxValue = 6.283185D;
			this.numThickness.Name = "numThickness";
			this.numThickness.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Integer;
			// 
			// lblHeight
			// 
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// lblThickness
			// 
			resources.ApplyResources(this.lblThickness, "lblThickness");
			this.lblThickness.Name = "lblThickness";
			// 
			// lblWidth
			// 
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// grpSize
			// 
			this.grpSize.Controls.Add(this.sketchDynamic);
			resources.ApplyResources(this.grpSize, "grpSize");
			this.grpSize.Name = "grpSize";
			this.grpSize.TabStop = false;
			// 
			// sketchDynamic
			// 
			resources.ApplyResources(this.sketchDynamic, "sketchDynamic");
			this.sketchDynamic.BackColor = System.Drawing.Color.White;
			this.sketchDynamic.DecimalPlaces = 4;
			this.sketchDynamic.Name = "sketchDynamic";
			this.sketchDynamic.VirtualSize = new System.Drawing.Size(651, 252);
			// 
			// grpSurfaceSettings
			// 
			this.grpSurfaceSettings.Controls.Add(this.numUniformBorder);
			this.grpSurfaceSettings.Controls.Add(this.chkUniformBorder);
			this.grpSurfaceSettings.Controls.Add(this.lblSurfacePoly);
			this.grpSurfaceSettings.Controls.Add(this.chkCreateOpening);
			this.grpSurfaceSettings.Controls.Add(this.cboPolyType);
			this.grpSurfaceSettings.Controls.Add(this.lblUpperBorder);
			this.grpSurfaceSettings.Controls.Add(this.blbLeftBorder);
			this.grpSurfaceSettings.Controls.Add(this.numLowerBorder);
			this.grpSurfaceSettings.Controls.Add(this.numRightBorder);
			this.grpSurfaceSettings.Controls.Add(this.numLeftBorder);
			this.grpSurfaceSettings.Controls.Add(this.numUpperBorder);
			this.grpSurfaceSettings.Controls.Add(this.lblLowerBorder);
			this.grpSurfaceSettings.Controls.Add(this.lblRightBorder);
			resources.ApplyResources(this.grpSurfaceSettings, "grpSurfaceSettings");
			this.grpSurfaceSettings.Name = "grpSurfaceSettings";
			this.grpSurfaceSettings.TabStop = false;
			// 
			// numUniformBorder
			// 
			this.numUniformBorder.BackColor = System.Drawing.Color.Transparent;
			this.numUniformBorder.DecimalPlaces = -4;
			resources.ApplyResources(this.numUniformBorder, "numUniformBorder");
			this.numUniformBorder.MaxValue = 1000;
			this.numUniformBorder.MinValue = -1000;
			this.numUniformBorder.Name = "numUniformBorder";
			this.numUniformBorder.Value = 0;
			this.numUniformBorder.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Integer;
			// 
			// chkUniformBorder
			// 
			resources.ApplyResources(this.chkUniformBorder, "chkUniformBorder");
			this.chkUniformBorder.Checked = true;
			this.chkUniformBorder.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkUniformBorder.Name = "chkUniformBorder";
			this.chkUniformBorder.UseVisualStyleBackColor = true;
			// 
			// lblSurfacePoly
			// 
			resources.ApplyResources(this.lblSurfacePoly, "lblSurfacePoly");
			this.lblSurfacePoly.Name = "lblSurfacePoly";
			// 
			// chkCreateOpening
			// 
			resources.ApplyResources(this.chkCreateOpening, "chkCreateOpening");
			this.chkCreateOpening.Checked = true;
			this.chkCreateOpening.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkCreateOpening.Name = "chkCreateOpening";
			this.chkCreateOpening.UseVisualStyleBackColor = true;
			// 
			// cboPolyType
			// 
			this.cboPolyType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboPolyType.FormattingEnabled = true;
			resources.ApplyResources(this.cboPolyType, "cboPolyType");
			this.cboPolyType.Name = "cboPolyType";
			this.cboPolyType.SelectedIndexChanged += new System.EventHandler(this.Contour_ValueChanged);
			// 
			// lblUpperBorder
			// 
			resources.ApplyResources(this.lblUpperBorder, "lblUpperBorder");
			this.lblUpperBorder.Name = "lblUpperBorder";
			// 
			// blbLeftBorder
			// 
			resources.ApplyResources(this.blbLeftBorder, "blbLeftBorder");
			this.blbLeftBorder.Name = "blbLeftBorder";
			// 
			// numLowerBorder
			// 
			this.numLowerBorder.BackColor = System.Drawing.Color.Transparent;
			this.numLowerBorder.DecimalPlaces = -4;
			resources.ApplyResources(this.numLowerBorder, "numLowerBorder");
			this.numLowerBorder.MaxValue = 1000;
			this.numLowerBorder.MinValue = -1000;
			this.numLowerBorder.Name = "numLowerBorder";
			this.numLowerBorder.Value = 0;
			this.numLowerBorder.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Integer;
			this.numLowerBorder.ValueChanging += new System.EventHandler(this.Border_ValueChanged);
			this.numLowerBorder.ValueChanged += new System.EventHandler(this.Border_ValueChanged);
			// 
			// numRightBorder
			// 
			this.numRightBorder.BackColor = System.Drawing.Color.Transparent;
			this.numRightBorder.DecimalPlaces = -4;
			resources.ApplyResources(this.numRightBorder, "numRightBorder");
			this.numRightBorder.MaxValue = 1000;
			this.numRightBorder.MinValue = -1000;
			this.numRightBorder.Name = "numRightBorder";
			this.numRightBorder.Value = 0;
			this.numRightBorder.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Integer;
			this.numRightBorder.ValueChanging += new System.EventHandler(this.Border_ValueChanged);
			this.numRightBorder.ValueChanged += new System.EventHandler(this.Border_ValueChanged);
			// 
			// numLeftBorder
			// 
			this.numLeftBorder.BackColor = System.Drawing.Color.Transparent;
			this.numLeftBorder.DecimalPlaces = -4;
			resources.ApplyResources(this.numLeftBorder, "numLeftBorder");
			this.numLeftBorder.MaxValue = 1000;
			this.numLeftBorder.MinValue = -1000;
			this.numLeftBorder.Name = "numLeftBorder";
			this.numLeftBorder.Value = 0;
			this.numLeftBorder.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Integer;
			this.numLeftBorder.ValueChanging += new System.EventHandler(this.Border_ValueChanged);
			this.numLeftBorder.ValueChanged += new System.EventHandler(this.Border_ValueChanged);
			// 
			// numUpperBorder
			// 
			this.numUpperBorder.BackColor = System.Drawing.Color.Transparent;
			this.numUpperBorder.DecimalPlaces = -4;
			resources.ApplyResources(this.numUpperBorder, "numUpperBorder");
			this.numUpperBorder.MaxValue = 1000;
			this.numUpperBorder.MinValue = -1000;
			this.numUpperBorder.Name = "numUpperBorder";
			this.numUpperBorder.Value = 0;
			this.numUpperBorder.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Integer;
			this.numUpperBorder.ValueChanging += new System.EventHandler(this.Border_ValueChanged);
			this.numUpperBorder.ValueChanged += new System.EventHandler(this.Border_ValueChanged);
			// 
			// lblLowerBorder
			// 
			resources.ApplyResources(this.lblLowerBorder, "lblLowerBorder");
			this.lblLowerBorder.Name = "lblLowerBorder";
			// 
			// lblRightBorder
			// 
			resources.ApplyResources(this.lblRightBorder, "lblRightBorder");
			this.lblRightBorder.Name = "lblRightBorder";
			// 
			// btnAdjustBase
			// 
			resources.ApplyResources(this.btnAdjustBase, "btnAdjustBase");
			this.btnAdjustBase.Name = "btnAdjustBase";
			this.btnAdjustBase.UseVisualStyleBackColor = true;
			this.btnAdjustBase.Click += new System.EventHandler(this.btnAdjustBase_Click);
			// 
			// SurfacePropertiesPage
			// 
			this.Controls.Add(this.grpSurfaceSettings);
			this.Controls.Add(this.grpSize);
			this.Controls.Add(this.grpName);
			this.Name = "SurfacePropertiesPage";
			resources.ApplyResources(this, "$this");
			this.grpName.ResumeLayout(false);
			this.grpName.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numArea)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numOffset)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numThickness)).EndInit();
			this.grpSize.ResumeLayout(false);
			this.grpSurfaceSettings.ResumeLayout(false);
			this.grpSurfaceSettings.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numUniformBorder)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numLowerBorder)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numRightBorder)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numLeftBorder)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numUpperBorder)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
    }
}
