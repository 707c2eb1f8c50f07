/*
 * Builds the plan outline and the hand or foot rail solids of a stair landing that sits on one
 * element of the stair's walking line. Each method first turns a start and an end distance along
 * the walking line into cross lines by calling GetCommonBorderPoints. It then cuts those lines
 * with the border curves to get distances along the borders. Those distances feed the step outline
 * builder, are handed back to the caller, or bound the rail path. The start is the parent
 * element's StartX minus mOffsetStart, and the end is mEndX plus mOffsetEnd, so the offsets widen
 * the landing past the element at both ends.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
    public class LandingElement
    {
        /// <summary>
        /// Walking-line element the landing belongs to; its StartX is read on every call, so
        /// changing it moves the landing start.
        /// </summary>
        public CurveBaseEle mParent;
        public StaircaseBase mParentStair;
        /// <summary>
        /// Distances added beyond the element at the start and at the end; positive values make the
        /// landing longer.
        /// </summary>
        public double mOffsetStart;
        public double mOffsetEnd;
        /// <summary>
        /// Height given to every rail path point before the rail's own height shift is added.
        /// </summary>
        public double mLevelZ;
        /// <summary>
        /// Taken once from the parent in the constructor, so later changes to the parent's EndX are
        /// not seen here.
        /// </summary>
        public double mEndX;

        public LandingElement(CurveBaseEle parentEle, StaircaseBase parentStair)
        {
            mParent = parentEle;
            mParentStair = parentStair;
            mEndX = parentEle.EndX;
        }

        /// <summary>
        /// Builds a square-sided strip at the landing start, anchored on the walking-line cross
        /// line; returns null when no cross line is found or it misses the left border.
        /// </summary>
        public Poly2 CreateDiffPoly2(StaircaseBase stair)
        {
            int indexStart = -1;
            double start = mParent.StartX - mOffsetStart;
            Line2 tmp = new Line2();
            // A negative index after the call marks that no cross line exists at this distance.
            stair.CurveWalkingLine.GetCommonBorderPoints(start, 0.0, 0.05, ref tmp.p1, ref tmp.p2, ref indexStart);
            if (indexStart < 0) return null;

            Vector2 cutPt = new Vector2();
            double absPos = 0.0;
            if (stair.CurveBorderLeft.Cut(tmp.p1, tmp.p2, ref absPos, ref cutPt, 0.00000001) < 0) return null;

            // Twice the offset from the left border to the cross line's first point sets both the
            // strip's half-length and its height. For example, p1 (0,0) and a cut at (-1,0) give
            // vdiff (2,0), corners (-2,0), (2,0), (2,2) and (-2,2).
            Vector2 vdiff = (tmp.p1 - cutPt) * 2.0;
            Vector2 p0 = tmp.p1 - vdiff;
            Vector2 p1 = tmp.p1 + vdiff;
            // vdiff turned by 90 degrees counterclockwise, so the strip grows to the left of p0 to
            // p1.
            Vector2 nv = new Vector2(-vdiff.y, vdiff.x);
            Poly2 diff = new Poly2();
            diff.Points.Add(p0);
            diff.Points.Add(p1);
            diff.Points.Add(p1 + nv);
            diff.Points.Add(p0 + nv);
            return diff;
        }

        /// <summary>
        /// Returns the landing outline between its start and end cross lines, or null if a line is
        /// missing, a border cut fails, or anything throws.
        /// </summary>
        public Poly2 GetPoly2(StaircaseBase stair)
        {
            try
            {
                int idxStart = -1;
                int idxEnd = -1;
                double start = mParent.StartX - mOffsetStart;
                double end = mEndX + mOffsetEnd;
                Line2 parentStair = new Line2();
                Line2 parentEle = new Line2();
                stair.CurveWalkingLine.GetCommonBorderPoints(start, 0.0, 0.05, ref parentStair.p1, ref parentStair.p2, ref idxStart);
                stair.CurveWalkingLine.GetCommonBorderPoints(end, 0.0, 0.05, ref parentEle.p1, ref parentEle.p2, ref idxEnd);
                // Both cross lines must exist before any border is cut.
                if (idxStart < 0 || idxEnd < 0) return null;
                Vector2 pNull = new Vector2();
                double absPos1 = 0.0;
                double absPos2 = 0.0;
                double absPos3 = 0.0;
                double absPos4 = 0.0;
                // Only the distances along the borders are kept; the cut points go to pNull and
                // are overwritten.
                if (stair.CurveBorderLeft.Cut(parentStair.p1, parentStair.p2, ref absPos1, ref pNull, 0.00000001) < 0) return null;
                if (stair.CurveBorderLeft.Cut(parentEle.p1, parentEle.p2, ref absPos2, ref pNull, 0.00000001) < 0) return null;
                if (stair.CurveBorderRight.Cut(parentStair.p1, parentStair.p2, ref absPos3, ref pNull, 0.00000001) < 0) return null;
                if (stair.CurveBorderRight.Cut(parentEle.p1, parentEle.p2, ref absPos4, ref pNull, 0.00000001) < 0) return null;
                // The left border distances (absPos1, absPos2) and the right ones (absPos3,
                // absPos4) bound the outline on each side.
                return StairStepBase.GetPoly2(0.0, absPos1, absPos2, stair.CurveBorderLeft,
                    absPos3, absPos4, stair.CurveBorderRight);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        //----------------
        internal bool GetAbsBorderValues(StairCurve bBorder, StairCurve kBorder, out double idxTreadStart, out double idxTreadEnd, out double idxStepStart, out double idxStepEnd)
        {
            // Outputs are zeroed first so they hold defined values on every false return,
            // including after an exception.
            idxTreadStart = idxTreadEnd = idxStepStart = idxStepEnd = 0.0;
            try
            {
                int idxStartLine = -1;
                int idxEndLine = -1;
                double start = mParent.StartX - mOffsetStart;
                double end = mEndX + mOffsetEnd;
                Line2 lineBorderLeftStart = new Line2();
                Line2 lineBorderLeftEnd = new Line2();
                // Uses the landing's own staircase, unlike the two Poly2 methods, which take the
                // staircase as a parameter.
                mParentStair.CurveWalkingLine.GetCommonBorderPoints(start, 0.0, 0.05,
                    ref lineBorderLeftStart.p1, ref lineBorderLeftStart.p2, ref idxStartLine);
                mParentStair.CurveWalkingLine.GetCommonBorderPoints(end, 0.0, 0.05,
                    ref lineBorderLeftEnd.p1, ref lineBorderLeftEnd.p2, ref idxEndLine);
                if (idxStartLine < 0 || idxEndLine < 0) return false;
                Vector2 pNull = new Vector2();
                // The first border gives the tread values and the second gives the step values,
                // each cut at the start and the end line.
                if (bBorder.Cut(lineBorderLeftStart.p1, lineBorderLeftStart.p2, ref idxTreadStart, ref pNull, 0.00000001) < 0) return false;
                if (bBorder.Cut(lineBorderLeftEnd.p1, lineBorderLeftEnd.p2, ref idxTreadEnd, ref pNull, 0.00000001) < 0) return false;
                if (kBorder.Cut(lineBorderLeftStart.p1, lineBorderLeftStart.p2, ref idxStepStart, ref pNull, 0.00000001) < 0) return false;
                if (kBorder.Cut(lineBorderLeftEnd.p1, lineBorderLeftEnd.p2, ref idxStepEnd, ref pNull, 0.00000001) < 0) return false;
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        //-------------------------------------
        //---------------------------------------
        //---------------------------
        internal Torvolio.CySolid.Collections.SolidCollList CreateHandOrFoodrailSolid(double xStart, double xEnd, StairCurve bBorder,
            HandrailProperties prop, bool isHandrail)
        {
            try
            {
                BaseStairProperties stairProp = mParentStair.mProps;
                Torvolio.CyMath.Collections.Vector2List points2DList = new Torvolio.CyMath.Collections.Vector2List();
                Torvolio.CyMath.Vector2 actPt = null;
                // Samples the border from xStart to xEnd until NextPosition reports no further
                // point.
                for (int ii = 0; bBorder.NextPosition(ii, xStart, xEnd, ref actPt); ii++)
                {
                    points2DList.Add(actPt);
                }
                Torvolio.CyMath.Collections.Vector3List points3DList = new Torvolio.CyMath.Collections.Vector3List();
                foreach (Vector2 pt in points2DList)
                {
                    // All samples share one height, so the rail path is level.
                    points3DList.Add(new Vector3(pt.x, pt.y, mLevelZ));
                }
                //Create Railing
                Torvolio.CySolid.Collections.SolidCollList solidList = new Torvolio.CySolid.Collections.SolidCollList();
                Torvolio.CyNcStruct.NcTree stringerTree = new NcTree();
                Vector2 crossDims = null;
                eRailform crossForm = eRailform.None;
                double zShift = 0d;
                if (isHandrail)
                {
                    crossDims = new Vector2(prop.HandrailWidth, prop.HandrailThickness);
                    crossForm = prop.Handrailform;
                    // The handrail's centre is placed half its thickness below the configured
                    // height, while the foot rail's centre sits half its thickness above its
                    // height.
                    zShift = prop.HandrailHeight - prop.HandrailThickness * 0.5;
                }
                else
                {
                    crossDims = new Vector2(prop.FoodrailWidth, prop.FoodrailThickness);
                    crossForm = prop.Foodrailform;
                    zShift = prop.FoodrailHeight + prop.FoodrailThickness * 0.5;
                }
                Poly2 crossSection = StaircaseBase.CreatePolyCross(crossForm, crossDims);
                // An empty sample list throws here, and the catch below turns that into the rail
                // error.
                Vector3 start = points3DList[0];
                Vector3 end = points3DList[points3DList.Count - 1];
                // Axis built from the plan direction of the first to the last path point.
                RayXYZ dummyBaseAxis = new RayXYZ(start.x, start.y, end.x - start.x, end.y - start.y);
                stringerTree.Root.CreateBeamNode(true, "ARC2", dummyBaseAxis, points3DList, crossSection, stairProp._idIronPlus);
                SolidObjCollection solids = stringerTree.CreateSolids((NcNode)null);
                if (solids != null)
                {
                    foreach (SolidObj actSolid in solids)
                    {
                        Torvolio.CySolid.Solid tmpSolid = actSolid.mCySolid;
                        // Each solid is lifted by the rail's height shift after creation, because
                        // the path itself lies at mLevelZ.
                        tmpSolid.Translate(0.0, 0.0, zShift);
                        solidList.Add(tmpSolid);
                    }
                }
                return solidList;
            }
            catch
            {
                // Any failure, including one from an empty path, is replaced by a single localized
                // error and the inner exception is dropped.
                throw new BaseArgumentException(ResourceHelper.GetString("ErrCantCreateHandOrFoodrail"));
            }
        }
    }
}
