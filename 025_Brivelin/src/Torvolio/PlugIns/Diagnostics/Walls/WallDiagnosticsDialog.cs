/*
 * Finds wall ends that stop just short of another wall, end on its far face, or run slightly past
 * it, and trims them on request. Initialize stores the foil and runs Analytics, which tests wall
 * pairs, fills errorPointsCache with one entry per flawed end and builds colored preview markers
 * in v2DObjList. The tolerance editors, the checkbox and the color buttons all rerun Analytics.
 * The batch buttons and clicks on a marker pass cache entries to BatchModify, which trims the
 * walls, refreshes them in the document and analyses again. A separate repair applies
 * Diagnostics.ModifyWalls to the walls that Diagnostics.CollectWalls gathers for the angle
 * tolerance.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CaltaRa;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Controls;


namespace Torvolio.PlugIns.Diagnostics.Walls
{
	public partial class WallDiagnosticsDialog : CyGUI.Base.CyDialog
	{
        BFoilAEC curBFoil;
        /// <summary>
        /// Preview shapes, rebuilt by every Analytics run; each shape's Tag holds the
        /// IntersectionInfo it marks, which MouseUp reads after a hit test.
        /// </summary>
        readonly V2DObjectList v2DObjList = new V2DObjectList();
        /// <summary>
        /// Set in CyWallDlg_Load only when the preview's first view map is a ViewMap2D; the view
        /// event handlers are attached only in that case.
        /// </summary>
        ViewMap2D viewMap = null;
        /// <summary>
        /// Length tolerance, 0.01 until numTolerance changes it; it bounds how far a wall end may
        /// miss or pass a face and still count as an error, and it is the slack for the on-segment
        /// tests in CollIntersections.
        /// </summary>
        double eps = 1.0 / 100.0;
        /// <summary>
        /// Errors from the last Analytics run, cleared at its start; BatchModify trims only walls
        /// referenced here, so entries are stale once walls change until Analytics runs again.
        /// </summary>
        readonly List<CyAEC.Elements.Wall.IntersectionInfo> errorPointsCache = new List<CyAEC.Elements.Wall.IntersectionInfo>();
        
        
        /// <summary>
        /// Original label texts kept in Initialize and used as format strings, with the count as
        /// argument 0.
        /// </summary>
        string outsideText;
        string overlappingText;
        string extendingText;
        string wallCountText;
        /// <summary>
        /// Angle tolerance in radians for CollectWalls, starting at the degree-to-radian factor
        /// (one degree), as the angle editor's designer default 0.01745 does.
        /// </summary>
        double angleTolerance = Util.Degree2Rad;
        /// <summary>
        /// Walls returned by Diagnostics.CollectWalls for the current angle tolerance; refilled in
        /// Settings_Changed and emptied after a repair, so a second repair click does nothing until
        /// the settings change.
        /// </summary>
        List<BaseWall> cachedWalls = new List<BaseWall>();
        /// <summary>
        /// Mirrors chkAllowEps; when true, CheckIntersectionWalls rounds its three distances to 9
        /// decimals before testing them.
        /// </summary>
        bool useEpsilon = false;

        private System.ComponentModel.IContainer components = null;
        private GroupBox grpPreview2D;
        private View2DControl view2DControl;
        private GroupBox grpAnalytics;
        private NumericEditor numTolerance;
        private Button btnOutside;
        private Label lblTolerance;
        private Button btnExtending;
        private Button btnOverlapping;
        private Label lblOverlapping;
        private Label lblOutside;
        private Label lblExtending;
        private Button btnColorExtending;
        private Button btnColorOutside;
        private Button btnColorOverlapping;
        private Label label3;
        private Label label2;
        private Label label1;
        private Label label4;
        private Button btnAngeldWallsColor;
        private Button btnRepairAngledWalls;
        private Label label5;
        private NumericEditor numAngleTolerance;
        private Label lblAngeledWalls;
        private CheckBox chkAllowEps;

        public WallDiagnosticsDialog()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

        /// <summary>
        /// Must run before any other method, since they all read curBFoil; it seeds the editors
        /// from the field defaults and performs the first analysis.
        /// </summary>
        public void Initialize(BFoilAEC currentFoil)
        {
            curBFoil = currentFoil;

            numTolerance.Value = eps;

            // The label texts are read before Analytics writes counts into them, so they still
            // hold their format placeholders.
            extendingText = lblExtending.Text;
            outsideText = lblOutside.Text;
            overlappingText = lblOverlapping.Text;
            wallCountText = lblAngeledWalls.Text;
            view2DControl.HideLineWidth = true;
            cachedWalls = Diagnostics.CollectWalls(currentFoil, angleTolerance);
            lblAngeledWalls.Text = string.Format(wallCountText, cachedWalls.Count);
            numAngleTolerance.Value = angleTolerance;
            useEpsilon = chkAllowEps.Checked;
            Analytics(false);
        }

        /// <summary>
        /// Rebuilds errorPointsCache and the preview shapes from scratch, then writes the three
        /// counts into their labels.
        /// </summary>
        void Analytics(bool update=false)
        {
            errorPointsCache.Clear();
            v2DObjList.Clear();

            
            List<BaseWall> walls = new List<BaseWall>();

            // Find all walls
            foreach (IBaseObject testObj in curBFoil.BaseObjectList)
            {
                BaseWall wall = testObj as BaseWall;
                if (wall != null)
                {
                    walls.Add(wall);
                }
            }


            // Each pass takes the first unchecked wall, tests it against every other wall still
            // unchecked and then removes it, so each unordered pair in the second loop is visited
            // once, with the earlier wall as the first argument.
            List<BaseWall> unchecked_WallList = new List<BaseWall>(walls);

            // Check Errors
            // For Wall in the list of walls do...
            int testVar = 0;

            while (unchecked_WallList.Count > 0)
            {
                List<BaseWall> unchecked_ListOfIntWalls_ForW = new List<BaseWall>(unchecked_WallList);

                BaseWall curWall = unchecked_WallList[0];

                unchecked_ListOfIntWalls_ForW.Remove(curWall); //remove 
                
                // Partners listed in the wall's intersectedWalls are tested first with their
                // IntersectionWall record; they are tested even if already processed, so such a
                // pair can be checked in both directions.
                for (int k = 0; k < curWall.intersectedWalls.Count; ++k)
                {
                    CyAEC.Elements.Wall.IntersectionWall intW = (CyAEC.Elements.Wall.IntersectionWall) curWall.intersectedWalls[k];

                    BaseWall intWall = curWall.Document.FindBaseObjectByGuid(intW.WallGuid) as BaseWall;
                    if (intWall != null)
                    {
                        testVar++;
                        CheckIntersectionWalls(curWall, intWall, intW);
                        // Removing the partner stops the loop below from testing it again without
                        // its record; Remove simply returns false if it was already processed.
                        unchecked_ListOfIntWalls_ForW.Remove(intWall);
                    }

                }


                try
                {
                    // for walls intersected with curWall, but w. o. intersectedWalls list
                    for (int k = 0; k < unchecked_ListOfIntWalls_ForW.Count; ++k)
                    {
                        BaseWall intWall = unchecked_ListOfIntWalls_ForW[k];

                        testVar++;
                        CheckIntersectionWalls(curWall, intWall, null);
                    }
                }
                finally
                {
                    // Removing curWall from unchecked_WallList is what ends the while loop.
                    unchecked_WallList.Remove(curWall);
                    walls.Remove(curWall);
                }
            }

            int extendingCounter = 0;
            int overlappingCounter = 0;
            int outsideCounter = 0;


            foreach (IntersectionInfo err in errorPointsCache)
            {
                // The marker sits on the wall end named by AtP1, not on the stored cut point.
                Vector2 v = new Vector2(err.AtP1 ? err.Wall.CenterLine.p1 : err.Wall.CenterLine.p2);

                // A half-unit circle, discretized into 128 points, drawn semi-transparent in the
                // color currently on the matching color button.
                Circle2 c = new Circle2(v, 0.5);

                // Stays black and uncounted for any error type other than the three handled below.
                Color color = Color.Black;

                switch (err.ErrorType)
                {
                    case IntersectionErrorType.Extending:
                        color = btnColorExtending.BackColor;
                        ++extendingCounter;
                        break;
                    case IntersectionErrorType.Overlapping:
                        color = btnColorOverlapping.BackColor;
                        ++overlappingCounter;
                        break;
                    case IntersectionErrorType.Outside:
                        color = btnColorOutside.BackColor;
                        ++outsideCounter;
                        break;
                }

                HatchFillProperties hfp = new HatchFillProperties(FillStyle.Solid, color);
                hfp.Transparency = 0.5;

                LineProperties braceProps = new LineProperties();
                braceProps.LineColor = color;

                V2DPolygon poly = new V2DPolygon(c.Discretize(128, true), hfp, braceProps, V2DObjectBehaviorFlags.Default);
                poly.Tag = err;
                v2DObjList.Add(poly);

                MarkerProperties markerProps = new MarkerProperties();
                markerProps.MarkerColor = Color.Black;

                V2DPoint point = new V2DPoint(v, markerProps, V2DObjectBehaviorFlags.Default);
                point.Tag = err;
                v2DObjList.Add(point);
            }
            lblExtending.Text = string.Format(extendingText, extendingCounter);
            lblOverlapping.Text = string.Format(overlappingText, overlappingCounter);
            lblOutside.Text = string.Format(outsideText, outsideCounter);
        }


        /// <summary>
        /// Variant of the check that uses only the two center lines. The band for an end is above
        /// wall's half thickness and at most that plus eps: thickness 0.3 and eps 0.01 give (0.15,
        /// 0.16].
        /// </summary>
        void CheckIntersectionCenterLines(BaseWall wall, BaseWall wall2, CyAEC.Elements.Wall.IntersectionWall intW = null)
        {
            Line2 line = new Line2(wall.CenterLine);
            Line2 line2 = new Line2(wall2.CenterLine);

            double dist = wall.Thickness / 2.0 + eps;

            IntersectionResult ir = line.Intersection(line2);
            if (!ir.IsIntersecting)
                return;

            double dist1 = Util.Abs(ir.Intersection2.GetDistanceTo(line2.p1));
            double dist2 = Util.Abs(ir.Intersection2.GetDistanceTo(line2.p2));


            // Only the first of wall2's ends found inside the band is recorded, and it is
            // classified against the opposite end.
            if (dist1 <= dist && dist1 > (wall.Thickness / 2.0))
            {
                errorPointsCache.Add(new IntersectionInfo(wall2, true, ir.Intersection2, GetIntersectionErrorType(line2.p2, ir.Intersection2, line2.Length, wall.Thickness / 2.0)));
            }
            else if (dist2 <= dist && dist2 > (wall.Thickness / 2.0))
            {
                errorPointsCache.Add(new IntersectionInfo(wall2, false, ir.Intersection2, GetIntersectionErrorType(line2.p1, ir.Intersection2, line2.Length, wall.Thickness / 2.0)));
            }

            double dist3 = 0.0;

            // When the record places the cut at P1 or P2 of wall, that end of wall is tested
            // against the same band.
            if (intW != null && (intW.Location == IntersectionLocation.P1 || intW.Location == IntersectionLocation.P2))
            {
                dist3 = Util.Abs(ir.Intersection2.GetDistanceTo(intW.Location == IntersectionLocation.P1 ? line.p1 : line.p2));

                if (dist3 <= dist && dist3 > (wall.Thickness / 2.0))
                {
                    errorPointsCache.Add(new IntersectionInfo(wall, intW.Location == IntersectionLocation.P1, ir.Intersection2, GetIntersectionErrorType(line2.p2, ir.Intersection2, line2.Length, wall.Thickness / 2.0)));
                }
            }

            // For an Outside record the band's lower edge drops by 0.01, and the opposite end must
            // lie closer than wall2's length to the cut point.
            if (intW != null && intW.Location == IntersectionLocation.Outside)
            {
                if (dist1 > (wall.Thickness / 2.0) - 0.01 && dist1 < dist)
                {
                    if (dist2 < line2.Length)
                    {
                        errorPointsCache.Add(new IntersectionInfo(wall2, true, ir.Intersection2, GetIntersectionErrorType(line2.p2, ir.Intersection2, line2.Length, wall.Thickness / 2.0)));
                    }
                }
                else if ((dist2 > (wall.Thickness / 2.0) - 0.01 && dist2 < dist))
                {
                    if (dist1 < line2.Length)
                    {
                        errorPointsCache.Add(new IntersectionInfo(wall2, false, ir.Intersection2, GetIntersectionErrorType(line2.p1, ir.Intersection2, line2.Length, wall.Thickness / 2.0)));
                    }
                }

            }



        }

        /// <summary>
        /// Tests where wall2's center line meets the two side lines of wall and records at most one
        /// error for wall2's end nearest that wall.
        /// </summary>
        void CheckIntersectionWalls(BaseWall wall, BaseWall wall2, CyAEC.Elements.Wall.IntersectionWall intersectionWall = null)
        {

            // WallSides[0] and WallSides[2] supply the two face lines of wall.
            WallSide ws1 = wall.WallSides[0];
            WallSide ws2 = wall.WallSides[2];

            Line2 line1 = wall.LineFromSegments(ws1);
            Line2 line2 = wall.LineFromSegments(ws2);


            Line2 line3 = new Line2(wall2.CenterLine);


            IntersectionResult ir1 = line1.Intersection(line3);
            int erg1 = CollIntersections(ir1, line1, line3, true);
            if(erg1 == 0)
            {
                return;
            }

            IntersectionResult ir2 = line2.Intersection(line3);
            int erg2 = CollIntersections(ir2, line2, line3, true);
            if (erg2 == 0)
            {
                return;
            }

            // The pair is examined only if both faces intersect the center line and at least one
            // of them gives a 2.
            if (erg1 < 2 && erg2 < 2)
            {
                return;
            }



            double d1 = ir1.Intersection2.GetDistanceTo(line3.p1);
            double d2 = ir1.Intersection2.GetDistanceTo(line3.p2);


            // l11 is wall2's end nearer the first face intersection, and l12 is its far end;
            // distances below are measured from l12.
            Vector2 l11 = line3.p1.GetDistanceTo(ir1.Intersection2) < line3.p2.GetDistanceTo(ir1.Intersection2) ? line3.p1 : line3.p2;
            Vector2 l12 = l11 == line3.p1 ? line3.p2 : line3.p1;


            Vector2 f1 = ir1.Intersection2;
            Vector2 f2 = ir2.Intersection2;

            // After this swap f1 is the face intersection nearer l12, so d3 is no greater than d4.
            if (ir1.Intersection2.GetDistanceTo(l12) > ir2.Intersection2.GetDistanceTo(l12))
            {
                Vector2 tc = f1;
                f1 = f2;
                f2 = tc;
            }

            IntersectionErrorType error = IntersectionErrorType.NoError;

            double d3 = l12.GetDistanceTo(f1);
            double d4 = l12.GetDistanceTo(f2);
            double d5 = line3.Length;


            double d6 = l12.GetDistanceTo(f1);
            double d7 = l12.GetDistanceTo(f2);
            double d8 = line3.Length;


            if (useEpsilon)
            {
                d3 = Util.Round(d3, 9);
                d4 = Util.Round(d4, 9);
                d5 = Util.Round(d5, 9);
            }


            bool outsideFlag = false;

            // True when wall's intersectedWalls lists wall2 with an Outside location.
            foreach (CyAEC.Elements.Wall.IntersectionWall intW in wall.intersectedWalls)
            {
                if(wall2.ObjectGuid == intW.WallGuid && intW.Location == IntersectionLocation.Outside)
                {
                    outsideFlag = true;
                }
            }


            // inv is how far the farther face lies beyond wall2's length; zero means wall2's end
            // sits exactly on that face.
            double inv = d4 - d5;

            // Intersection Error Test (Outside)
            if (d3 > d5 && Math.Abs(d5 - d3) > CyGlobal.EPS5 && d3 - d5 < eps)
            {
                // Outside: even the nearer face lies past wall2's end, by more than EPS5 and less
                // than eps. For example, d5 4.0 and d3 4.005 with eps 0.01.
                error = IntersectionErrorType.Outside;
            }
            else if (outsideFlag && Util.Round(inv, 12) == 0.0 || ((inv > -CyGlobal.EPS5) && (inv < CyGlobal.EPS5)))
            {
                // The && binds tighter than ||, so a near-zero inv (between -EPS5 and EPS5) gives
                // Overlapping whatever outsideFlag holds.
                error = IntersectionErrorType.Overlapping;
            }
            else if (d5 > d4 && Math.Abs(d5 - d4) > CyGlobal.EPS4 && d5 - d4 <= eps)
            {
                // Extending: wall2's end passes the farther face by more than EPS4 and at most
                // eps. For example, d4 4.0, d5 4.005 and eps 0.01.
                error = IntersectionErrorType.Extending;
            }

            if (error != IntersectionErrorType.NoError)
            {
                // Records wall2, which end is involved, and the nearer face point f1.
                errorPointsCache.Add(new IntersectionInfo(wall2, l11 == line3.p1, f1, error));
            }


            int erg = CollIntersections(ir2, line2, line3, true);
            erg = CollIntersections(ir2, line1, line3, true);
        }


        /// <summary>
        /// Returns 0 when the lines do not meet, 2 when they meet and alwaysExtendOutside is false,
        /// and otherwise 1 or 2 depending on the segment tests below.
        /// </summary>
        int CollIntersections(IntersectionResult ir, Line2 line, Line2 line2, bool alwaysExtendOutside = false)
        {
            if (!ir.IsIntersecting)
                return 0;

            if (!alwaysExtendOutside)
                return 2;

            // An intersection off the first segment (beyond eps) yields 1 only if its
            // perpendicular foot is off the segment and more than 0.5 from both ends.
            if (!ir.Intersection2.OnLineSegment(line.p1, line.p2, true, eps))
            {
                Vector2 perpPt = line.PerpendicularPoint(ir.Intersection2);
                if (!line.OnLineSegment(perpPt) && perpPt.GetDistanceTo(line.p1) > 0.5 && perpPt.GetDistanceTo(line.p2) > 0.5)
                    return 1;
            }

            // The same test applied to the second segment.
            if (!ir.Intersection2.OnLineSegment(line2.p1, line2.p2, true, eps))
            {
                Vector2 perpPt2 = line.PerpendicularPoint(ir.Intersection2);
                if (!line2.OnLineSegment(perpPt2) && perpPt2.GetDistanceTo(line2.p1) > 0.5 && perpPt2.GetDistanceTo(line2.p2) > 0.5)
                    return 1;
            }

            return 2;
        }


        /// <summary>
        /// Classifies by comparing the line length with the distance from refPt to cutPt, plus or
        /// minus half the thickness. With length 5 and half 0.15: a distance of 5.2 gives Outside
        /// (5 &lt; 5.05), 4.8 gives Extending (5 &gt; 4.95), and 4.9 gives Overlapping.
        /// </summary>
        IntersectionErrorType GetIntersectionErrorType(Vector2 refPt, Vector2 cutPt, double lineLength, double halfThickness)
        {
            double dist = refPt.GetDistanceTo(cutPt);

            if (lineLength < dist - halfThickness)
                return IntersectionErrorType.Outside;

            return lineLength > dist + halfThickness ?
                IntersectionErrorType.Extending :
                IntersectionErrorType.Overlapping;
        }


        /// <summary>
        /// Runs on the preview control's Loaded event.
        /// </summary>
        private void CyWallDlg_Load(object sender, EventArgs e)
        {
            ViewMap2D view2D = view2DControl.Document.ViewManContainer[0].ViewMap as ViewMap2D;
            if (view2D != null)
            {
                viewMap = view2D;

                viewMap.ViewForm.BackColor = Color.White;

                // Handlers are attached only after viewMap is assigned.
                view2DControl.MouseWheel += View2DControl_MouseWheel;
                view2DControl.MouseMove += View2DControl_MouseMove;
                view2DControl.MouseUp += View2DControl_MouseUp;
                view2DControl.KeyDown += View2DControl_KeyDown;
                view2DControl.KeyUp += View2DControl_KeyUp;

                UpdatePreview();
            }
        }


        private void View2DControl_MouseWheel(Object sender, MouseEventArgs e)
        {
            viewMap.OnMouseWheel(sender, e);
            viewMap.UpdateView(ViewUpdateReason.UpdateViews, viewMap);
        }

        private void View2DControl_MouseMove(Object sender, MouseEventArgs e)
        {
            if (viewMap != null)
            {
                viewMap.OnMouseMove(sender, e);
            }
        }

        /// <summary>
        /// Shared by the checkbox and both tolerance editors; it rereads all three settings and
        /// recollects the walls before reanalysing, because Analytics reads eps and useEpsilon.
        /// </summary>
        private void Settings_Changed(object sender, EventArgs e)
        {
            useEpsilon = chkAllowEps.Checked;
            eps = numTolerance.Value;
            angleTolerance = numAngleTolerance.Value;
            cachedWalls = Diagnostics.CollectWalls(curBFoil, angleTolerance);//update

            Analytics(false);
            UpdatePreview();
        }



        private void View2DControl_MouseUp(Object sender, MouseEventArgs e)
        {
            foreach (V2DObject v2dObj in v2DObjList)
            {
                // Hit test against bounding boxes in world coordinates; the first tagged hit trims
                // only that one entry, whether the circle or the point was clicked.
                if (v2dObj.GetBoundingBox(viewMap.ViewMan2D, viewMap).PointInside(new Vector2(viewMap.DCtoWC(new Point(e.X, e.Y)))))
                {
                    IntersectionInfo ii = v2dObj.Tag as IntersectionInfo;
                    if (ii != null)
                    {
                        BatchModify(ii.ErrorType, ii);
                        return;
                    }
                }
            }
        }

        private void View2DControl_KeyDown(Object sender, KeyEventArgs e)
        {
            viewMap.OnKeyDown(sender, e);
        }

        private void View2DControl_KeyUp(Object sender, KeyEventArgs e)
        {
            viewMap.ProcessDialogKey(e.KeyData);
            viewMap.UpdateView(ViewUpdateReason.ViewUpdateObjects, viewMap);
        }

        /// <summary>
        /// Shared by the four color buttons; the button's BackColor is the stored color, and
        /// Analytics is rerun so the markers pick it up.
        /// </summary>
        private void btnColorAny_Click(object sender, EventArgs e)
        {
            Button btn = sender as Button;
            if (btn != null)
            {
                ColorDialog dlg = new ColorDialog();
                dlg.Color = btn.BackColor;
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    btn.BackColor = dlg.Color;
                    Analytics(false);
                    UpdatePreview();
                }
            }
        }




        /// <summary>
        /// btnOutside maps to Outside and btnExtending to Extending; any other sender, here
        /// btnOverlapping, maps to Overlapping.
        /// </summary>
        private void btnBatchModify_Click(object sender, EventArgs e)
        {
            IntersectionErrorType error = IntersectionErrorType.Outside;
            if (sender != btnOutside)
            {
                error = (sender == btnExtending) ? IntersectionErrorType.Extending : IntersectionErrorType.Overlapping;
            }

            BatchModify(error, null);
        }

        /// <summary>
        /// With errorInfo null, trims every cached entry of errorType; otherwise trims only that
        /// entry, and only if its type matches, stopping after it.
        /// </summary>
        void BatchModify(IntersectionErrorType errorType, IntersectionInfo errorInfo)
        {
            BaseObjectCollList coll = new BaseObjectCollList();
            foreach (CyAEC.Elements.Wall.IntersectionInfo info in errorPointsCache)
            {
                if (errorInfo != null && info != errorInfo)
                    continue;

                if (info.ErrorType == errorType)
                {
                    info.TrimWall();
                    coll.Add(info.Wall);

                    if (errorInfo != null)
                        break;
                }
            }


            // Refreshes views only when a wall was trimmed; view managers are disabled with the
            // Undo flag while each wall is updated and reinserted, then re-enabled.
            if (coll.Count > 0)
            {
                Document doc = coll[0].Document;
                doc.DisableAllViewMans(ViewManEnableToggleFlags.Undo);

                foreach (BaseWall curWall in coll)
                {
                    bool needsUndo = curWall.InitializeUpdate();
                    curWall.FinalizeUpdate(needsUndo);
                    doc.ViewManInsert(curWall, false);
                }

                doc.EnableAllViewMans(true);
                doc.IsModified = true;
            }

            // The cache describes walls before trimming, so it is rebuilt.
            Analytics(false);
            UpdatePreview();
        }


        private void btnModifyWalls_Click(object sender, EventArgs e)
        {
            // The document is taken before the list is cleared, so it can still be marked modified
            // after the repair.
            Document doc = cachedWalls.Count > 0 ? cachedWalls[0].Document : null;

            Diagnostics.ModifyWalls(angleTolerance, cachedWalls);
            cachedWalls.Clear();
            Analytics(false);
            UpdatePreview();

            if (doc != null)
            {
                doc.IsModified = true;
            }
        }


        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout; it wires both tolerance editors and the checkbox to Settings_Changed
        /// (numTolerance through ValueChanging), the four color buttons to btnColorAny_Click, and
        /// the three batch buttons to btnBatchModify_Click.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WallDiagnosticsDialog));
            this.grpPreview2D = new System.Windows.Forms.GroupBox();
            this.view2DControl = new Torvolio.CyCore.V2D.View2DControl();
            this.grpAnalytics = new System.Windows.Forms.GroupBox();
            this.chkAllowEps = new System.Windows.Forms.CheckBox();
            this.lblAngeledWalls = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.numAngleTolerance = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label4 = new System.Windows.Forms.Label();
            this.btnAngeldWallsColor = new System.Windows.Forms.Button();
            this.btnRepairAngledWalls = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.btnColorExtending = new System.Windows.Forms.Button();
            this.btnColorOutside = new System.Windows.Forms.Button();
            this.btnColorOverlapping = new System.Windows.Forms.Button();
            this.lblOverlapping = new System.Windows.Forms.Label();
            this.lblOutside = new System.Windows.Forms.Label();
            this.lblExtending = new System.Windows.Forms.Label();
            this.btnExtending = new System.Windows.Forms.Button();
            this.btnOutside = new System.Windows.Forms.Button();
            this.lblTolerance = new System.Windows.Forms.Label();
            this.numTolerance = new Torvolio.CyGUI.Controls.NumericEditor();
            this.btnOverlapping = new System.Windows.Forms.Button();
            this.grpPreview2D.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.view2DControl)).BeginInit();
            this.grpAnalytics.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numAngleTolerance)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTolerance)).BeginInit();
            this.SuspendLayout();
            // 
            // grpPreview2D
            // 
            this.grpPreview2D.Controls.Add(this.view2DControl);
            this.grpPreview2D.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.grpPreview2D, "grpPreview2D");
            this.grpPreview2D.Name = "grpPreview2D";
            this.grpPreview2D.TabStop = false;
            // 
            // view2DControl
            // 
            this.view2DControl.AllowZoom = false;
            this.view2DControl.BackColor = System.Drawing.Color.White;
            this.view2DControl.DisablePainting = false;
            resources.ApplyResources(this.view2DControl, "view2DControl");
            this.view2DControl.HideLineWidth = false;
            this.view2DControl.Name = "view2DControl";
            this.view2DControl.Loaded += new System.EventHandler(this.CyWallDlg_Load);
            // 
            // grpAnalytics
            // 
            this.grpAnalytics.Controls.Add(this.chkAllowEps);
            this.grpAnalytics.Controls.Add(this.lblAngeledWalls);
            this.grpAnalytics.Controls.Add(this.label5);
            this.grpAnalytics.Controls.Add(this.numAngleTolerance);
            this.grpAnalytics.Controls.Add(this.label4);
            this.grpAnalytics.Controls.Add(this.btnAngeldWallsColor);
            this.grpAnalytics.Controls.Add(this.btnRepairAngledWalls);
            this.grpAnalytics.Controls.Add(this.label3);
            this.grpAnalytics.Controls.Add(this.label2);
            this.grpAnalytics.Controls.Add(this.label1);
            this.grpAnalytics.Controls.Add(this.btnColorExtending);
            this.grpAnalytics.Controls.Add(this.btnColorOutside);
            this.grpAnalytics.Controls.Add(this.btnColorOverlapping);
            this.grpAnalytics.Controls.Add(this.lblOverlapping);
            this.grpAnalytics.Controls.Add(this.lblOutside);
            this.grpAnalytics.Controls.Add(this.lblExtending);
            this.grpAnalytics.Controls.Add(this.btnExtending);
            this.grpAnalytics.Controls.Add(this.btnOutside);
            this.grpAnalytics.Controls.Add(this.lblTolerance);
            this.grpAnalytics.Controls.Add(this.numTolerance);
            this.grpAnalytics.Controls.Add(this.btnOverlapping);
            resources.ApplyResources(this.grpAnalytics, "grpAnalytics");
            this.grpAnalytics.Name = "grpAnalytics";
            this.grpAnalytics.TabStop = false;
            // 
            // chkAllowEps
            // 
            resources.ApplyResources(this.chkAllowEps, "chkAllowEps");
            this.chkAllowEps.Checked = true;
            this.chkAllowEps.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkAllowEps.Name = "chkAllowEps";
            this.chkAllowEps.UseVisualStyleBackColor = true;
            this.chkAllowEps.CheckedChanged += new System.EventHandler(this.Settings_Changed);
            // 
            // lblAngeledWalls
            // 
            resources.ApplyResources(this.lblAngeledWalls, "lblAngeledWalls");
            this.lblAngeledWalls.Name = "lblAngeledWalls";
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // numAngleTolerance
            // 
            this.numAngleTolerance.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numAngleTolerance, "numAngleTolerance");
            this.numAngleTolerance.Name = "numAngleTolerance";
            this.numAngleTolerance.Value = 0.01745;
            this.numAngleTolerance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Angle;
            this.numAngleTolerance.ValueChanged += new System.EventHandler(this.Settings_Changed);
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // btnAngeldWallsColor
            // 
            this.btnAngeldWallsColor.BackColor = System.Drawing.Color.Blue;
            resources.ApplyResources(this.btnAngeldWallsColor, "btnAngeldWallsColor");
            this.btnAngeldWallsColor.Name = "btnAngeldWallsColor";
            this.btnAngeldWallsColor.UseVisualStyleBackColor = false;
            this.btnAngeldWallsColor.Click += new System.EventHandler(this.btnColorAny_Click);
            // 
            // btnRepairAngledWalls
            // 
            resources.ApplyResources(this.btnRepairAngledWalls, "btnRepairAngledWalls");
            this.btnRepairAngledWalls.Name = "btnRepairAngledWalls";
            this.btnRepairAngledWalls.UseVisualStyleBackColor = true;
            this.btnRepairAngledWalls.Click += new System.EventHandler(this.btnModifyWalls_Click);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // btnColorExtending
            // 
            this.btnColorExtending.BackColor = System.Drawing.Color.Red;
            resources.ApplyResources(this.btnColorExtending, "btnColorExtending");
            this.btnColorExtending.Name = "btnColorExtending";
            this.btnColorExtending.UseVisualStyleBackColor = false;
            this.btnColorExtending.Click += new System.EventHandler(this.btnColorAny_Click);
            // 
            // btnColorOutside
            // 
            this.btnColorOutside.BackColor = System.Drawing.Color.Green;
            resources.ApplyResources(this.btnColorOutside, "btnColorOutside");
            this.btnColorOutside.Name = "btnColorOutside";
            this.btnColorOutside.UseVisualStyleBackColor = false;
            this.btnColorOutside.Click += new System.EventHandler(this.btnColorAny_Click);
            // 
            // btnColorOverlapping
            // 
            this.btnColorOverlapping.BackColor = System.Drawing.Color.Yellow;
            resources.ApplyResources(this.btnColorOverlapping, "btnColorOverlapping");
            this.btnColorOverlapping.Name = "btnColorOverlapping";
            this.btnColorOverlapping.UseVisualStyleBackColor = false;
            this.btnColorOverlapping.Click += new System.EventHandler(this.btnColorAny_Click);
            // 
            // lblOverlapping
            // 
            resources.ApplyResources(this.lblOverlapping, "lblOverlapping");
            this.lblOverlapping.Name = "lblOverlapping";
            // 
            // lblOutside
            // 
            resources.ApplyResources(this.lblOutside, "lblOutside");
            this.lblOutside.Name = "lblOutside";
            // 
            // lblExtending
            // 
            resources.ApplyResources(this.lblExtending, "lblExtending");
            this.lblExtending.Name = "lblExtending";
            // 
            // btnExtending
            // 
            resources.ApplyResources(this.btnExtending, "btnExtending");
            this.btnExtending.Name = "btnExtending";
            this.btnExtending.UseVisualStyleBackColor = true;
            this.btnExtending.Click += new System.EventHandler(this.btnBatchModify_Click);
            // 
            // btnOutside
            // 
            resources.ApplyResources(this.btnOutside, "btnOutside");
            this.btnOutside.Name = "btnOutside";
            this.btnOutside.UseVisualStyleBackColor = true;
            this.btnOutside.Click += new System.EventHandler(this.btnBatchModify_Click);
            // 
            // lblTolerance
            // 
            resources.ApplyResources(this.lblTolerance, "lblTolerance");
            this.lblTolerance.Name = "lblTolerance";
            // 
            // numTolerance
            // 
            this.numTolerance.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numTolerance, "numTolerance");
            this.numTolerance.Name = "numTolerance";
            this.numTolerance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numTolerance.ValueChanging += new System.EventHandler(this.Settings_Changed);
            // 
            // btnOverlapping
            // 
            resources.ApplyResources(this.btnOverlapping, "btnOverlapping");
            this.btnOverlapping.Name = "btnOverlapping";
            this.btnOverlapping.UseVisualStyleBackColor = true;
            this.btnOverlapping.Click += new System.EventHandler(this.btnBatchModify_Click);
            // 
            // WallDiagnosticsDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpAnalytics);
            this.Controls.Add(this.grpPreview2D);
            this.Name = "WallDiagnosticsDialog";
            this.Controls.SetChildIndex(this.grpPreview2D, 0);
            this.Controls.SetChildIndex(this.grpAnalytics, 0);
            this.grpPreview2D.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.view2DControl)).EndInit();
            this.grpAnalytics.ResumeLayout(false);
            this.grpAnalytics.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numAngleTolerance)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTolerance)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
