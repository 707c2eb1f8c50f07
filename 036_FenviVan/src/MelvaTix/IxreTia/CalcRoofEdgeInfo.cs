/*
 * Assigns each edge of the roof surfaces in one or more roof layers a neighbour and a numeric
 * type, written into the edge's Info object. Calc runs three passes. First it wraps each surface
 * and edge in working CRHelpSurface and CREdgeInfo objects and clears the old Info values. Next it
 * pairs edges shared by two non-verge surfaces and types them, falling back to a test for lying
 * inside another surface and then to an outline classification for unpaired edges. Last it
 * corrects types 1 and 2 by the direction of the surface's section base line.
 * CalcInnerRoofEdgeType chooses each type from the edge slope and the neighbour found, using the
 * geometry predicates below.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyMath.Geo3D;
using FenviVan.MelvaTix.IxreTia;
using Torvolio.CyMath.Geo2D;

namespace FenviVan.MelvaTix.IxreTia
{
    public class CalcRoofEdgeInfo
    {
        /// <summary>
        /// Sentinel returned by the angle helpers when no angle can be measured; the caller treats
        /// any result of 499 or more as this value, so it must stay above any real result, which is
        /// at most 360 degrees.
        /// </summary>
        const double cFLAT_IMMEDIATE_ANGLE = 500.0;

        /// <summary>
        /// Layers whose roof polygons Calc processes, in list order.
        /// </summary>
        List<CyRoofStyle> layers;
        /// <summary>
        /// Used as the plane distance limit in CheckRoofOuterEdge; Calc resets it to 1.0e-3 on
        /// every run.
        /// </summary>
        double errorRate = 1.0e-3; // tolerance
        /// <summary>
        /// Passed to RayXYZ.LineAboutLine and used as the overlap margin in CheckNeighbourEdge;
        /// also reset by Calc.
        /// </summary>
        double JointRate = 1.0e-3; // 隣接判断の誤差の割合
        /// <summary>
        /// Limit on rise over plan run (z divided by XY length) below which CalcInnerRoofEdgeType
        /// treats an edge as flat; 0.005 is a rise of 5 per 1000 of run.
        /// </summary>
        double flatEdgeAngle = 0.005; // Flat Edgeと判定する傾き

        /// <summary>
        /// Wraps the single layer in a new one-item list.
        /// </summary>
        public CalcRoofEdgeInfo(CyRoofStyle layer)
        {
            layers = new List<CyRoofStyle>();
            layers.Add(layer);
        }

        /// <summary>
        /// Keeps the caller's list itself, so layers added or removed before Calc runs are seen by
        /// it.
        /// </summary>
        public CalcRoofEdgeInfo(List<CyRoofStyle> roofLayerList)
        {
            layers = roofLayerList;
        }

        /// <summary>
        /// Returns true when all three passes finish; an exception is logged with its stack trace
        /// and gives false, leaving the Info values of edges already reached changed.
        /// </summary>
        public bool Calc()
        {
            try
            {
                errorRate = 1.0e-3;
                JointRate = 1.0e-3;
                // Up vector that each surface's crease matrix turns into the surface normal; the
                // result is not normalized.
                Vector3 baseNormal = new Vector3(0, 0, 1);
                List<CRHelpSurface> surfaceHelpList = new List<CRHelpSurface>();

                // まず、各レイヤの情報収集
                foreach (CyRoofStyle layer in layers)
                {
                    // 各Surfaceについて稜線情報を算出する
                    foreach (Poly3 polygon3 in layer.GetRoofPolygons())
                    {
                        // The cast requires every roof polygon of a layer to be a CyRoofSurface;
                        // any other type throws and ends Calc with false.
                        CyRoofSurface surface = (CyRoofSurface)polygon3;

                        // 平面の法線
                        Vector3 normal = surface.Crease.ComputeMatrix().MultNormalNotNormalize(baseNormal);

                        // 作業用のクラス
                        CRHelpSurface help = new CRHelpSurface(surface.Crease.IsVerge, surface, normal);

                        // 各辺
                        foreach (RayXYZ ray in surface.GetEdges(true).Rays)
                        {
                            // CyRoofEdgeのインスタンスを格納する
                            CyRoofEdge roofEdge = ray.Tag as CyRoofEdge;

                            // 外形線のチェックをしやすくするためリセットします
                            roofEdge.Info.NeighbourEdge = null;
                            roofEdge.Info.NeighbourSurface = null;
                            // TypeID 0 means no type yet; the later passes test for 0 to find
                            // edges still to classify.
                            roofEdge.Info.IsActive = false;
                            roofEdge.Info.TypeID = 0;

                            // Each CREdgeInfo keeps the edge, its Info, the ray giving direction
                            // and length, and the owning helper, which later code reads for the
                            // surface normal.
                            help.edges.Add(new CREdgeInfo(roofEdge, roofEdge.Info, ray, help));
                        }

                        // 作業用のクラスを格納する
                        surfaceHelpList.Add(help);
                    }
                }

                // 次に詳細を確定させる
                foreach (CRHelpSurface help1 in surfaceHelpList)
                {
                    // 垂木取り合い線はチェック対象外
                    if (!help1.isVerge)
                    {
                        // An edge already typed as the second partner of an earlier pair is
                        // skipped, so a shared edge is typed once from one side and the type
                        // copied to the other.
                        foreach (CREdgeInfo info1 in help1.edges)
                        {
                            if (!info1.isTested)
                            {
                                // 隣接CyRoofEdgeインスタンスが見つかったかどうか
                                bool isFind = false;

                                // 作業用の屋根ごとに確認ループ
                                foreach (CRHelpSurface help2 in surfaceHelpList)
                                {
                                    // 垂木取り合い線はチェック対象外
                                    // 自インスタンスチェック
                                    if (!help1.Equals(help2) && !help2.isVerge)
                                    {
                                        // The search does not stop after a match, so each
                                        // overlapping candidate is paired with info1, and info1
                                        // keeps the neighbour written by the last match.
                                        foreach (CREdgeInfo info2 in help2.edges)
                                        {
                                            if (!info2.isTested)
                                            {
                                                // 隣接している場所に対してのチェック
                                                if (CheckNeighbourEdge(info1, info2))
                                                {
                                                    isFind = true;

                                                    // 隣接線がわかったのでInfoを書き込む
                                                    info1.info.NeighbourEdge = info2.edge;
                                                    info1.info.NeighbourSurface = info2.info.ParentSurface;
                                                    info1.isTested = true;

                                                    info2.info.NeighbourEdge = info1.edge;
                                                    info2.info.NeighbourSurface = info1.info.ParentSurface;

                                                    // 外形傾斜判定で必要
                                                    CalcInnerRoofEdgeType(info1, info2);

                                                    // 対象寄りCRInfoEdgeの辺種類も書き込む
                                                    info2.info.TypeID = info1.info.TypeID;

                                                    // タイプを確認したので完了
                                                    info2.isTested = true;
                                                }
                                            }
                                        }
                                    }
                                }

                                // 隣接情報が見つからない場合は外形チェックが必要かつ辺種類が未確定の場合
                                if (!isFind && info1.info.TypeID == 0)
                                {
                                    // Fallback for an edge with no partner edge: it may lie within
                                    // another surface in that surface's plane; the first such
                                    // surface in list order wins, and hole surfaces are not
                                    // considered.
                                    foreach (CRHelpSurface help2 in surfaceHelpList)
                                    {
                                        // 垂木取り合い線はチェック対象外
                                        // 自インスタンスチェック
                                        // 穴あき屋根はチェック対象外
                                        if (!help1.Equals(help2) && !help2.isVerge && !help2.surface.IsHole)
                                        {
                                            // 同一面の同一位置
                                            if (CheckRoofOuterEdge(help1, help2, info1))
                                            {
                                                info1.info.NeighbourSurface = help2.surface; // 可能性の高い面を指定しておく但し確定ではない
                                                // NeighbourEdge stays null here, so
                                                // CalcInnerRoofEdgeType takes its last branch and
                                                // sets 10 for a flat edge or 9 for a sloped one.
                                                CalcInnerRoofEdgeType(info1, null);
                                                isFind = true;
                                                break;
                                            }
                                        }
                                    }
                                }
                                // With NeighbourSurface still null the edge becomes an outline
                                // edge: type 1 when flat, 4 when sloped, or 11 on a hole surface.
                                if (!isFind && info1.info.TypeID == 0)
                                {
                                    CalcInnerRoofEdgeType(info1, null);
                                    // Marking the edge tested keeps it out of later pairing; hole
                                    // edges (11) and edges left at 0, which happens when the edge
                                    // has no plan length, stay open.
                                    if ((info1.info.TypeID != 0) && info1.info.TypeID != 11)
                                    {
                                        info1.isTested = true;
                                    }
                                }
                            }
                        }
                    }

                }

                // 基準線の向きから辺種類を補正する
                foreach (CRHelpSurface help1 in surfaceHelpList)
                {
                    // 垂木取り合い線はチェック対象外
                    if (!help1.isVerge)
                    {
                        // If the base line cannot be read this is null, the next line then throws,
                        // and the outer catch makes Calc return false.
                        Line2 baseLineEx = GetCRHelpSurface(help1.surface);
                        Vector2 vec = (baseLineEx.p2 - baseLineEx.p1);
                        vec.Normalize();
                        foreach (CREdgeInfo info1 in help1.edges)
                        {
                            // A flat outline edge running against the base line becomes type 3;
                            // for example base line (0,0) to (10,0) and edge direction (-4,0,0)
                            // give a dot product of -1, below -0.01.
                            if (info1.info.TypeID == 1)
                            {
                                Vector2 vec2 = new Vector2(Vector3.Normalize(info1.ray.Dir));
                                if (vec.DotProduct(vec2) < -0.01)
                                {
                                    info1.info.TypeID = 3;
                                }
                            }
                            else if (info1.info.TypeID == 2)
                            {
                                Vector2 vec2 = new Vector2(Vector3.Normalize(info1.ray.Dir));
                                // A flat shared edge running with the base line becomes type 8;
                                // dot products within ±0.01, nearly perpendicular edges, keep
                                // their type.
                                if (vec.DotProduct(vec2) > 0.01)
                                {
                                    info1.info.TypeID = 8;
                                }
                            }
                        }
                    }
                }
	            return true;
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// Decides which edge of a pair is active: with no partner the checked edge is active;
        /// otherwise the longer ray wins, and near-equal lengths favour info1 because of the 1.0e-5
        /// slack, so two squared lengths of 4 give 4 &gt; 3.99999 and info1 is active.
        /// </summary>
        void SetEdgeVariation(CREdgeInfo info1, CREdgeInfo info2)
        {
            if ((info1 == null) || (info2 == null))
            {
                if (info1 != null)
                {
                    info1.info.IsActive = true;
                }

                return;
            }

            if (info1.ray.Dir.LengthSquared > info2.ray.Dir.LengthSquared - 1.0e-5)
            {
                info1.info.IsActive = true;
                info2.info.IsActive = false;
            }
            else
            {
                info1.info.IsActive = false;
                info2.info.IsActive = true;
            }
        }

        /// <summary>
        /// True only for a point strictly inside the polygon: IsPointInside must accept it and it
        /// must not lie on any side, including the closing side from the last point back to the
        /// first.
        /// </summary>
        bool GetInnerPoint(Poly2 surface, Vector2 pt)
        {
            if (!surface.IsPointInside(pt, false, false))
            {
                return false;
            }

            for (int ii = 0; ii < surface.Points.Count; ii++)
            {
                if (ii == (surface.Points.Count - 1))
                {
                    if (pt.OnLineSegment(surface.Points[ii], surface.Points[0]) == true)
                    {
                        return false; // 輪郭線上
                    }
                }
                else
                {
                    if (pt.OnLineSegment(surface.Points[ii], surface.Points[ii + 1]) == true)
                    {
                        return false; // 輪郭線上
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Both end points must be within the tolerance of the target's plane, and in plan the end
        /// points, or failing that the midpoint, must be strictly inside the target outline.
        /// </summary>
        bool CheckRoofOuterEdge(CRHelpSurface setteingHelp, CRHelpSurface targetHelp, CREdgeInfo edge)
        {
            // 面の法線調査用
            {
                Vector3 edgeP1 = new Vector3(edge.edge);
                Vector3 edgeP2 = edge.edge.P2;

                PlanePN plane = new PlanePN((targetHelp.surface.Points[0].Clone()) as Vector3, targetHelp.normal.Clone() as Vector3);
                // The tolerance never exceeds a third of the edge length, so short edges need a
                // closer fit; an edge of length 0.0015 gives min(0.001, 0.0005) = 0.0005.
                double minimumRate = Util.Min(errorRate, 0.333 * edgeP1.GetDistanceTo(edgeP2));
                if (plane.DistanceToPointAbs(edgeP1) > minimumRate)
                {
                    return false;
                }
                if (plane.DistanceToPointAbs(edgeP2) > minimumRate)
                {
                    return false;
                }


                // Projects the target along Z into the XY plane, matching the 2D points built
                // below from x and y.
                Poly2 tempPoly = new Poly2(targetHelp.surface as Poly3, Util.AxisType.Z);


                bool judge = false;

                // 面が距離誤差以内のとき
                judge = GetInnerPoint(tempPoly, new Vector2(edgeP1.x, edgeP1.y));
                if (judge)
                {
                    judge = GetInnerPoint(tempPoly, new Vector2(edgeP2.x, edgeP2.y));
                }
                else
                {
                    // When the start point is not strictly inside, for instance because it sits on
                    // the target outline, the midpoint decides alone.
                    judge = GetInnerPoint(tempPoly, new Vector2(0.5 * (edgeP1.x + edgeP2.x), 0.5 * (edgeP1.y + edgeP2.y)));
                }

                return judge;
            }
        }

        /// <summary>
        /// Returns the base line of the section owning the surface's crease, or null after logging
        /// when that chain cannot be followed.
        /// </summary>
        Line2 GetCRHelpSurface(CyRoofSurface work)
        {
            try
            {
                return work.Crease.ParentSection.BaseLine;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }

        /// <summary>
        /// Two edges are neighbours when LineAboutLine accepts their rays with JointRate as
        /// tolerance and the second ray overlaps the first by more than JointRate along the first
        /// ray.
        /// </summary>
        bool CheckNeighbourEdge(CREdgeInfo check1, CREdgeInfo check2)
        {
            double lmb = 0.0;
            if (RayXYZ.LineAboutLine(check1.ray, check2.ray, JointRate, ref lmb))
            {
                double tempLength1 = RayXYZ.GetLambdaPlumb(check1.ray, check2.ray.Org); // 判定対象から見たもっとも近い垂線の足
                double tempLength2 = RayXYZ.GetLambdaPlumb(check1.ray, check2.ray.End); // 判定対象から見たもっとも近い垂線の足
                double tempLength3 = (check1.ray.Dir.Length - JointRate);

                // With check1 of length 5, feet at 5.2 and 8 both lie past 4.999 and fail, feet at
                // -3 and 0.0005 both lie before 0.001 and fail, while feet at 3 and 7, or -1 and 6
                // for a covering edge, pass.
                if ((tempLength1 > tempLength3) && (tempLength2 > tempLength3))
                {
                    return false;
                }

                if (tempLength1 < JointRate && tempLength2 < JointRate)
                {
                    return false;
                }
                
                return true;
            }

            return false;
        }

        /// <summary>
        /// Compares only the plan directions of the two normals, each scaled to unit length in XY,
        /// so pitch is ignored: (0,1,2) and (0,2,3) match, while a normal whose XY part is below
        /// the tolerance never matches.
        /// </summary>
        bool IsEqual(CRHelpSurface surface1, CRHelpSurface surface2, double errorRateLocal)
        {
            try
            {
                Vector3 vec1 = surface1.normal.Clone() as Vector3;
                Vector3 vec2 = surface2.normal.Clone() as Vector3;

                double val1 = Util.Sqrt(vec1.x * vec1.x + vec1.y * vec1.y);
                if (val1 < errorRateLocal)
                {
                    return false;
                }
                vec1.x = vec1.x / val1;
                vec1.y = vec1.y / val1;

                double val2 = Util.Sqrt(vec2.x * vec2.x + vec2.y * vec2.y);
                if (val2 < errorRateLocal)
                {
                    return false;
                }
                vec2.x = vec2.x / val2;
                vec2.y = vec2.y / val2;

                if (Util.Abs(vec1.x - vec2.x) < errorRateLocal && Util.Abs(vec1.y - vec2.y) < errorRateLocal)
                {
                    return true;
                }
                return false;
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// Angle in radians between two vectors, or the 500 sentinel when their length product is
        /// below 1.0e-5; the cosine is clamped to [-1, 1] so rounding cannot push ACos out of its
        /// domain.
        /// </summary>
        double GetVectorVal(Vector3 vector1, Vector3 vector2)
        {
            double val1 = Util.Sqrt(vector1.x * vector1.x + vector1.y * vector1.y + vector1.z * vector1.z) *
                Util.Sqrt(vector2.x * vector2.x + vector2.y * vector2.y + vector2.z * vector2.z);
            if (val1 < 1.0e-5)
            {
                return cFLAT_IMMEDIATE_ANGLE;
            }

            double val2 = ((vector1.x * vector2.x + vector1.y * vector2.y + vector1.z * vector2.z) / val1);
            if (val2 < -1.0)
            {
                val2 = -1.0;
            }
            if (val2 > 1.0)
            {
                val2 = 1.0;
            }

            return Util.ACos(val2);
        }

        /// <summary>
        /// Angle in degrees between the check surface and its neighbour across the edge, or the 500
        /// sentinel when a normal is near vertical, a surface has fewer than 3 points, the edge has
        /// no plan length, or neither probe point lands in the check surface.
        /// </summary>
        double GetNeighbourEdgeRoofAngle(CREdgeInfo checkEdge, CREdgeInfo targetEdge)
        {
            // 判定対象の位置を取得する
            CyRoofSurface checkRoofSurface = checkEdge.info.ParentSurface;
            CyRoofSurface targetRoofSurface = targetEdge.info.ParentSurface;

            Vector3 checkNormal = checkEdge.parentHelp.normal.Clone() as Vector3;
            Vector3 targetNormal = targetEdge.parentHelp.normal.Clone() as Vector3;


            // XY平面のみの法線用
            double check2DLength = Util.Sqrt(checkNormal.x * checkNormal.x + checkNormal.y * checkNormal.y);
            if (check2DLength < 1.0e-5)
            {
                return cFLAT_IMMEDIATE_ANGLE;
            }
            // Azimuth of the normal's plan direction plus 90 degrees, moved into [0, 360); normal
            // (0,-1,1) gives -90 + 90 = 0 and (0,1,1) gives 180.
            double checkAngle = Util.Atan2(checkNormal.y, checkNormal.x) * 180.0 / Math.PI + 90.0;
            if (checkAngle < 0.0)
            {
                checkAngle += 360.0;
            }

            // XY平面のみの法線用
            double target2DLength = Util.Sqrt(targetNormal.x * targetNormal.x + targetNormal.y * targetNormal.y);
            if (target2DLength < 1.0e-5)
            {
                return cFLAT_IMMEDIATE_ANGLE;
            }
            double targetAngle = Util.Atan2(targetNormal.y, targetNormal.x) * 180.0 / Math.PI + 90.0;
            if (targetAngle < 0.0)
            {
                targetAngle += 360.0;
            }

            // 辺を見つけて移動して法線方向を押してみて面の外部かどうかを調べる
            if (checkRoofSurface.Points.Count < 3)
            {
                return cFLAT_IMMEDIATE_ANGLE;
            }
            if (targetRoofSurface.Points.Count < 3)
            {
                return cFLAT_IMMEDIATE_ANGLE;
            }


            Vector3 p1 = new Vector3(checkEdge.edge) as Vector3;
            Vector3 p2 = checkEdge.edge.P2 as Vector3;
            // Orders the end points so p1 is the lower one, giving one frame whichever way the
            // edge is stored; heights within 1.0e-5 keep their order.
            if (p1.z > p2.z + 1.0e-5)
            {
                Vector3 temp = p1;
                p1 = p2;
                p2 = temp;
            }


            double diffX = p2.x - p1.x;
            double diffY = p2.y - p1.y;

            double length2D = Util.Sqrt(diffX * diffX + diffY * diffY);
            // 長さが0.0だとか
            if (length2D < 1.0e-5)
            {
                return cFLAT_IMMEDIATE_ANGLE;
            }

            // Holds the plan direction angle of the edge in radians, used for the rotation.
            double cos = Util.Atan2(diffY, diffX);

            Matrix34 matrixA = Matrix34.RotationZ(Util.Cos(-cos), Util.Sin(-cos));
            Matrix34 matrixB = Matrix34.Translation(p1.x, p1.y, 0.0);

            // matrixA maps probe points given relative to the edge, starting at p1, into plan
            // coordinates.
            matrixA = matrixA * matrixB;

            Poly2 tempSurface = new Poly2(checkRoofSurface, Util.AxisType.Z);

            // First probe: the edge midpoint moved 0.02 to one side, the side flipped for hole
            // surfaces; inside the check surface gives per = 1.
            Vector3 tmpVvec = new Vector3(length2D / 2.0, 0.02, 0.0);
            if (checkRoofSurface.IsHole)
            {
                tmpVvec.y *= -1.0;
            }

            tmpVvec = matrixA.MultPoint(tmpVvec);

            Vector2 tmpVec2 = new Vector2();

            int per = -1;

            tmpVec2.x = tmpVvec.x;
            tmpVec2.y = tmpVvec.y;

            if (tempSurface.IsPointInside(tmpVec2))
            {
                per = 1;
            }
            else
            {
                // Second probe on the opposite side at one fifth of the edge; inside gives per =
                // 0, and failing both leaves per at -1.
                tmpVvec.x = length2D / 5.0;
                tmpVvec.y = -0.02;
                if (checkRoofSurface.IsHole)
                {
                    tmpVvec.y *= -1.0;
                }

                tmpVvec = matrixA.MultPoint(tmpVvec);

                tmpVec2.x = tmpVvec.x;
                tmpVec2.y = tmpVvec.y;

                if (tempSurface.IsPointInside(tmpVec2))
                {
                    per = 0;
                }
            }

            if (per < 0)
            {
                return cFLAT_IMMEDIATE_ANGLE;
            }

            double val = 0.0;
            if (per == 1)
            {
                val = targetAngle - checkAngle;
            }
            else
            {
                // per = 0 means the surface lies on the other side of the edge, so the azimuth
                // difference is shifted by 180 degrees.
                val = targetAngle - checkAngle - 180.0;
            }
            if (Util.Abs(val) < 1.0e-5)
            {
                val = 0.0;
            }
            if (val < -1.0e-5)
            {
                val += 360.0;
            }

            // Only the sine is used, so a value still negative after adding 360 gives the same
            // result.
            double val2 = Util.Sin(val * Math.PI / 180.0);

            double basElementAngle;
            // A difference near 0 or 180 degrees, or a negative sine, gives PI plus the normal
            // angle; a positive sine gives PI minus it. Normals (0,-1,1) and (0,1,1) with per = 1
            // give val 180, sine about 0 and a 90-degree normal angle, so 270.
            if (Util.Abs(val2) < 0.001)
            {
                basElementAngle = Math.PI + GetVectorVal(checkNormal, targetNormal);
            }
            else if (val2 > 1.0e-5)
            {
                basElementAngle = Math.PI - GetVectorVal(checkNormal, targetNormal);
            }
            else
            {
                basElementAngle = Math.PI + GetVectorVal(checkNormal, targetNormal);
            }

            return basElementAngle * 180.0 / Math.PI;
        }

        /// <summary>
        /// Sets TypeID from the slope and the neighbour Calc stored: shared edges get 2, 5, 6 or 8,
        /// edges with no neighbour 1 or 4 (11 on holes), edges with only a neighbour surface 10 or
        /// 9. Returns false with TypeID unchanged when the edge has no plan length.
        /// </summary>
        bool CalcInnerRoofEdgeType(CREdgeInfo check, CREdgeInfo neighbour)
        {
            // when neighbour is null set it in this check
            SetEdgeVariation(check, neighbour);

            CyRoofSurface checkRoofSurface = check.info.ParentSurface;

            Vector3 check_dir = check.ray.Dir;

            double length = Util.Sqrt(check_dir.x * check_dir.x + check_dir.y * check_dir.y);

            // 長さが0.0だとか
            if (length < 1.0e-8)
            {
                return false;
            }
            // XY平面長さを取得しZ軸方向を割算することで辺の傾きを出す
            double tanAngle = check_dir.z / length;

            // Direction (3,4,0.01) has plan length 5 and slope 0.002, below 0.005, so it counts as
            // flat.
            double absolute = flatEdgeAngle;

            // This branch reads neighbour.parentHelp, so the caller must pass the partner whenever
            // NeighbourEdge is set, as the pairing loop in Calc does.
            if ((check.info.NeighbourSurface != null) && ((Vector3)check.info.NeighbourEdge != (Vector3)null) && (!checkRoofSurface.Equals(check.info.NeighbourSurface)))
            {
                // 接地しているかを判断する
                if (Util.Abs(tanAngle) < absolute)
                {
                    // 隣接している面が一平面かどうか調べる
                    if (!IsEqual(check.parentHelp, neighbour.parentHelp, 1.0e-4)) 
                    {
                        // A flat shared edge between surfaces facing different plan directions is
                        // type 2; facing the same direction within 1.0e-4 it is type 5.
                        check.info.TypeID = 2;
                    }
                    else
                    {
                        check.info.TypeID = 5;
                    }
                }
                else
                {
                    // Sloped shared edges are type 6, changed to 8 when a real angle (below 499)
                    // has a negative sine, between 180 and 360 degrees, as in the 270-degree
                    // example above.
                    check.info.TypeID = 6;

                    double angle2 = GetNeighbourEdgeRoofAngle(check, neighbour);
                    if (angle2 < 499.0 && Util.Sin(angle2 * Math.PI / 180.0) < 0.0)
                    {
                        check.info.TypeID = 8;
                    }
                }
            }
            else if (check.info.NeighbourSurface == null)
            {
                // Z角がフラット以下の場合
                if (Util.Abs(tanAngle) < absolute)
                {
                    // 外形平面
                    if (!checkRoofSurface.IsHole)
                    {
                        check.info.TypeID = 1;
                    }
                    else
                    {
                        check.info.TypeID = 11;
                    }
                }
                else
                {
                    // 外形傾斜
                    if (!checkRoofSurface.IsHole)
                    {
                        check.info.TypeID = 4;
                    }
                    else
                    {
                        check.info.TypeID = 11;
                    }
                }
            }
            else
            {
                // Z角がフラットな場合
                if (Util.Abs(tanAngle) < absolute)
                {
                    // Reached when a neighbour surface is set without a neighbour edge, as after
                    // CheckRoofOuterEdge, or when the neighbour is the check surface itself.
                    check.info.TypeID = 10;
                }
                // Z角が傾斜されている場合
                else
                {
                    check.info.TypeID = 9;
                }
            }

            return true;
        }
    }
}
