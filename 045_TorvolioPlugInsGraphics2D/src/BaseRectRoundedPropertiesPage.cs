/*
 * Edits the corner rounding of a rectangle and shows a live preview sketch. OnInitDialogPage takes
 * the BaseRectRoundedProperties from Data, moves the parent rectangle into a plane facing Z,
 * builds the rounded outline for the sketch and records the side lengths of its bounding box.
 * UpdateDialogData copies the properties into the editors when its argument is false, or writes
 * the editors back and redraws when it is true, then enables controls to match.
 * NumValue_ValueChanged caps each corner radius at half of the sides it touches, then reports the
 * page as changed. Both methods share the updatingDialogData flag, so values set by code do not
 * feed back into the handlers.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;


namespace Torvolio.PlugIns.Graphics2D
{
    public class BaseRectRoundedPropertiesPage : CyUserDialogPage
    {
        //General
        private readonly System.ComponentModel.Container components;

        private GroupBox grpRoundedEdges;
        private Label lblTopRight;
        private NumericEditor numRoundedTopRight;
        private Label lblBottomRight;
        private NumericEditor numRoundedBottomRight;
        private Label lblRoundedBottomLeft;
        private NumericEditor numRoundedBottomLeft;
        private NumericEditor numRoundedTopLeft;
        private Label lblRoundedTopLeft;
        private SketchRoundedEdges sketchRoundedEdges;

        private BaseRectRoundedProperties baseRectRoundedProps;
        private CheckBox chkRoundEdges;
        private Panel pnlRoundedEdges;

        /// <summary>
        /// Outline shown in the sketch; Redraw keeps this object and replaces its inner polygon.
        /// </summary>
        private Profile2 profile;
        private BBox2 bbox;
        /// <summary>
        /// These four side lengths are taken once from the bounding box in OnInitDialogPage and are
        /// the limits NumValue_ValueChanged uses to cap the radii.
        /// </summary>
        private double leftTopToLeftBottom;
        private double leftBottomToRightBottom;
        private double rightBottomToRightTop;
        private Label lblSegmentsCount;
        private GroupBox grpRadius;
        private NumericEditor numSegmentsCount;
        private CheckBox chkAllEdgesSameRadius;
        private NumericEditor numRadiusAllEdges;
        private GroupBox grpPreview;
        private double rightTopToLeftTop;

        public BaseRectRoundedPropertiesPage()
        {
            this.InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // A Data object of another type leaves this null, so UpdateDialogData then returns
            // NotFilled.
            this.baseRectRoundedProps = this.Data as BaseRectRoundedProperties;
            // Without a BaseRect parent, the profile, bounding box and side lengths are left
            // unset.
            BaseRect parent = this.baseRectRoundedProps?.Parent as BaseRect;
            if (parent != null)
            {
                var geometricData = parent.GeometricData;
                // The inverse of the polygon's plane matrix moves the rectangle into a plane
                // facing Z, which is why unitZ is used as the normal below.
                Rect3 rect3d = geometricData as Rect3;
                var polygonPlane = rect3d.CreatePolygon().GetPolygonPlane();
                var inverseMatrix = polygonPlane.CreateInverseMatrix();
                rect3d.Transform(inverseMatrix);

                Vector3 normal = Vector3.unitZ;

                // The corners are passed in the order top-left, bottom-left, bottom-right,
                // top-right, the same order as ArcSize indices 0 to 3.
                Poly3 poly3 = BaseRect.CreateRoundedRect(
                    normal,
                    this.baseRectRoundedProps,
                    new Vector3List()
                    {
                        rect3d.leftTop,
                        rect3d.leftBottom,
                        rect3d.RightBottom,
                        rect3d.rightTop
                    },
                    true);

                // A polygon with almost no area gives an empty profile instead of a 2D outline
                // built from it.
                if (poly3.Area > 0.00001)
                {
                    this.profile = new Profile2(new Poly2(poly3, Torvolio.CyMath.Util.AxisType.Z));
                }
                else
                {
                    this.profile = new Profile2();
                }

                this.bbox = this.profile.GetBBox();
                this.sketchRoundedEdges.Profile = this.profile;

                // v1 to v4 are the bounding box corners in the same top-left, bottom-left,
                // bottom-right, top-right order. For a box from (0,0) to (100,40), the left,
                // bottom, right and top sides come out as 40, 100, 40 and 100.
                Vector2 v1 = new Vector2(this.bbox.min.x, this.bbox.max.y);
                Vector2 v2 = new Vector2(this.bbox.min.x, this.bbox.min.y);
                Vector2 v3 = new Vector2(this.bbox.max.x, this.bbox.min.y);
                Vector2 v4 = new Vector2(this.bbox.max.x, this.bbox.max.y);

                this.leftTopToLeftBottom = v1.GetDistanceTo(v2);
                this.leftBottomToRightBottom = v2.GetDistanceTo(v3);
                this.rightBottomToRightTop = v3.GetDistanceTo(v4);
                this.rightTopToLeftTop = v4.GetDistanceTo(v1);
            }

            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Setting editor values below fires ValueChanged, and this guard stops that path from
            // running this method again.
            if (this.updatingDialogData)
            {
                return default(UpdateDialogDataResult);
            }

            if (this.baseRectRoundedProps == null)
            {
                return UpdateDialogDataResult.NotFilled;
            }

            this.updatingDialogData = true;
            UpdateDialogDataResult updateResult;
            if (!updateDialogData)
            {
                // Properties to editors, with ArcSize[0..3] going to top-left, bottom-left,
                // bottom-right and top-right.
                this.numRoundedTopLeft.Value = this.baseRectRoundedProps.ArcSize[0];
                this.numRoundedBottomLeft.Value = this.baseRectRoundedProps.ArcSize[1];
                this.numRoundedBottomRight.Value = this.baseRectRoundedProps.ArcSize[2];
                this.numRoundedTopRight.Value = this.baseRectRoundedProps.ArcSize[3];

                this.chkRoundEdges.Checked = this.baseRectRoundedProps.RoundEdges;
                this.numSegmentsCount.Value = this.baseRectRoundedProps.SegmentsCount;
                this.chkAllEdgesSameRadius.Checked = this.baseRectRoundedProps.AllEdgesSameRadius;
                // The shared-radius editor is filled from the top-left radius.
                this.numRadiusAllEdges.Value = this.baseRectRoundedProps.ArcSize[0];

                updateResult = UpdateDialogDataResult.FilledUpdateView;
            }
            else
            {
                //Sync parameters          
                if (this.chkAllEdgesSameRadius.Checked)
                {
                    // With one radius for all corners, the shared editor wins and the four corner
                    // editors are ignored.
                    double d = this.numRadiusAllEdges.Value;
                    this.baseRectRoundedProps.ArcSize[0] = d;
                    this.baseRectRoundedProps.ArcSize[1] = d;
                    this.baseRectRoundedProps.ArcSize[2] = d;
                    this.baseRectRoundedProps.ArcSize[3] = d;
                }
                else
                {
                    this.baseRectRoundedProps.ArcSize[0] = this.numRoundedTopLeft.Value;
                    this.baseRectRoundedProps.ArcSize[1] = this.numRoundedBottomLeft.Value;
                    this.baseRectRoundedProps.ArcSize[2] = this.numRoundedBottomRight.Value;
                    this.baseRectRoundedProps.ArcSize[3] = this.numRoundedTopRight.Value;
                }

                this.baseRectRoundedProps.RoundEdges = this.chkRoundEdges.Checked;

                // The editor has no decimal places and a minimum of 3, so the cast does not drop
                // any fraction the user typed.
                this.baseRectRoundedProps.SegmentsCount = (int)this.numSegmentsCount.Value;
                this.baseRectRoundedProps.AllEdgesSameRadius = this.chkAllEdgesSameRadius.Checked;

                // The properties are written before the redraw, because Redraw reads them when it
                // rounds the corners.
                this.Redraw();

                updateResult = UpdateDialogDataResult.OK;
            }

            // The corner editors can be changed only when rounding is on and the corners do not
            // share one radius.
            this.pnlRoundedEdges.Enabled =
                (this.baseRectRoundedProps.RoundEdges &&
                 !this.chkAllEdgesSameRadius.Checked);

            this.chkAllEdgesSameRadius.Enabled =
                this.numSegmentsCount.Enabled =
                    this.lblSegmentsCount.Enabled =
                        this.baseRectRoundedProps.RoundEdges;
            // The shared-radius editor needs both rounding on and the same-radius option checked.
            this.numRadiusAllEdges.Enabled = this.chkAllEdgesSameRadius.Checked && this.baseRectRoundedProps.RoundEdges;

            this.updatingDialogData = false;
            return updateResult;
        }

        private void Redraw()
        {
            Vector3List vector3List = new Vector3List();
            // The corners are taken from the current profile's bounding box, not from the parent
            // rectangle, so the preview stays the same size while only the rounding changes.
            this.bbox = this.profile.GetBBox();
            vector3List.Add(new Vector3(this.bbox.min.x, this.bbox.max.y, 0.0));
            vector3List.Add(new Vector3(this.bbox.min.x, this.bbox.min.y, 0.0));
            vector3List.Add(new Vector3(this.bbox.max.x, this.bbox.min.y, 0.0));
            vector3List.Add(new Vector3(this.bbox.max.x, this.bbox.max.y, 0.0));

            Poly3 poly3d = BaseRect.CreateRoundedRect(
                Vector3.unitZ,
                this.baseRectRoundedProps,
                vector3List,
                true);
            // Only the inner polygon is replaced; the Profile2 object stays the same one that is
            // handed to the sketch again below.
            this.profile.profile = new Poly2(poly3d, Torvolio.CyMath.Util.AxisType.Z);
            this.sketchRoundedEdges.Profile = this.profile;
        }


        #region Component Designer generated code

        /// <summary>
        /// Every numeric editor and both check boxes are wired to NumValue_ValueChanged, so any
        /// change goes through the radius caps before the page reports it.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources =
                new System.ComponentModel.ComponentResourceManager(typeof(BaseRectRoundedPropertiesPage));
            this.grpRoundedEdges = new System.Windows.Forms.GroupBox();
            this.numRadiusAllEdges = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSegmentsCount = new System.Windows.Forms.Label();
            this.chkAllEdgesSameRadius = new System.Windows.Forms.CheckBox();
            this.numSegmentsCount = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkRoundEdges = new System.Windows.Forms.CheckBox();
            this.pnlRoundedEdges = new System.Windows.Forms.Panel();
            this.grpRadius = new System.Windows.Forms.GroupBox();
            this.lblRoundedTopLeft = new System.Windows.Forms.Label();
            this.numRoundedBottomRight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblTopRight = new System.Windows.Forms.Label();
            this.lblRoundedBottomLeft = new System.Windows.Forms.Label();
            this.numRoundedTopLeft = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblBottomRight = new System.Windows.Forms.Label();
            this.numRoundedTopRight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numRoundedBottomLeft = new Torvolio.CyGUI.Controls.NumericEditor();
            this.sketchRoundedEdges = new SketchRoundedEdges();
            this.grpPreview = new System.Windows.Forms.GroupBox();
            this.grpRoundedEdges.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numRadiusAllEdges)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSegmentsCount)).BeginInit();
            this.pnlRoundedEdges.SuspendLayout();
            this.grpRadius.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numRoundedBottomRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoundedTopLeft)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoundedTopRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoundedBottomLeft)).BeginInit();
            this.grpPreview.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpRoundedEdges
            // 
            this.grpRoundedEdges.Controls.Add(this.numRadiusAllEdges);
            this.grpRoundedEdges.Controls.Add(this.lblSegmentsCount);
            this.grpRoundedEdges.Controls.Add(this.chkAllEdgesSameRadius);
            this.grpRoundedEdges.Controls.Add(this.numSegmentsCount);
            this.grpRoundedEdges.Controls.Add(this.chkRoundEdges);
            this.grpRoundedEdges.Controls.Add(this.pnlRoundedEdges);
            resources.ApplyResources(this.grpRoundedEdges, "grpRoundedEdges");
            this.grpRoundedEdges.Name = "grpRoundedEdges";
            this.grpRoundedEdges.TabStop = false;
            // 
            // numRadiusAllEdges
            // 
            this.numRadiusAllEdges.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numRadiusAllEdges, "numRadiusAllEdges");
            this.numRadiusAllEdges.MaxValue = 10000D;
            this.numRadiusAllEdges.Name = "numRadiusAllEdges";
            this.numRadiusAllEdges.Value = 0D;
            this.numRadiusAllEdges.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numRadiusAllEdges.ValueChanged += new System.EventHandler(this.NumValue_ValueChanged);
            // 
            // lblSegmentsCount
            // 
            resources.ApplyResources(this.lblSegmentsCount, "lblSegmentsCount");
            this.lblSegmentsCount.Name = "lblSegmentsCount";
            // 
            // chkAllEdgesSameRadius
            // 
            resources.ApplyResources(this.chkAllEdgesSameRadius, "chkAllEdgesSameRadius");
            this.chkAllEdgesSameRadius.Name = "chkAllEdgesSameRadius";
            this.chkAllEdgesSameRadius.UseVisualStyleBackColor = true;
            this.chkAllEdgesSameRadius.CheckedChanged += new System.EventHandler(this.NumValue_ValueChanged);
            // 
            // numSegmentsCount
            // 
            this.numSegmentsCount.BackColor = System.Drawing.Color.Transparent;
            this.numSegmentsCount.DecimalPlaces = 0;
            resources.ApplyResources(this.numSegmentsCount, "numSegmentsCount");
            this.numSegmentsCount.MaxValue = 10000D;
            this.numSegmentsCount.MinValue = 3D;
            this.numSegmentsCount.Name = "numSegmentsCount";
            this.numSegmentsCount.Value = 3D;
            this.numSegmentsCount.ValueChanged += new System.EventHandler(this.NumValue_ValueChanged);
            // 
            // chkRoundEdges
            // 
            resources.ApplyResources(this.chkRoundEdges, "chkRoundEdges");
            this.chkRoundEdges.Name = "chkRoundEdges";
            this.chkRoundEdges.UseVisualStyleBackColor = true;
            this.chkRoundEdges.CheckedChanged += new System.EventHandler(this.NumValue_ValueChanged);
            // 
            // pnlRoundedEdges
            // 
            this.pnlRoundedEdges.Controls.Add(this.grpRadius);
            resources.ApplyResources(this.pnlRoundedEdges, "pnlRoundedEdges");
            this.pnlRoundedEdges.Name = "pnlRoundedEdges";
            // 
            // grpRadius
            // 
            this.grpRadius.Controls.Add(this.lblRoundedTopLeft);
            this.grpRadius.Controls.Add(this.numRoundedBottomRight);
            this.grpRadius.Controls.Add(this.lblTopRight);
            this.grpRadius.Controls.Add(this.lblRoundedBottomLeft);
            this.grpRadius.Controls.Add(this.numRoundedTopLeft);
            this.grpRadius.Controls.Add(this.lblBottomRight);
            this.grpRadius.Controls.Add(this.numRoundedTopRight);
            this.grpRadius.Controls.Add(this.numRoundedBottomLeft);
            resources.ApplyResources(this.grpRadius, "grpRadius");
            this.grpRadius.Name = "grpRadius";
            this.grpRadius.TabStop = false;
            // 
            // lblRoundedTopLeft
            // 
            resources.ApplyResources(this.lblRoundedTopLeft, "lblRoundedTopLeft");
            this.lblRoundedTopLeft.Name = "lblRoundedTopLeft";
            // 
            // numRoundedBottomRight
            // 
            this.numRoundedBottomRight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numRoundedBottomRight, "numRoundedBottomRight");
            this.numRoundedBottomRight.MaxValue = 1024D;
            this.numRoundedBottomRight.Name = "numRoundedBottomRight";
            this.numRoundedBottomRight.Value = 3D;
            this.numRoundedBottomRight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numRoundedBottomRight.ValueChanged += new System.EventHandler(this.NumValue_ValueChanged);
            // 
            // lblTopRight
            // 
            resources.ApplyResources(this.lblTopRight, "lblTopRight");
            this.lblTopRight.Name = "lblTopRight";
            // 
            // lblRoundedBottomLeft
            // 
            resources.ApplyResources(this.lblRoundedBottomLeft, "lblRoundedBottomLeft");
            this.lblRoundedBottomLeft.Name = "lblRoundedBottomLeft";
            // 
            // numRoundedTopLeft
            // 
            this.numRoundedTopLeft.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numRoundedTopLeft, "numRoundedTopLeft");
            this.numRoundedTopLeft.MaxValue = 10000D;
            this.numRoundedTopLeft.Name = "numRoundedTopLeft";
            this.numRoundedTopLeft.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numRoundedTopLeft.ValueChanged += new System.EventHandler(this.NumValue_ValueChanged);
            // 
            // lblBottomRight
            // 
            resources.ApplyResources(this.lblBottomRight, "lblBottomRight");
            this.lblBottomRight.Name = "lblBottomRight";
            // 
            // numRoundedTopRight
            // 
            this.numRoundedTopRight.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numRoundedTopRight, "numRoundedTopRight");
            this.numRoundedTopRight.MaxValue = 10000000000D;
            this.numRoundedTopRight.Name = "numRoundedTopRight";
            this.numRoundedTopRight.Value = 3D;
            this.numRoundedTopRight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numRoundedTopRight.ValueChanged += new System.EventHandler(this.NumValue_ValueChanged);
            // 
            // numRoundedBottomLeft
            // 
            this.numRoundedBottomLeft.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numRoundedBottomLeft, "numRoundedBottomLeft");
            this.numRoundedBottomLeft.MaxValue = 10000D;
            this.numRoundedBottomLeft.Name = "numRoundedBottomLeft";
            this.numRoundedBottomLeft.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numRoundedBottomLeft.ValueChanged += new System.EventHandler(this.NumValue_ValueChanged);
            // 
            // sketchRoundedEdges
            // 
            resources.ApplyResources(this.sketchRoundedEdges, "sketchRoundedEdges");
            this.sketchRoundedEdges.BackColor = System.Drawing.Color.White;
            this.sketchRoundedEdges.DecimalPlaces = 0;
            this.sketchRoundedEdges.HideHotSpots = false;
            this.sketchRoundedEdges.Name = "sketchRoundedEdges";
            this.sketchRoundedEdges.VirtualSize = new System.Drawing.Size(442, 285);
            this.sketchRoundedEdges.HotSpotClicked += new System.EventHandler(this.sketchRoundedEdges_HotSpotClicked);
            // 
            // grpPreview
            // 
            this.grpPreview.Controls.Add(this.sketchRoundedEdges);
            resources.ApplyResources(this.grpPreview, "grpPreview");
            this.grpPreview.Name = "grpPreview";
            this.grpPreview.TabStop = false;
            // 
            // BaseRectRoundedPropertiesPage
            // 
            this.Controls.Add(this.grpPreview);
            this.Controls.Add(this.grpRoundedEdges);
            this.Name = "BaseRectRoundedPropertiesPage";
            resources.ApplyResources(this, "$this");
            this.grpRoundedEdges.ResumeLayout(false);
            this.grpRoundedEdges.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numRadiusAllEdges)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSegmentsCount)).EndInit();
            this.pnlRoundedEdges.ResumeLayout(false);
            this.grpRadius.ResumeLayout(false);
            this.grpRadius.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numRoundedBottomRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoundedTopLeft)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoundedTopRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoundedBottomLeft)).EndInit();
            this.grpPreview.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }

        private void NumValue_ValueChanged(object sender, System.EventArgs e)
        {
            // Setting a Value below fires this handler again, so the flag makes those nested calls
            // return at once.
            if (this.updatingDialogData)
            {
                return;
            }

            this.updatingDialogData = true;

            if (sender == chkAllEdgesSameRadius)
            {
                if (chkAllEdgesSameRadius.Checked)
                {
                    // The shared radius is capped at half the shorter of the left and bottom
                    // sides. For sides of 40 and 100 the cap is 20, so a value of 30 becomes 20
                    // when the option is checked.
                    double min =
                        (this.leftTopToLeftBottom < this.leftBottomToRightBottom)
                            ? this.leftTopToLeftBottom
                            : this.leftBottomToRightBottom;

                    if ((min / 2) < numRadiusAllEdges.Value)
                    {
                        numRadiusAllEdges.Value = (min / 2);
                    }
                }
            }

            // Top-left touches the left and top sides, so both halves are checked. For example,
            // with a left side of 40 and a top of 100, the value is capped at 20.
            if (sender == numRoundedTopLeft)
            {
                if ((this.leftTopToLeftBottom / 2) < numRoundedTopLeft.Value)
                {
                    numRoundedTopLeft.Value = (this.leftTopToLeftBottom / 2);
                }

                if ((this.rightTopToLeftTop / 2) < numRoundedTopLeft.Value)
                {
                    numRoundedTopLeft.Value = (this.rightTopToLeftTop / 2);
                }
            }

            // Bottom-left is capped by half of the left and bottom sides.
            if (sender == numRoundedBottomLeft)
            {
                if ((this.leftTopToLeftBottom / 2) < numRoundedBottomLeft.Value)
                {
                    numRoundedBottomLeft.Value = (this.leftTopToLeftBottom / 2);
                }

                if ((this.leftBottomToRightBottom / 2) < numRoundedBottomLeft.Value)
                {
                    numRoundedBottomLeft.Value = (this.leftBottomToRightBottom / 2);
                }
            }

            // Bottom-right is capped by half of the bottom and right sides.
            if (sender == numRoundedBottomRight)
            {
                if ((this.leftBottomToRightBottom / 2) < numRoundedBottomRight.Value)
                {
                    numRoundedBottomRight.Value = (this.leftBottomToRightBottom / 2);
                }

                if ((this.rightBottomToRightTop / 2) < numRoundedBottomRight.Value)
                {
                    numRoundedBottomRight.Value = (this.rightBottomToRightTop / 2);
                }
            }

            // Top-right is capped by half of the right and top sides.
            if (sender == numRoundedTopRight)
            {
                if ((this.rightBottomToRightTop / 2) < numRoundedTopRight.Value)
                {
                    numRoundedTopRight.Value = (this.rightBottomToRightTop / 2);
                }

                if ((this.rightTopToLeftTop / 2) < numRoundedTopRight.Value)
                {
                    numRoundedTopRight.Value = (this.rightTopToLeftTop / 2);
                }
            }


            if (sender == numRadiusAllEdges)
            {
                // The shared value is copied into every corner editor; the nested ValueChanged
                // calls return early because the flag is still set.
                this.numRoundedTopLeft.Value = this.numRadiusAllEdges.Value;
                this.numRoundedBottomLeft.Value = this.numRadiusAllEdges.Value;
                this.numRoundedBottomRight.Value = this.numRadiusAllEdges.Value;
                this.numRoundedTopRight.Value = this.numRadiusAllEdges.Value;
            }


            this.updatingDialogData = false;
            // The change is reported only after the flag is cleared; UpdateDialogData returns at
            // once while the flag is set.
            this.OnDialogPageChanged(sender, e);
        }

        private void sketchRoundedEdges_HotSpotClicked(object sender, System.EventArgs e)
        {
            // Hot spot indices 0 to 3 match the corner order used for ArcSize; any other index,
            // including -1 when no hot spot is found, leaves the focus where it is.
            int hotSpotIndex = this.sketchRoundedEdges.HotSpots.IndexOf(this.sketchRoundedEdges.HotSpot);

            if (hotSpotIndex == 0)
            {
                this.numRoundedTopLeft.Focus();
            }
            else if (hotSpotIndex == 1)
            {
                this.numRoundedBottomLeft.Focus();
            }
            else if (hotSpotIndex == 2)
            {
                this.numRoundedBottomRight.Focus();
            }
            else if (hotSpotIndex == 3)
            {
                this.numRoundedTopRight.Focus();
            }
        }

        #endregion
    }
}
