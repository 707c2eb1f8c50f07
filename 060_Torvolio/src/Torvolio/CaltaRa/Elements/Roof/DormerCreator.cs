/*
 * Sets up and exports the sections of a roof dormer. A subclass's CreateSections fills three
 * template sections (front, left and right) in the protected fields. InitWallInfos,
 * _adjustTemplates and InsertTemplateSections read those templates afterwards, so CreateSections
 * has to run first. Everything else works on the live sections held by the owning
 * DormerBaseProperties: wall edges are cloned from their reference edges, and CopyValuesToCyRoof
 * turns them into CyDormerSection objects added to a CyRoofStyle. Across the class, index 0 means
 * front, 1 means left and 2 means right.
 */
using System;
using System.Windows.Forms;
using System.Xml.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.CyCore;
using Torvolio.CyCatalog;

using Torvolio.CyVisu;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;

using Torvolio.CaltaRa.Elements.Roof;

using Torvolio.CyRoof;

using Torvolio.CyNcStruct;

namespace Torvolio.CaltaRa.Elements.Roof
{
	/// <summary>
	/// Base creator: holds the shared template fields and the section-to-CyRoof export, while each
	/// dormer form overrides CreateSections and, where its geometry differs, the export and
	/// wall-edge methods.
	/// </summary>
	internal class DormerBaseCreator
	{
        /// <summary>
        /// Owning properties object; SecFront, SecLeft, SecRight, RoofSections and
        /// TemplateRoofSections are all read through it.
        /// </summary>
        protected DormerBaseProperties mParent;

        /// <summary>
        /// Template sections stay null until a subclass's CreateSections assigns them; the base
        /// CreateSections leaves them null.
        /// </summary>
        protected RoofSection tempSecFront = null;
        protected RoofSection tempSecLeft = null;
        protected RoofSection tempSecRight = null;

        /// <summary>
        /// Default overhang 200/1000 = 0.2, in the same units as the 0.12 fallback wall thickness
        /// that the log message below calls metres.
        /// </summary>
        protected const double defaultOverhang = 200.0 / 1000.0;
        protected const double defaultHeightSmall = 1.0;
        protected const double defaultHeightLarge = 2.4;

        public DormerBaseCreator(DormerBaseProperties parent)
        {
            mParent = parent;
        }

        /// <summary>
        /// Empty here; overrides build the templates and add roofOffset to the side crease heights.
        /// </summary>
        public virtual void CreateSections(double roofOffset)
        {
        }

        /// <summary>
        /// Dereferences all three templates without null checks, so it may only be called after
        /// CreateSections has assigned them.
        /// </summary>
        public virtual void InitWallInfos()
        {
            tempSecFront.WallInfo = new RoofSectionWallInfo();
            tempSecLeft.WallInfo = new RoofSectionWallInfo();
            tempSecRight.WallInfo = new RoofSectionWallInfo();
        }

