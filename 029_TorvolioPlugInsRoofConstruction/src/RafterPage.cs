/*
 * Lets the user view and edit the rafter head-cut settings of a roof style on a dialog page, and
 * draws a preview of the rafter profile. UpdateDialogData moves values both ways. On load it takes
 * the default crease's rafter into a working copy and sets the option buttons and editors from it.
 * On save it reads the controls back through GetCutType1 and GetCutType2, then writes the result
 * to the default crease and to every crease of every roof section. Both directions end with a
 * preview that DrawRafterSketch builds from the polygon CreateRafterPoly computes. Controls are
 * created in the constructor or, for a pre-initialized page, later in PostInitialize.
 */
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Infragistics.Win.Misc;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.RoofConstruction
{
    public partial class RafterPage : CyUserDialogPage
    {
        private UltraGroupBox grpRafter;
        private UltraGroupBox grpDetails;
        private System.Windows.Forms.Label label1;
        private NumericEditor numSectionAngle;
        private NumericEditor numSectionLength;
        private CheckBox chkSectionTwo;
        private UltraGroupBox grpSectionTwo;
        private RadioButton optSectTwoHoriz;
        private NumericEditor numAngle;
        private RadioButton optSectionAngle;
        private RadioButton optHorizontal;
        private RadioButton optVertical;
        private RadioButton optAngle;
        private RadioButton optRightAngled;
        private System.ComponentModel.Container components;
        private System.Windows.Forms.Label label2;
        private SketchDynamic sketchDynamic;

        public RafterPage()
            : this(false)
        {
        }

        /// <summary>
        /// Working copy of the rafter settings; it reaches the data only in the save branch of
        /// UpdateDialogData. GetCutType2 also reads its CutType2 to keep a right-angle second cut,
        /// which has no option button of its own.
        /// </summary>
        private RafterProperties rafterProperties = new RafterProperties();

        public RafterPage(bool preInitialize)
        {
            // With preInitialize set, only the page size and caption are read from the resources,
            // and control creation waits for PostInitialize.
            if (preInitialize)
            {
                this.preInitialized = true;
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RafterPage));
                this.preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
                this.preInitText = resources.GetString("$this.Text");
            }
            else
            {
                this.InitializeComponent();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.components != null)
                {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Returns YES after writing controls to the data and NO after loading controls from it. It
        /// returns a skip result when the page data is not RoofStyleBaseProperties.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A call made while another update is running returns Nothing at once; the flag is
            // cleared again on every exit path below.
            if (this.updatingDialogData)
            {
                return UpdateDialogDataResult.Nothing;
            }
            this.updatingDialogData = true;
            RoofStyleBaseProperties baseProperties = base.Data as RoofStyleBaseProperties;
            if (baseProperties == null)
            {
                this.updatingDialogData = false;
                return UpdateDialogDataResult.SkippedPageDependingOnDataType;
            }
            UpdateDialogDataResult result;
            bool previewUpdated = false;
            if (!updateDialogData)
            {
                RoofCrease defaultCrease = baseProperties.DefaultCrease;
                // The page edits its own Clone of the default crease's rafter, so nothing in the
                // data changes until the save branch.
                this.rafterProperties = (RafterProperties)defaultCrease.Rafter.Clone();
                // A first cut type not listed here, such as ect_None, leaves the option buttons as
                // they were.
                switch (this.rafterProperties.CutType1)
                {
                    case eRafterCutType.ect_Verticel:
                        this.optVertical.Checked = true;
                        break;
                    case eRafterCutType.ect_Horizontal:
                        this.optHorizontal.Checked = true;
                        break;
                    case eRafterCutType.ect_Angle:
                        this.optAngle.Checked = true;
                        break;
                    case eRafterCutType.ect_RightAngle:
                        this.optRightAngled.Checked = true;
                        break;
                }
                // For a right-angle second cut, both option buttons are cleared; GetCutType2 then
                // yields ect_RightAngle by falling back to the stored CutType2.
                switch (this.rafterProperties.CutType2)
                {
                    case eRafterCutType.ect_None:
                        this.chkSectionTwo.Checked = false;
                        this.grpSectionTwo.Enabled = false;
                        break;
                    case eRafterCutType.ect_Horizontal:
                        this.chkSectionTwo.Checked = true;
                        this.optSectTwoHoriz.Checked = true;
                        break;
                    case eRafterCutType.ect_AngleOfProjectedUpperEdge:
                        this.chkSectionTwo.Checked = true;
                        this.optSectionAngle.Checked = true;
                        break;
                    case eRafterCutType.ect_RightAngle:
                        this.chkSectionTwo.Checked = true;
                        this.optSectTwoHoriz.Checked = false;
                        this.optSectionAngle.Checked = false;
                        break;
                }
                this.numAngle.Value = this.rafterProperties.CutAngle1;
                this.numSectionAngle.Value = this.rafterProperties.CutAngle2;
                this.numSectionLength.Value = this.rafterProperties.HeadDistance;
                // Runs after the options are set so the editors' enabled states match them.
                this.UpdateControlStates();
                result = UpdateDialogDataResult.NO;
            }
            else
            {
                // Refreshing first makes grpSectionTwo enabled exactly when chkSectionTwo is
                // checked, which GetCutType2 tests.
                this.UpdateControlStates();
                this.rafterProperties.CutType1 = this.GetCutType1();
                // A horizontal first cut allows no second cut, so CutType2 becomes None and the
                // controls are switched to match.
                if (this.rafterProperties.CutType1 == eRafterCutType.ect_Horizontal)
                {
                    this.rafterProperties.CutType2 = eRafterCutType.ect_None;
                    this.chkSectionTwo.Checked = false;
                    this.grpSectionTwo.Enabled = false;
                }
                else
                {
                    this.rafterProperties.CutType2 = this.GetCutType2();
                }
                this.rafterProperties.CutAngle1 = this.numAngle.Value;
                this.rafterProperties.CutAngle2 = this.numSectionAngle.Value;
                this.rafterProperties.HeadDistance = this.numSectionLength.Value;
                // The preview is drawn here from the default crease, so the draw after the
                // branches is skipped.
                baseProperties.DefaultCrease.Rafter = (RafterProperties)this.rafterProperties.Clone();
                this.DrawRafterSketch(baseProperties.DefaultCrease, baseProperties.DefaultCrease.Rafter);
                previewUpdated = true;
                // Every existing crease in every section is overwritten with the page's settings,
                // each from its own Clone call.
                foreach (RoofSection section in baseProperties.RoofSections)
                {
                    foreach (RoofCrease crease in section.RoofCreases)
                    {
                        crease.Rafter = (RafterProperties)this.rafterProperties.Clone();
                    }
                }
                result = UpdateDialogDataResult.YES;
            }
            // Reached only on load, drawing the data's current default rafter.
            if (!previewUpdated)
            {
                this.DrawRafterSketch(baseProperties.DefaultCrease, baseProperties.DefaultCrease.Rafter);
            }
            this.updatingDialogData = false;
            return result;
        }

        /// <summary>
        /// The angle editors follow their option buttons; the section-two group ends up enabled
        /// only when the checkbox is both enabled and checked.
        /// </summary>
        private void UpdateControlStates()
        {
            this.numAngle.Enabled = this.optAngle.Checked;
            this.grpSectionTwo.Enabled = this.chkSectionTwo.Checked;
            this.numSectionAngle.Enabled = this.optSectionAngle.Checked;
            this.grpSectionTwo.Enabled = this.chkSectionTwo.Enabled && this.chkSectionTwo.Checked;
        }

        /// <summary>
        /// Tests the options in the order vertical, horizontal, angle, right angle; with none
        /// checked it returns ect_None.
        /// </summary>
        private eRafterCutType GetCutType1()
        {
            if (this.optVertical.Checked)
            {
                return eRafterCutType.ect_Verticel;
            }
            if (this.optHorizontal.Checked)
            {
                return eRafterCutType.ect_Horizontal;
            }
            if (this.optAngle.Checked)
            {
                return eRafterCutType.ect_Angle;
            }
            if (this.optRightAngled.Checked)
            {
                return eRafterCutType.ect_RightAngle;
            }
            return eRafterCutType.ect_None;
        }

        /// <summary>
        /// Example: group enabled, checkbox checked, neither option checked and stored CutType2
        /// ect_RightAngle gives ect_RightAngle; any other stored type gives ect_None.
        /// </summary>
        private eRafterCutType GetCutType2()
        {
            if (!this.grpSectionTwo.Enabled || !this.chkSectionTwo.Checked)
            {
                return eRafterCutType.ect_None;
            }
            if (this.optSectTwoHoriz.Checked)
            {
                return eRafterCutType.ect_Horizontal;
            }
            if (this.optSectionAngle.Checked)
            {
                return eRafterCutType.ect_AngleOfProjectedUpperEdge;
            }
            if (this.rafterProperties.CutType2 == eRafterCutType.ect_RightAngle)
            {
                return eRafterCutType.ect_RightAngle;
            }
            return eRafterCutType.ect_None;
        }

        /// <summary>
        /// Defaults: horizontal first cut, second cut checked with its horizontal option; angle
        /// editors span -360 to 360, the section length editor -1 to 1; texts and layout come from
        /// the resources.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RafterPage));
            this.grpRafter = new Infragistics.Win.Misc.UltraGroupBox();
            this.numAngle = new Torvolio.CyGUI.Controls.NumericEditor();
            this.optAngle = new System.Windows.Forms.RadioButton();
            this.optHorizontal = new System.Windows.Forms.RadioButton();
            this.optRightAngled = new System.Windows.Forms.RadioButton();
            this.optVertical = new System.Windows.Forms.RadioButton();
            this.chkSectionTwo = new System.Windows.Forms.CheckBox();
            this.grpSectionTwo = new Infragistics.Win.Misc.UltraGroupBox();
            this.label2 = new System.Windows.Forms.Label();
            this.numSectionLength = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label1 = new System.Windows.Forms.Label();
            this.numSectionAngle = new Torvolio.CyGUI.Controls.NumericEditor();
            this.optSectionAngle = new System.Windows.Forms.RadioButton();
            this.optSectTwoHoriz = new System.Windows.Forms.RadioButton();
            this.grpDetails = new Infragistics.Win.Misc.UltraGroupBox();
            this.sketchDynamic = new Torvolio.CyGUI.Sketches.SketchDynamic();
            ((System.ComponentModel.ISupportInitialize)(this.grpRafter)).BeginInit();
            this.grpRafter.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numAngle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpSectionTwo)).BeginInit();
            this.grpSectionTwo.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSectionLength)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSectionAngle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpDetails)).BeginInit();
            this.grpDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpRafter
            // 
            this.grpRafter.Controls.Add(this.numAngle);
            this.grpRafter.Controls.Add(this.optAngle);
            this.grpRafter.Controls.Add(this.optHorizontal);
            this.grpRafter.Controls.Add(this.optRightAngled);
            this.grpRafter.Controls.Add(this.optVertical);
            this.grpRafter.Controls.Add(this.chkSectionTwo);
            this.grpRafter.Controls.Add(this.grpSectionTwo);
            this.grpRafter.ForeColor = System.Drawing.SystemColors.ControlText;
            resources.ApplyResources(this.grpRafter, "grpRafter");
            this.grpRafter.Name = "grpRafter";
            // 
            // numAngle
            // 
            this.numAngle.BackColor = System.Drawing.Color.Transparent;
            this.numAngle.DecimalPlaces = -4;
            resources.ApplyResources(this.numAngle, "numAngle");
            this.numAngle.MaxValue = 360D;
            this.numAngle.MinValue = -360D;
            this.numAngle.Name = "numAngle";
            this.numAngle.Value = 0.78535000011000014D;
            this.numAngle.ValueType = Torvolio.CyGUI.Controls.NumericValueType.vt_Angle;
            // 
            // optAngle
            // 
            resources.ApplyResources(this.optAngle, "optAngle");
            this.optAngle.Name = "optAngle";
            // 
            // optHorizontal
            // 
            this.optHorizontal.Checked = true;
            resources.ApplyResources(this.optHorizontal, "optHorizontal");
            this.optHorizontal.Name = "optHorizontal";
            this.optHorizontal.TabStop = true;
            // 
            // optRightAngled
            // 
            resources.ApplyResources(this.optRightAngled, "optRightAngled");
            this.optRightAngled.Name = "optRightAngled";
            // 
            // optVertical
            // 
            resources.ApplyResources(this.optVertical, "optVertical");
            this.optVertical.Name = "optVertical";
            // 
            // chkSectionTwo
            // 
            this.chkSectionTwo.Checked = true;
            this.chkSectionTwo.CheckState = System.Windows.Forms.CheckState.Checked;
            resources.ApplyResources(this.chkSectionTwo, "chkSectionTwo");
            this.chkSectionTwo.Name = "chkSectionTwo";
            // 
            // grpSectionTwo
            // 
            this.grpSectionTwo.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.Etched;
            this.grpSectionTwo.Controls.Add(this.label2);
            this.grpSectionTwo.Controls.Add(this.numSectionLength);
            this.grpSectionTwo.Controls.Add(this.label1);
            this.grpSectionTwo.Controls.Add(this.numSectionAngle);
            this.grpSectionTwo.Controls.Add(this.optSectionAngle);
            this.grpSectionTwo.Controls.Add(this.optSectTwoHoriz);
            resources.ApplyResources(this.grpSectionTwo, "grpSectionTwo");
            this.grpSectionTwo.Name = "grpSectionTwo";
            // 
            // label2
            // 
            this.label2.BackColor = System.Drawing.SystemColors.ActiveBorder;
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // numSectionLength
            // 
            this.numSectionLength.BackColor = System.Drawing.Color.Transparent;
            this.numSectionLength.DecimalPlaces = -4;
            resources.ApplyResources(this.numSectionLength, "numSectionLength");
            this.numSectionLength.MaxValue = 1D;
            this.numSectionLength.MinValue = -1D;
            this.numSectionLength.Name = "numSectionLength";
            this.numSectionLength.Value = 1D;
            this.numSectionLength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.vt_Distance;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // numSectionAngle
            // 
            this.numSectionAngle.BackColor = System.Drawing.Color.Transparent;
            this.numSectionAngle.DecimalPlaces = -4;
            resources.ApplyResources(this.numSectionAngle, "numSectionAngle");
            this.numSectionAngle.MaxValue = 360D;
            this.numSectionAngle.MinValue = -360D;
            this.numSectionAngle.Name = "numSectionAngle";
            this.numSectionAngle.Value = 0.78535000011000014D;
            this.numSectionAngle.ValueType = Torvolio.CyGUI.Controls.NumericValueType.vt_Angle;
            // 
            // optSectionAngle
            // 
            resources.ApplyResources(this.optSectionAngle, "optSectionAngle");
            this.optSectionAngle.Name = "optSectionAngle";
            // 
            // optsectTwoHoriz
            // 
            this.optSectTwoHoriz.Checked = true;
            resources.ApplyResources(this.optSectTwoHoriz, "optsectTwoHoriz");
            this.optSectTwoHoriz.Name = "optsectTwoHoriz";
            this.optSectTwoHoriz.TabStop = true;
            // 
            // grpDetails
            // 
            this.grpDetails.Controls.Add(this.sketchDynamic);
            resources.ApplyResources(this.grpDetails, "grpDetails");
            this.grpDetails.Name = "grpDetails";
            // 
            // sketchDynamic
            // 
            resources.ApplyResources(this.sketchDynamic, "sketchDynamic");
            this.sketchDynamic.BackColor = System.Drawing.Color.White;
            this.sketchDynamic.DecimalPlaces = 3;
            this.sketchDynamic.Name = "sketchDynamic";
            this.sketchDynamic.VirtualSize = new System.Drawing.Size(302, 172);
            this.sketchDynamic.WorldHeight = 1D;
            this.sketchDynamic.WorldOrigin = null;
            this.sketchDynamic.WorldWidth = 1D;
            // 
            // RafterPage
            // 
            this.Controls.Add(this.grpRafter);
            this.Controls.Add(this.grpDetails);
            resources.ApplyResources(this, "$this");
            this.Name = "RafterPage";
            ((System.ComponentModel.ISupportInitialize)(this.grpRafter)).EndInit();
            this.grpRafter.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numAngle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpSectionTwo)).EndInit();
            this.grpSectionTwo.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numSectionLength)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSectionAngle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpDetails)).EndInit();
            this.grpDetails.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Clears the preview and redraws the profile at zero extra overhang. The filled polygon is
        /// added only when CreateRafterPoly returns true with points. The measures index poly by
        /// position: poly[0] is the overhang point on the upper edge, and poly[1] the next point
        /// along the head cut.
        /// </summary>
        private void DrawRafterSketch(RoofCrease crease, RafterProperties props)
        {
            this.sketchDynamic.ItemList.Clear();
            Poly2 poly = new Poly2();
            if (this.CreateRafterPoly(poly, 0.0, crease, props) && poly != null && poly.PointCount > 0)
            {
                SketchPolygon sketchPolygon = new SketchPolygon(this.sketchDynamic, poly);
                sketchPolygon.Filling.Image = ResourceHelper.LoadBitmap("Sparren.bmp");
                sketchPolygon.LineProps.LineColor = Color.Black;
                sketchPolygon.Filling.FillColor = Color.Gold;
                sketchPolygon.Filling.BackColor = Color.Gold;
                sketchPolygon.LineProps.Width = 1f;
                this.sketchDynamic.AddPrimitive(sketchPolygon);
            }
            SketchMeasureAngle sketchMeasureAngle = null;
            SketchMeasureLength sketchMeasureLength = null;
            // An angle measure at poly[0] appears only for right-angle or angle cuts without a
            // second cut; vertical and horizontal cuts get a length along poly[0] to poly[1].
            switch (props.CutType1)
            {
                case eRafterCutType.ect_RightAngle:
                    {
                        if (props.CutType2 == eRafterCutType.ect_None)
                        {
                            // Example: pitch 35 degrees gives -55 degrees, the same head angle
                            // CreateRafterPoly uses for a right-angle cut.
                            double angleDegrees = Util.RadiansToDegrees(crease.Pitch) - 90.0;
                            sketchMeasureAngle = new SketchMeasureAngle(this.sketchDynamic, poly[0], Util.DegreesToRadians(angleDegrees));
                            this.sketchDynamic.AddPrimitive(sketchMeasureAngle, this.sketchDynamic);
                        }
                        break;
                    }
                case eRafterCutType.ect_Verticel:
                    {
                        sketchMeasureLength = new SketchMeasureLength(this.sketchDynamic, new Line2(poly[0], poly[1]), 25);
                        this.sketchDynamic.AddPrimitive(sketchMeasureLength, this.sketchDynamic);
                        break;
                    }
                case eRafterCutType.ect_Horizontal:
                    {
                        sketchMeasureLength = new SketchMeasureLength(this.sketchDynamic, new Line2(poly[0], poly[1]), 25);
                        this.sketchDynamic.AddPrimitive(sketchMeasureLength, this.sketchDynamic);
                        break;
                    }
                case eRafterCutType.ect_Angle:
                    {
                        if (props.CutType2 == eRafterCutType.ect_None)
                        {
                            // Negated just as the head angle is in CreateRafterPoly.
                            sketchMeasureAngle = new SketchMeasureAngle(this.sketchDynamic, poly[0], -props.CutAngle1);
                            this.sketchDynamic.AddPrimitive(sketchMeasureAngle, this.sketchDynamic);
                        }
                        break;
                    }
            }
            // The second-cut length runs from poly[1] to poly[2] and is drawn only when a third
            // point exists; the other types add nothing.
            switch (props.CutType2)
            {
                case eRafterCutType.ect_Horizontal:
                    {
                        if (props.CutType1 != eRafterCutType.ect_Horizontal && poly.PointCount > 2)
                        {
                            sketchMeasureLength = new SketchMeasureLength(this.sketchDynamic, new Line2(poly[1], poly[2]), 25);
                            this.sketchDynamic.AddPrimitive(sketchMeasureLength, this.sketchDynamic);
                        }
                        break;
                    }
                case eRafterCutType.ect_AngleOfProjectedUpperEdge:
                    {
                        if (poly.PointCount > 2)
                        {
                            sketchMeasureLength = new SketchMeasureLength(this.sketchDynamic, new Line2(poly[1], poly[2]), 25);
                            this.sketchDynamic.AddPrimitive(sketchMeasureLength, this.sketchDynamic);
                        }
                        break;
                    }
                case eRafterCutType.ect_None:
                    {
                        break;
                    }
                case eRafterCutType.ect_RightAngle:
                    {
                        break;
                    }
                case eRafterCutType.ect_Verticel:
                    {
                        break;
                    }
            }
            this.sketchDynamic.ZoomAll(50.0);
        }


        /// <summary>
        /// Fills poly with the rafter's side profile and returns true. In this frame the upper edge
        /// passes through the origin, rising at the crease pitch. For a verge crease it adds only a
        /// two-point vertical line at -Projection and returns false. deltaOverhang extends the
        /// overhang beyond crease.Overhang. Points run from the overhang end down the head cut,
        /// past any purlin notch, to the ridge-side cut, ending on the upper edge.
        /// </summary>
        public bool CreateRafterPoly(Poly2 poly, double deltaOverhang, RoofCrease crease, RafterProperties props)
        {
            double originX = 0.0;
            double originY = 0.0;
            if (crease.IsVerge)
            {
                poly.Points.Add(new Vector2(originX - crease.Projection, 0.5));
                poly.Points.Add(new Vector2(originX - crease.Projection, 4.0));
                poly.Points[0].Tag = crease;
                return false;
            }
            double cosPitch = Util.Cos(crease.Pitch);
            double headAngle = 90.0;
            double sectionTwoAngle = 0.0;
            // The head-cut length comes from crease.Rafter.HeadDistance, raised to at least 0.01.
            double headDistance = 0.01;
            if (crease.Rafter.HeadDistance > 0.01)
            {
                headDistance = crease.Rafter.HeadDistance;
            }
            // Head-cut direction in degrees from the +x axis; it stays 90 for any other cut type.
            // Example: pitch 30 degrees with a right-angle cut gives -60, perpendicular to the
            // upper edge.
            switch (props.CutType1)
            {
                case eRafterCutType.ect_RightAngle:
                    headAngle = Util.RadiansToDegrees(crease.Pitch) - 90.0;
                    break;
                case eRafterCutType.ect_Verticel:
                    headAngle = -90.0;
                    break;
                case eRafterCutType.ect_Horizontal:
                    headAngle = 0.0;
                    break;
                case eRafterCutType.ect_Angle:
                    headAngle = -Util.RadiansToDegrees(crease.Rafter.CutAngle1);
                    break;
            }
            long pointCount = 0L;
            Line2 upperEdge = new Line2();
            Line2 lowerEdge = new Line2();
            Line2 headLine = new Line2();
            Line2 ridgeLine = new Line2();
            Line2 sectionTwoLine = new Line2();
            // Eight slots suffice: at most seven points are added (overhang point, two for the
            // second cut, two for the notch, two at the ridge cut).
            Vector2[] points = new Vector2[8];
            upperEdge.p1.x = 0.0;
            upperEdge.p1.y = originY;
            upperEdge.p2.x = upperEdge.p1.x + 100.0 * Util.Cos(crease.Pitch);
            upperEdge.p2.y = upperEdge.p1.y + 100.0 * Util.Sin(crease.Pitch);
            lowerEdge.p1.x = 0.0;
            // Placing the lower edge Height/cos(pitch) below the upper edge vertically makes their
            // perpendicular spacing equal to Height; e.g. height 0.2 at pitch 60 degrees gives a
            // vertical offset of 0.4.
            lowerEdge.p1.y = originY - crease.Rafter.Height / cosPitch;
            lowerEdge.p2.x = lowerEdge.p1.x + 100.0 * Util.Cos(crease.Pitch);
            lowerEdge.p2.y = lowerEdge.p1.y + 100.0 * Util.Sin(crease.Pitch);
            Vector2 intersection = new Vector2();
            double overhangX = originX - crease.Overhang - deltaOverhang;
            // The first point is where the upper edge meets the vertical line x = -(Overhang +
            // deltaOverhang).
            upperEdge.IntersectLine(new Line2(overhangX, 1.0, overhangX, 0.0), intersection);
            points[0] = new Vector2(intersection);
            pointCount += 1L;
            Vector2 headPoint = new Vector2();
            headPoint.x = points[0].x + headDistance * Util.Cos(Util.DegreesToRadians(headAngle));
            headPoint.y = points[0].y + headDistance * Util.Sin(Util.DegreesToRadians(headAngle));
            headLine = new Line2(new Vector2(points[0]), new Vector2(headPoint));
            TemplatePurlin inferiorPurlin = crease.ParentSection.InferiorPurlin;
            int creaseIndex = crease.ParentSection.RoofCreases.IndexOf(crease);
            double purlinNotch = crease.Rafter.Height - inferiorPurlin.PlumbDis;
            bool notchAtPurlin = false;
            // Only the first crease of the section is notched, and only when the inferior purlin
            // is suppressed and the rafter exceeds its PlumbDis by more than 0.0001. The lower
            // edge is then offset by -purlinNotch; later steps offset it by +purlinNotch to
            // return.
            if (inferiorPurlin.LocationType == ePurlinLocationType.plt_Suppressed && purlinNotch > 0.0001 && creaseIndex == 0)
            {
                notchAtPurlin = true;
            }
            if (notchAtPurlin)
            {
                lowerEdge = lowerEdge.CreateParallel(-purlinNotch);
            }
            // Negated distance from the upper edge to the head point, divided by 100; the
            // second-cut branch requires Height minus this to exceed 0.001.
            double headOffset = -upperEdge.GetDistanceTo(headPoint);
            headOffset /= 100.0;
            // These cut-type tests read crease.Rafter, while the head angle above came from props.
            // With a second cut, the head point becomes a vertex, and a unit-length line leaves it
            // at sectionTwoAngle to meet the lower edge. Otherwise the head line itself meets the
            // lower edge.
            if (crease.Rafter.CutType2 != eRafterCutType.ect_None && crease.Rafter.CutType1 != eRafterCutType.ect_Horizontal && crease.Rafter.Height - headOffset > 0.001)
            {
                if (crease.Rafter.CutType2 == eRafterCutType.ect_Horizontal)
                {
                    sectionTwoAngle = 0.0;
                }
                else
                {
                    // Example: pitch 30 degrees and CutAngle2 10 degrees give a 20 degree line.
                    sectionTwoAngle = Util.DegreesToRadians(Util.RadiansToDegrees(crease.Pitch) - Util.RadiansToDegrees(crease.Rafter.CutAngle2));
                }
                sectionTwoLine = new Line2();
                sectionTwoLine.p1.x = headLine.p2.x;
                sectionTwoLine.p1.y = headLine.p2.y;
                sectionTwoLine.p2.x = sectionTwoLine.p1.x + 1.0 * Util.Cos(sectionTwoAngle);
                sectionTwoLine.p2.y = sectionTwoLine.p1.y + 1.0 * Util.Sin(sectionTwoAngle);
                points[pointCount] = new Vector2(headLine.p2);
                pointCount += 1L;
                if (sectionTwoLine.IntersectLine(lowerEdge, intersection) != Line2.IntersectLineResult.ilr_Null)
                {
                    points[pointCount] = new Vector2(intersection);
                    pointCount += 1L;
                }
            }
            else if (headLine.IntersectLine(lowerEdge, intersection) != Line2.IntersectLineResult.ilr_Null)
            {
                points[pointCount] = new Vector2(intersection);
                pointCount += 1L;
            }
            // purlinLine starts at the purlin's GroundDist and SuppHeight and runs Height along
            // (-sin pitch, cos pitch), perpendicular to the upper edge.
            if (notchAtPurlin)
            {
                Line2 purlinLine = new Line2();
                purlinLine.p1.x = inferiorPurlin.GroundDist;
                purlinLine.p1.y = inferiorPurlin.SuppHeight;
                purlinLine.p2.x = purlinLine.p1.x - crease.Rafter.Height * Util.Sin(crease.Pitch);
                purlinLine.p2.y = purlinLine.p1.y + crease.Rafter.Height * Util.Cos(crease.Pitch);
                if (lowerEdge.IntersectLine(purlinLine, intersection) != Line2.IntersectLineResult.ilr_Null)
                {
                    // The unit-length line from the second-cut branch passes the 1E-05 test. If
                    // its lower point already lies at or right of the notch (within 0.001), the
                    // notch is dropped: the lower edge is offset back and the last point is moved
                    // onto it.
                    if (sectionTwoLine.Length > 1E-05 && points[pointCount - 1L].x > intersection.x - 0.001)
                    {
                        lowerEdge.CreateParallel(purlinNotch, lowerEdge);
                        if (sectionTwoLine.IntersectLine(lowerEdge, intersection) != Line2.IntersectLineResult.ilr_Null)
                        {
                            points[pointCount - 1L] = new Vector2(intersection);
                        }
                        notchAtPurlin = false;
                    }
                    // A kept notch adds two points: where the offset lower edge meets the purlin
                    // line, and, after offsetting back, where the restored lower edge meets it.
                    if (notchAtPurlin)
                    {
                        points[pointCount] = new Vector2(intersection);
                        pointCount += 1L;
                    }
                }
                if (notchAtPurlin)
                {
                    lowerEdge.CreateParallel(purlinNotch, lowerEdge);
                    if (lowerEdge.IntersectLine(purlinLine, intersection) != Line2.IntersectLineResult.ilr_Null)
                    {
                        points[pointCount] = new Vector2(intersection);
                        pointCount += 1L;
                    }
                }
            }
            // The ridge-side cut is a vertical line at x = 0.25 - RafterRidgeCutProjection; its
            // lower-edge point, then its upper-edge point, close the profile.
            crease.RafterRidgeType = eRafterRidgeType.rrt_Normal;
            double ridgeX = originX + 0.25 - crease.RafterRidgeCutProjection;
            ridgeLine = new Line2(ridgeX, 0.0, ridgeX, 100.0);
            if (lowerEdge.IntersectLine(ridgeLine, intersection) != Line2.IntersectLineResult.ilr_Null)
            {
                points[pointCount] = new Vector2(intersection);
                pointCount += 1L;
            }
            if (upperEdge.IntersectLine(ridgeLine, intersection) != Line2.IntersectLineResult.ilr_Null)
            {
                points[pointCount] = new Vector2(intersection);
                pointCount += 1L;
            }
            // Copies of the collected points replace poly's contents; point 0 is tagged with the
            // crease, point 1 with crease.Rafter.Tag.
            poly.Points.Clear();
            for (long i = 0L; i < pointCount; i += 1L)
            {
                poly.Points.Add(new Vector2(points[i].x, points[i].y));
            }
            poly.Points[0].Tag = crease;
            poly.Points[1].Tag = crease.Rafter.Tag;
            return true;
        }
        /// <summary>
        /// Builds the controls that the pre-initializing constructor left out.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();
            this.InitializeComponent();
        }
    }
}