        /// <summary>
        /// Returns a copy of the live left section's reference edge, or null if that section
        /// creates no wall. Exceptions are logged and turned into null.
        /// </summary>
        public virtual Line3 CreateWallEdgeLeft(PlanePN backPlane)
        {
            try
            {
                if (SecLeft.WallInfo != null && SecLeft.WallInfo.Create == true)
                {
                    Line3 edge = SecLeft.ReferenceEdge.Clone() as Line3;

                    // trim with backplane
                    if (backPlane != null && edge != null)
                    {
                        Vector3 p = backPlane.Intersection(edge.p1, edge.p2);
                        // p1 moves to the back-plane intersection only when the intersection's
                        // lambda is more than 0.1 short of the edge length. With a length of 3.0,
                        // a lambda of 2.95 leaves the edge untouched, while a lambda of 1.0 trims
                        // the start to p.
                        if (p != null && edge.GetLambdaPerpendicular(p) < edge.Length - 0.1)
                        {
                            edge.p1 = p;
                        }
                    }
                    return edge;
                }

                return null;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// The front edge is returned untrimmed; backPlane is ignored here.
        /// </summary>
        public virtual Line3 CreateWallEdgeFront(PlanePN backPlane)
        {
            try
            {
                if (SecFront.WallInfo != null && SecFront.WallInfo.Create == true)
                {
                    return SecFront.ReferenceEdge.Clone() as Line3;
                }

                return null;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// Mirrors the left edge, but trims the end p2 instead, and only when the intersection's
        /// lambda exceeds 0.1, which keeps a near-zero edge at the start.
        /// </summary>
        public virtual Line3 CreateWallEdgeRight(PlanePN backPlane)
        {
            try
            {
                if (SecRight.WallInfo != null && SecRight.WallInfo.Create == true)
                {
                    Line3 edge = SecRight.ReferenceEdge.Clone() as Line3;

                    // trim with backplane
                    if (backPlane != null && edge != null)
                    {
                        Vector3 p = backPlane.Intersection(edge.p1, edge.p2);
                        if (p != null && edge.GetLambdaPerpendicular(p) > 0.1)
                        {
                            edge.p2 = p;
                        }
                    }

                    return edge;
                }

                return null;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// Exports sections by their position in RoofSections, not by identity: the second and
        /// third become the left/right pair linked through Opposide. Each section also gets its
        /// wall thickness by index, and positions beyond 2 match no case in CopyThicknessOfWalls.
        /// </summary>
        public virtual void CopyValuesToCyRoof(CyRoofSection dormerParentSection, CyRoofStyle destination, int dormerIndex)
        {
            RoofSectionList rsl = mParent.RoofSections;

            int secItem = 0;
            CyDormerSection sec1 = null;
            CyDormerSection sec2 = null;
            foreach (RoofSection sec in rsl)
            {
                CyDormerSection csec = new CyDormerSection(sec.ReferenceEdge, dormerParentSection, dormerIndex);
                RoofSection.CopyValuesTo(sec, csec);

                if (secItem == 1) // left
                    sec1 = csec;

                if (secItem == 2) // right
                    sec2 = csec;

                CopyThicknessOfWalls(sec, csec, secItem);

                destination.AddSection(csec);

                secItem++;
            }

            // The pair is linked only when the list held at least three sections.
            if (sec1 != null && sec2 != null)
            {
                sec1.Opposide = sec2;
                sec2.Opposide = sec1;
            }

        }

        /// <summary>
        /// Refreshes purlin support heights on the templates in the order left, front, right; null
        /// templates are skipped.
        /// </summary>
        public void SetInfPurlinSuppHeight()
        {
            _setInfPurlinSuppHeight(tempSecLeft);
            _setInfPurlinSuppHeight(tempSecFront);
            _setInfPurlinSuppHeight(tempSecRight);
        }

        #region Properties

        /// <summary>
        /// The getter returns the parent's live section. The setter copies values into that
        /// existing object instead of replacing the reference, so callers holding it still see the
        /// change.
        /// </summary>
        public RoofSection SecFront
        {
            get { return mParent.SecFront; }
            set { mParent.SecFront.CopyValuesFrom(value); }
        }

        public RoofSection SecLeft
        {
            get { return mParent.SecLeft; }
            set { mParent.SecLeft.CopyValuesFrom(value); }
        }

        public RoofSection SecRight
        {
            get { return mParent.SecRight; }
            set { mParent.SecRight.CopyValuesFrom(value); }
        }

        #endregion

        /// <summary>
        /// Lifts the whole dormer so that no non-verge crease lies below the parent roof height
        /// plus offset2. That height is taken at the dormer's local y. For a height of 3.0, offset2
        /// 0.1 and creases at 2.8 and 3.0, the shift is 3.1 - 2.8 = 0.3 and every section moves up
        /// by it. The method only ever raises, and returns 0.0 when the parent section is missing
        /// or its height cannot be computed.
        /// </summary>
        internal virtual double _moveDormerZ(double offset2)
        {
            if (mParent == null || mParent.ParentSection == null)
                return 0.0;

            double x = mParent.LocalPosition.y;

            double h;
            if (!mParent.ParentSection.ComputeHeightInDistance(x, out h))
            {
                return 0.0;
            }
            h += offset2;

            // iterate over all creases of dormer
            // and adjust z, if it is below our new roof.
            double maxZoffset = 0.0;
            foreach (RoofSection sec in mParent.RoofSections)
            {
                foreach (RoofCrease crease in sec.RoofCreases)
                {
                    if (!crease.IsVerge && crease.Height < h)
                    {
                        double ofs = h - crease.Height;
                        if (ofs > maxZoffset)
                            maxZoffset = ofs;
                    }
                }
            }

            // Shifts at or below 1e-5 are not applied, but the value is still returned.
            if (Torvolio.CyMath.Util.Abs(maxZoffset) > 1e-5)
            {

                foreach (RoofSection sec in mParent.RoofSections)
                {
                    sec.MoveZ(maxZoffset);
                }
            }

            return maxZoffset;
        }

        /// <summary>
        /// Adds offset to the first crease of each existing template. Purlin support heights are
        /// then refreshed so that they follow the changed crease heights.
        /// </summary>
        internal virtual void _adjustTemplates(double offset)
        {
            if (tempSecFront != null)
            {
                tempSecFront.RoofCreases[0].Height += offset;
            }

            if (tempSecLeft != null)
            {
                tempSecLeft.RoofCreases[0].Height += offset;
            }

            if (tempSecRight != null)
            {
                tempSecRight.RoofCreases[0].Height += offset;
            }

            SetInfPurlinSuppHeight();
        }

        /// <summary>
        /// Replaces the parent's template list with front, left, right in that order, the same
        /// index order the export uses. Null templates are added as they are if CreateSections has
        /// not run.
        /// </summary>
        public void InsertTemplateSections()
        {
            RoofSectionList templateSectionList = mParent.TemplateRoofSections;
            templateSectionList.Clear();
            templateSectionList.Add(tempSecFront);
            templateSectionList.Add(tempSecLeft);
            templateSectionList.Add(tempSecRight);
        }

        /// <summary>
        /// Sets the wall thickness only when the section has WallInfo and the owner's Parent is a
        /// BaseDormer attached to a document. secItem picks that dormer's front, left or right
        /// layout properties, and failures are logged without rethrowing.
        /// </summary>
        protected void CopyThicknessOfWalls(RoofSection dormerSec, CyDormerSection cyDormerSec, int secItem)
        {
            if (dormerSec.WallInfo != null)
            {
                BaseDormer pDormer = mParent.Parent as BaseDormer;

                if (pDormer != null)
                {
                    try
                    {
                        if (pDormer.Document != null) // just for scripting
                        {
                            switch (secItem)
                            {
                                case 0: // front
                                    CyDormerTabSetSec(pDormer.FrontWallLayoutProps, cyDormerSec);
                                    break;
                                case 1: // left
                                    CyDormerTabSetSec(pDormer.LeftWallLayoutProps, cyDormerSec);
                                    break;
                                case 2: // right
                                    CyDormerTabSetSec(pDormer.RightWallLayoutProps, cyDormerSec);
                                    break;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        Logging.Log(null, ex);
                    }
                }
            }
        }

        /// <summary>
        /// Missing layout properties fall back to a thickness of 0.12 and log an error.
        /// </summary>
        private void CyDormerTabSetSec(BaseLayoutProperties lpp, CyDormerSection cyDormerSec)
        {
            if (lpp == null)
            {
                cyDormerSec.WallThickness = 120.0 / 1000.0;
                Logging.Log(this, "the dormer-wall lost his properties, thickness will be set to 0.12m", LoggingType.Error);
                return;
            }
            cyDormerSec.WallThickness = lpp.Thickness;
        }

        /// <summary>
        /// SetParents runs before GetSupportheight, and the support height is written only when the
        /// section has jamb-purlin properties.
        /// </summary>
        private static void _setInfPurlinSuppHeight(RoofSection sec)
        {
            if (sec == null)
                return;

            sec.SetParents();

            if (sec.JampPurlProps != null)
            {
                sec.JampPurlProps.SupportHeight_h = sec.JampPurlProps.GetSupportheight();
            }
        }

	}

	/// <summary>
	/// Arc dormer: the sides are WingArc creases, and the constructor sets the parent's
	/// MaxRungPrick to 0.005.
	/// </summary>
	internal class DormerBaseCreatorARC : DormerBaseCreator
	{
        public DormerBaseCreatorARC(DormerBaseProperties parent) : base(parent) { mParent.MaxRungPrick = 5.0 / 1000.0; }

        /// <summary>
        /// The front runs along x from 0 to Width. Both sides are unit-length edges: the left runs
        /// from y = 1 down to the origin and the right from (Width, 0) up to y = 1. Both side
        /// creases are WingArc at 30° with a height of 2.4 + roofOffset.
        /// </summary>
        public override void CreateSections(double roofOffset)
        {
            tempSecFront = new RoofSection(new Line3(0, 0, 0, mParent.Width, 0, 0));
            tempSecFront.Type = RoofSectionType.GableEnd;
            tempSecFront.RoofCreases[0].Overhang = defaultOverhang;

            tempSecLeft = new RoofSection(new Line3(0, 1, 0, 0, 0, 0));
            tempSecLeft.Type = RoofSectionType.Hipped;
            tempSecLeft.RoofCreases[0].Typ = eCreaseTyp.WingArc;
            tempSecLeft.RoofCreases[0].Pitch = Util.DegreesToRadians(30);
            tempSecLeft.RoofCreases[0].Overhang = defaultOverhang;
            tempSecLeft.RoofCreases[0].Height = defaultHeightLarge + roofOffset;

            tempSecRight = new RoofSection(new Line3(mParent.Width, 0, 0, mParent.Width, 1, 0));
            tempSecRight.Type = RoofSectionType.Hipped;
            tempSecRight.RoofCreases[0].Typ = eCreaseTyp.WingArc;
            tempSecRight.RoofCreases[0].Pitch = Util.DegreesToRadians(30);
            tempSecRight.RoofCreases[0].Overhang = defaultOverhang;
            tempSecRight.RoofCreases[0].Height = defaultHeightLarge + roofOffset;

            SetInfPurlinSuppHeight();
        }

        /// <summary>
        /// Builds its own three sections from the front edge rather than from RoofSections. If the
        /// front edge is shorter than 0.0001, the method returns before adding anything to
        /// destination.
        /// </summary>
        public override void CopyValuesToCyRoof(CyRoofSection dormerParentSection, CyRoofStyle destination, int dormerIndex)
        {
            CyDormerSection csFront = new CyDormerSection(mParent.SecFront.ReferenceEdge, dormerParentSection, dormerIndex);
            RoofSection.CopyValuesTo(mParent.SecFront, csFront);

            Line3 secFrontLine = mParent.SecFront.ReferenceEdge;
            if (secFrontLine.Length < 0.0001)
                return;

            // dirRadius is the front direction rotated 90° counter-clockwise in plan, so a front
            // direction of (1,0) gives (0,1). The side edges then start and end one unit behind
            // the front endpoints, matching the template orientation.
            Vector3 dir = Torvolio.CyMath.Vector3.Normalize(secFrontLine.p2 - secFrontLine.p1);
            Vector2 dirRadius = new Torvolio.CyMath.Vector2(-dir.y, dir.x);

            RoofCrease crSecFront = mParent.SecFront.RoofCreases[0];
            RoofCrease crSecLeft = mParent.SecLeft.RoofCreases[0];
            RoofCrease crSecRight = mParent.SecRight.RoofCreases[0];

            double dist1 = dormerParentSection.BaseLine.GetDistanceTo(new Vector2(secFrontLine.p1));

            CyDormerSection csLeft = new CyDormerSection(new Line3(secFrontLine.p1 + new Vector3(dirRadius), new Vector3(secFrontLine.p1)), dormerParentSection, dormerIndex);
            RoofSection.CopyValuesTo(mParent.SecLeft, csLeft);

            CyDormerCreaseArc arcCreaseLeft = csLeft.GetCrease(0) as CyDormerCreaseArc;
            if (arcCreaseLeft != null)
            {
                arcCreaseLeft.mEavesLevel = (double)crSecLeft.Height;
                // Each arc wing spans half the dormer width, so a width of 1.6 gives 0.8 per side.
                // The eaves level comes from that side's own crease height.
                arcCreaseLeft.Width = 0.5 * mParent.Width;
                arcCreaseLeft.Overhang = (double)crSecLeft.Overhang;
                arcCreaseLeft.mPrick = mParent.Prick;
                arcCreaseLeft.mMaxRungPrick = mParent.MaxRungPrick;
            }

            CyDormerSection csRight = new CyDormerSection(new Line3(new Vector3(secFrontLine.p2), secFrontLine.p2 + new Vector3(dirRadius)), dormerParentSection, dormerIndex);
            RoofSection.CopyValuesTo(mParent.SecRight, csRight);

            CyDormerCreaseArc arcCreaseRight = csRight.GetCrease(0) as CyDormerCreaseArc;
            if (arcCreaseRight != null)
            {
                arcCreaseRight.mEavesLevel = (double)crSecRight.Height;
                arcCreaseRight.Width = 0.5 * mParent.Width;
                arcCreaseRight.Overhang = (double)crSecRight.Overhang;
                arcCreaseRight.mPrick = mParent.Prick;
                arcCreaseRight.mMaxRungPrick = mParent.MaxRungPrick;
            }

            // Thickness indices and add order both follow front, left, right.
            CopyThicknessOfWalls(mParent.SecFront, csFront, 0);
            CopyThicknessOfWalls(mParent.SecLeft, csLeft, 1);
            CopyThicknessOfWalls(mParent.SecRight, csRight, 2);

            destination.AddSection(csFront);
            destination.AddSection(csLeft);
            destination.AddSection(csRight);
        }
	}

	/// <summary>
	/// Eyebrow dormer: a shed front with eyebrow wings, and the constructor sets MaxRungPrick to
	/// 0.001.
	/// </summary>
	internal class DormerBaseCreatorEYEBROW : DormerBaseCreator
	{
        public DormerBaseCreatorEYEBROW(DormerBaseProperties parent) : base(parent) { mParent.MaxRungPrick = 1.0 / 1000.0; }

        /// <summary>
        /// The front crease is a 15° shed with no collar beam and no purlins. The wings are 45°
        /// WingEyebrow creases with no overhang, a height of 1.0 + roofOffset and a FixWidth of
        /// 2.0.
        /// </summary>
        public override void CreateSections(double roofOffset)
        {
            tempSecFront = new RoofSection(new Line3(0, 0, 0, mParent.Width, 0, 0));
            tempSecFront.Type = RoofSectionType.Hipped;
            tempSecFront.RoofCreases[0].Typ = eCreaseTyp.Shed;
            tempSecFront.RoofCreases[0].Pitch = Util.DegreesToRadians(15);
            tempSecFront.RoofCreases[0].Overhang = defaultOverhang;
            tempSecFront.RoofCreases[0].Height = defaultHeightLarge + roofOffset;
            tempSecFront.RoofCreases[0].SetComponentUsed(RoofComponentType.CollarBeam, false);
            tempSecFront.RoofCreases[0].Purlins.Clear();

            tempSecLeft = new RoofSection(new Line3(0, 1, 0, 0, 0, 0));
            tempSecLeft.Type = RoofSectionType.Hipped;
            tempSecLeft.RoofCreases[0].Typ = eCreaseTyp.WingEyebrow;
            tempSecLeft.RoofCreases[0].Pitch = Util.DegreesToRadians(45);
            tempSecLeft.RoofCreases[0].Overhang = 0;
            tempSecLeft.RoofCreases[0].Height = 1.0 + roofOffset;
            tempSecLeft.RoofCreases[0].FixWidth = 2.0;

            tempSecRight = new RoofSection(new Line3(mParent.Width, 0, 0, mParent.Width, 1, 0));
            tempSecRight.Type = RoofSectionType.Hipped;
            tempSecRight.RoofCreases[0].Typ = eCreaseTyp.WingEyebrow;
            tempSecRight.RoofCreases[0].Pitch = Util.DegreesToRadians(45);
            tempSecRight.RoofCreases[0].Overhang = 0;
            tempSecRight.RoofCreases[0].Height = 1.0 + roofOffset;
            tempSecRight.RoofCreases[0].FixWidth = 2.0;

            SetInfPurlinSuppHeight();
        }

        public override void CopyValuesToCyRoof(CyRoofSection dormerParentSection, CyRoofStyle destination, int dormerIndex)
        {
            CyDormerSection csFront = new CyDormerSection(mParent.SecFront.ReferenceEdge, dormerParentSection, dormerIndex);
            RoofSection.CopyValuesTo(mParent.SecFront, csFront);

            Line3 secFrontLine = mParent.SecFront.ReferenceEdge;
            if (secFrontLine.Length < 0.0001)
                return;

            Vector3 dir = Vector3.Normalize(secFrontLine.p2 - secFrontLine.p1);
            Vector2 dirRadius = new Torvolio.CyMath.Vector2(-dir.y, dir.x);

            RoofCrease crSecFront = mParent.SecFront.RoofCreases[0];
            RoofCrease crSecLeft = mParent.SecLeft.RoofCreases[0];
            RoofCrease crSecRight = mParent.SecRight.RoofCreases[0];

            // dist1 is the distance of the front edge's start from the parent section's base line.
            // It is added below to the rafter's x values to place the rafter in the parent's
            // frame.
            double dist1 = dormerParentSection.BaseLine.GetDistanceTo(new Vector2(secFrontLine.p1));

            // here we calc roof local width to angled side wall
            double localDir = 0.0;
            Line2 frontRafter = csFront.GetCrease(0).GetRafterLine();
            frontRafter.p1.x += dist1;
            frontRafter.p2.x += dist1;
            // usedWidth stays at 1.0 when the rafter does not meet the parent section.
            double usedWidth = 1.0;

            Vector2 p = new Vector2();
            // On success p receives the intersection, and usedWidth becomes the rafter run from
            // the dormer front to the parent roof.
            if (dormerParentSection.GetIntersectionPoint(frontRafter, p) != null)
            {
                usedWidth = p.x - dist1;

                // A narrower top width angles the wings inward. For a Width of 2.0, a WidthTop of
                // 1.2 and a usedWidth of 1.6, localDir = Atan2(0.4, 1.6).
                if (mParent.WithWidthTop && mParent.WidthTop < mParent.Width)
                {
                    localDir = Util.Atan2(0.5 * (mParent.Width - mParent.WidthTop), usedWidth);
                }
            }

            CyRoofCreaseBase fCrease = csFront.GetCrease(0);
            fCrease.Width = usedWidth;

            CyDormerSection csLeft = new CyDormerSection(new Line3(secFrontLine.p1 + new Vector3(dirRadius), new Vector3(secFrontLine.p1)), dormerParentSection, dormerIndex);
            RoofSection.CopyValuesTo(mParent.SecLeft, csLeft);

            CyDormerCreaseEyebrow eyebrowCreaseLeft = csLeft.GetCrease(0) as CyDormerCreaseEyebrow;
            if (eyebrowCreaseLeft != null)
            {
                // Both wings take their eaves level, pitch and overhang from the front crease, not
                // from their own sections. Form type 3 marks the left wing and 2 the right, and
                // CappedWing decides whether the wings are supported.
                eyebrowCreaseLeft.mEavesLevel = (double)fCrease.EavesHeight;
                eyebrowCreaseLeft.mLocalDirection = localDir;
                eyebrowCreaseLeft.mFormTyp = 3;
                eyebrowCreaseLeft.mMaxRungPrick = mParent.MaxRungPrick;

                eyebrowCreaseLeft.Pitch = fCrease.Pitch;
                eyebrowCreaseLeft.Overhang = fCrease.Overhang;
                eyebrowCreaseLeft.WingSupported = mParent.CappedWing;
            }

            CyDormerSection csRight = new CyDormerSection(new Line3(new Vector3(secFrontLine.p2), secFrontLine.p2 + new Vector3(dirRadius)), dormerParentSection, dormerIndex);
            RoofSection.CopyValuesTo(mParent.SecRight, csRight);

            CyDormerCreaseEyebrow eyebrowCreaseRight = csRight.GetCrease(0) as CyDormerCreaseEyebrow;
            if (eyebrowCreaseRight != null)
            {
                eyebrowCreaseRight.mEavesLevel = (double)fCrease.EavesHeight;
                eyebrowCreaseRight.mLocalDirection = localDir;
                eyebrowCreaseRight.mFormTyp = 2;
                eyebrowCreaseRight.mMaxRungPrick = mParent.MaxRungPrick;

                eyebrowCreaseRight.Pitch = fCrease.Pitch;
                eyebrowCreaseRight.Overhang = fCrease.Overhang;
                eyebrowCreaseRight.WingSupported = mParent.CappedWing;
            }

            CopyThicknessOfWalls(mParent.SecFront, csFront, 0);
            CopyThicknessOfWalls(mParent.SecLeft, csLeft, 1);
            CopyThicknessOfWalls(mParent.SecRight, csRight, 2);

            destination.AddSection(csFront);
            destination.AddSection(csLeft);
            destination.AddSection(csRight);
        }

        /// <summary>
        /// Without a capped wing, the side walls get no edge.
        /// </summary>
        public override Line3 CreateWallEdgeLeft(PlanePN backPlane)
        {
            if (mParent.CappedWing == false)
                return null;

            return base.CreateWallEdgeLeft(backPlane);
        }

        public override Line3 CreateWallEdgeRight(PlanePN backPlane)
        {
            if (mParent.CappedWing == false)
                return null;

            return base.CreateWallEdgeRight(backPlane);
        }

        /// <summary>
        /// The front wall extends past both ends by the wings' FixWidth along the edge direction.
        /// An edge from (0,0) to (2,0) with FixWidth 2.0 on each side becomes (-2,0) to (4,0).
        /// WallInfo is not checked and backPlane is unused.
        /// </summary>
        public override Line3 CreateWallEdgeFront(PlanePN backPlane)
        {
            try
            {
                Line3 edge = mParent.SecFront.ReferenceEdge.Clone() as Line3;

                if (edge == null)
                    return null;

                Vector3 dir = Vector3.Normalize(edge.p2 - edge.p1);

                double width1 = mParent.SecLeft.RoofCreases[0].FixWidth;
                double width2 = mParent.SecRight.RoofCreases[0].FixWidth;

                edge.p1 -= dir * width1;
                edge.p2 += dir * width2;

                return edge;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }
	}

    /// <summary>
    /// Flat dormer: its templates match the arc form's shape but set no crease type on the sides.
    /// It keeps the base class's MaxRungPrick handling and export.
    /// </summary>
    internal class DormerBaseCreatorFLAT : DormerBaseCreator
    {
        public DormerBaseCreatorFLAT(DormerBaseProperties parent)
            : base(parent)
        {
		}

        public override void CreateSections(double roofOffset)
        {
            tempSecFront = new RoofSection(new Line3(0, 0, 0, mParent.Width, 0, 0));
            tempSecFront.Type = RoofSectionType.GableEnd;
            tempSecFront.RoofCreases[0].Overhang = defaultOverhang;

            tempSecLeft = new RoofSection(new Line3(0, 1, 0, 0, 0, 0));
            tempSecLeft.Type = RoofSectionType.Hipped;
            tempSecLeft.RoofCreases[0].Pitch = Util.DegreesToRadians(30);
            tempSecLeft.RoofCreases[0].Overhang = defaultOverhang;
            tempSecLeft.RoofCreases[0].Height = defaultHeightLarge + roofOffset;

            tempSecRight = new RoofSection(new Line3(mParent.Width, 0, 0, mParent.Width, 1, 0));
            tempSecRight.Type = RoofSectionType.Hipped;
            tempSecRight.RoofCreases[0].Pitch = Util.DegreesToRadians(30);
            tempSecRight.RoofCreases[0].Overhang = defaultOverhang;
            tempSecRight.RoofCreases[0].Height = defaultHeightLarge + roofOffset;
            
			SetInfPurlinSuppHeight();
        }
    }
}
