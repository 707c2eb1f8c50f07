/*
 * Builds the solids of an arc-shaped staircase from its properties. Compute runs the base step
 * computation and then builds left and right border curves, which CreateStepPoly3List reads, so
 * Compute has to run before CreateSolids. CreateSolids projects the division edges onto the
 * borders and sweeps a stringboard panel per curve element on each side, with small boxes joining
 * neighbouring elements. It then sweeps each step outline upward by the step thickness, adds rail,
 * staves and newels for each enabled handrail side, and lifts every solid by LevelStart. Any
 * exception there is logged and yields null.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.Solids;

namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
	internal class StaircaseArc : StaircaseBase
	{
		public const double Eps = 1.0e-6;
		public const double EpsSquer = Eps * Eps;
		public const double MinEdgeLen = 1.0e-4;

		//CaltaRaStairs Datafields
		private StairCurve mBorderLeft,mBorderRight;
	
		public StaircaseArc(BaseStairProperties props) : base (props)
		{
		}

		//CaltaRaStairs Functions
		internal bool CreateBorderCurves()
		{	
			//arc stair
			double Lz = mZBottom - mProps.StringboardThickness;
			// Left curve level lies one stringboard thickness below the bottom, right one above
			// the top: bottom 0, top 2.8, thickness 0.05 gives Lz = -0.05 and Rz = 2.85.
			double Rz = mZTop + mProps.StringboardThickness;

			// A failed curve throws instead of returning false, so the method returns true or
			// throws.
			if(!this.CreateBorderCurve(Lz, out mBorderLeft))
				throw new BaseArgumentException(ResourceHelper.GetString("ErrCantCreateBorderCurve"));

			if(!this.CreateBorderCurve(Rz, out mBorderRight))
				throw new BaseArgumentException(ResourceHelper.GetString("ErrCantCreateBorderCurve"));
		
			return true;
		}

		/// <summary>
		/// Steps must exist before the borders are built; exceptions from CreateBorderCurves
		/// propagate, so true is the only value returned.
		/// </summary>
		public override bool Compute()
		{
			//Stufenanlegen				
			base.Compute();
		
			// arc kurven erstellen
			this.CreateBorderCurves();			
			return true;
		}

		private Poly3List CreateStepPoly3List()
		{
			try
			{
				Poly3List poly3List = new Poly3List();
				foreach (StairStepBase step in this.GetSteps(new StairStepBase(null, 0), this.mBorderLeft, this.mBorderRight))
				{
					// The step shoulder is passed negated together with both border curves.
					Poly2 poly2 = step.GetPoly2(-this.mProps.StepShoulder, this.mBorderLeft, this.mBorderRight);
					// Outlines with fewer than three points enclose no area and are skipped.
					if (poly2 != null && poly2.Points.Count > 2)
					{
						// The outline sits at the underside of the tread; CreateSolids sweeps it
						// up by StepThickness, so ZLevel 0.18 and thickness 0.04 give a tread from
						// 0.14 to 0.18.
						Poly3 poly3 = new Poly3(poly2, step.ZLevel - this.mProps.StepThickness);
						// Outlines with negative signed area are reverted so all of them are swept
						// with the same orientation.
						if (poly2.SignedArea < 0)
							poly3.Revert();
						poly3List.Add(poly3);
					}
				}
				return poly3List;
			}
			catch
			{
				throw;
			}
		}

		/// <summary>
		/// The side is chosen by reference equality with CurveBorderLeft; handrail curves for both
		/// sides are built and the division edges projected onto them before the matching one is
		/// followed.
		/// </summary>
		private SolidCollList CreateHandrailSolids(StairCurve curveToUse)
		{
			try
			{
				NcTree ncTree = new NcTree();

				bool isLeft = false;

				if (curveToUse == this.CurveBorderLeft)
				{
					isLeft = true;
				}

				StairCurve alb = this.CreateHandrailCurve(0, 0.1, this.CurveBorderLeft);
				StairCurve arb = this.CreateHandrailCurve(0, 0.1, this.CurveBorderRight);
				this.mStairDivision.ProjectingTheDisorationEdgesToTheBorder(true, alb, arb);
				if (isLeft)
				{
					curveToUse = alb;
				}
				else
				{
					curveToUse = arb;
				}
							
				SolidCollList solidList = new SolidCollList();

				// generate a list of vector2
				Vector2List pl = curveToUse.CreateSpline(0.0f - this.mProps.DistanceStepToStringboard, true);

				Vector3List vList = new Vector3List();
				Poly2 p2d = CreateStringerShape(this.mProps.StringboardThickness / 2.0f, this.mProps.FlightpanelThickness / 2.0f, 0);
				
				foreach(CurveBaseEle be in curveToUse.Elements) 
				{
					Vector2List sl = be.CreateRailSplineParts(pl);				
					if(sl != null)
					{
						Vector2 stp2 = new Vector2();
						Vector2 endp2 = new Vector2();

						if( be.GetPositionXY(be.StartX,ref stp2) 
							&& be.GetPositionXY(be.EndX,ref endp2))
						{
							Vector3List added = be.CreatePointList(sl);
							// Points coming from arc segments are tagged "ARC".
							if(be is SegmentBogen)
							{
								foreach(Vector3 v in added)
								{
									v.Tag = "ARC";
								}
							}
							
							vList.AddRange(added);
						}
					}
				}

				// An empty point list makes this index throw, which the catch below reports as the
				// stringboard error.
				Vector3 vStart = vList[0];
				Vector3 vEnd = vList[vList.Count-1];
				RayXYZ path = new RayXYZ(vStart.x,vStart.y,vEnd.x - vStart.x, vEnd.y - vStart.y);
				ncTree.Root.CreateBeamNode(true, "ARC1", path, vList, p2d, this.mProps.cbe);
				
				SolidObjCollection scol = ncTree.CreateSolids(null); 	
				if(scol != null)
				{
					foreach(SolidObj so in scol)
					{
						Solid aSolid = so.mCySolid;
						solidList.Add(aSolid);
					}
				}
				return solidList;
			}
			catch
			{
				// Every failure, whatever its cause, becomes ErrCantCreateStringboard.
				throw new BaseArgumentException(ResourceHelper.GetString("ErrCantCreateStringboard"));
			}
		}

		/// <summary>
		/// Create a solidCollection to the stringboard along the given border curve.
		/// </summary>
		/// <returns>Solidcollection with all Solids of the stringboard.</returns>
		private SolidCollList CreateFloorpanelSolids(StairCurve curveToUse)
		{
			try
			{
				// The panel for each curve element is the band between two splines, one offset by
				// the negated step-to-stringboard distance and one by the flight panel thickness.
				bool isLeft = false;

				if (curveToUse == this.CurveBorderLeft)
				{
					isLeft = true;
				}

				SolidCollList solidList = new SolidCollList();
				
				// generate a list of vector2
				Vector2List pl = curveToUse.CreateSpline(0.0f - this.mProps.DistanceStepToStringboard, true);
				Vector2List pl2 = curveToUse.CreateSpline(this.mProps.FlightpanelThickness, true);
				
				// End directions below are taken from the first two and last two points, which
				// must therefore differ; each spline needs at least two points.
				pl.RemoveDuplicates();
				pl2.RemoveDuplicates();

				int coutpl = pl.Count;
				Vector2 v = pl[0] - pl[1];
				v.Normalize();
				Vector2 vend = pl[coutpl-1] - pl[coutpl-2];
				vend.Normalize();
				// Both ends are pushed 2.0 units outward along their end direction: first points
				// (0,0),(1,0) move the first point to (-2,0).
				pl[0].x += v.x * 2.0;
				pl[0].y += v.y * 2.0;
				pl[coutpl-1].x += vend.x * 2.0;
				pl[coutpl-1].y += vend.y * 2.0;

				coutpl = pl2.Count;
				v = pl2[0] - pl2[1];
				v.Normalize();
				vend = pl2[coutpl-1] - pl2[coutpl-2];
				vend.Normalize();
				pl2[0].x += v.x * 2.0;
				pl2[0].y += v.y * 2.0;
				pl2[coutpl-1].x += vend.x * 2.0;
				pl2[coutpl-1].y += vend.y * 2.0;

				// The sign is +1 for the left side and -1 for the right; it sets the sweep
				// direction of the thickness and of the joining boxes.
				double sign = -1;
				if(isLeft)
					sign = 1;
				
				foreach(CurveBaseEle be in curveToUse.Elements) 
				{
					Vector2List pointList = new Vector2List();

					// An element is skipped when clipping either spline to it gives null.
					Vector2List sl = be.ClippSpline(pl);
					Vector2List sl2 = be.ClippSpline(pl2);
					
					if(sl != null && sl2 != null)
					{
						Vector3 str = new Vector3(sl[0]);
						Vector3 end = new Vector3(sl[sl.Count-1]);

						foreach(Vector2 v2 in sl)
							pointList.Add(v2);
						
						// The second list is added in reverse so the points run along one spline
						// and back along the other, forming one loop.
						for(int i=sl2.Count-1;i>=0;i--)
							pointList.Add(sl2[i]);

						Vector2 stp2 = new Vector2();
						Vector2 endp2 = new Vector2();

						if( be.GetPositionXY(be.StartX,ref stp2) 
							&&
							be.GetPositionXY(be.EndX,ref endp2))
						{
							// Composes a shift by -StartX, a rotation about X and the frame given
							// by the element's start and end points, placing the flat outline in
							// 3D.
							Matrix34 matrix = Matrix34.Translation(-be.StartX,0,0)
								* Matrix34.RotationX(0,-1)
								* Matrix34.FromTwoPoints(new Vector3(stp2),new Vector3(endp2));

							Matrix4 inverse = new Matrix4(matrix);

							Poly2 p2 = new Poly2(pointList,true);
							Poly3 p3 = new Poly3();

							foreach (Vector2 pe in p2.Points)
							{
								p3.Points.Add(matrix.MultPoint(pe.x,pe.y, 0));
							}

							Solid aSolid = new Solid();
							// The sweep vector is the stringboard thickness along the transformed
							// z axis, signed by side.
							Vector3 zAxis = matrix.MultNormalNotNormalize(new Vector3(0,0,this.mProps.StringboardThickness * sign)); 
						
							// Left outlines are reverted to pair with the positive sign.
							if (isLeft)
							{
								p3.Revert();
							}

							aSolid.Sweep(p3,zAxis,this.mProps.cbk,this.mProps.cbk,this.mProps.cbk);
							str = matrix.MultPoint(str);
							end = matrix.MultPoint(end);
							aSolid.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(str,end);
							solidList.Add(aSolid);

							int letzt = curveToUse.Elements.Count-1;

							// Joining boxes are built between an element and its successor, so
							// none follows the last element.
							if(be != curveToUse.Elements[letzt])
							{
								int aktindex = curveToUse.Elements.IndexOf(be);
							
								CurveBaseEle beAtl = be;
								CurveBaseEle beAtp = curveToUse.Elements[aktindex + 1];

								Vector2List l2 = beAtl.ClippSpline(pl2);
								Vector3 p2e = new Vector3(l2[l2.Count-1]);
								Vector3 p1a = new Vector3(beAtp.ClippSpline(pl)[0]);
								double thickness = this.mProps.StringboardThickness;
								// The box length is the y gap between the end of this element's
								// outer clip and the start of the next element's inner clip.
								double len = p1a.y - p2e.y;
								Solid solidAtl = new Solid();
								solidAtl.Box(new Vector3(thickness, len, thickness * sign), this.mProps.cbk, this.mProps.cbk, this.mProps.cbk); 
							
								// For the right side the box extent is negative, so it is
								// reverted.
								if(thickness*sign < 0)
									solidAtl.Revert();

								solidAtl.Translate(new Vector3(p2e.x,p2e.y, p2e.z));
								solidAtl.Transform(inverse);
								// The box is kept only when IsCross finds no crossing.
								if(!IsCross(sign,beAtl,beAtp))
									solidList.Add(solidAtl);
							}
						}
					}
				}
				return solidList;
			}
			catch
			{
				throw new BaseArgumentException(ResourceHelper.GetString("ErrCantCreateStringboard"));
			}
		}

		/// <summary>
		/// Returns true when any endpoint cannot be evaluated, so no box is added; otherwise both
		/// element lines are offset by 0.05 times the sign and reported as crossing only when the
		/// intersection lies strictly inside the first line (parameter between 1e-5 and 0.99999);
		/// exceptions give false.
		/// </summary>
		private bool IsCross(double sign, CurveBaseEle cbe1, CurveBaseEle cbe2)
		{
			try
			{
				Line2 l2First = new Line2();
				Line2 l2Second = new Line2();
				if(!cbe1.GetPositionXY(cbe1.StartX,ref l2First.p1))
					return true;
				if(!cbe1.GetPositionXY(cbe1.EndX,ref l2First.p2))
					return true;
						
				if(!cbe2.GetPositionXY(cbe2.StartX,ref l2Second.p1))
					return true;
				if(!cbe2.GetPositionXY(cbe2.EndX,ref l2Second.p2))
					return true;

				double offset = sign * 0.05;
					
				l2First = l2First.CreateParallel(offset); 
				l2Second = l2Second.CreateParallel(offset);

				IntersectionResult irslut = l2First.Intersection(l2Second);
				
				if(irslut.IsIntersecting)
				{
					if(irslut.LambdaA >1.0e-5 && 
						irslut.LambdaA < 0.99999)
					{
						return true;
					}
				}
				return false;
			}
			catch
			{
				return false;
			}
		}
		
		/// <summary>
		/// Create a new solidCollection to the whole staircase.
		/// </summary>
		/// <returns>A solidCollection with all solids.</returns>
		public override SolidCollList CreateSolids()
		{				
			try
			{
				// Arc heights are checked only when the borders are not yet marked as calculated.
				if(!this.mBordersCalculated)
					this.mProps.CheckArcHeights();

				SolidCollList solidList = new SolidCollList();
				
				// Problém beim Berechnen der Eckpunkte der Auftrittslinien
				if(!this.ProjectingTheDisorationEdgesToTheBorder())
					throw new BaseArgumentException(ResourceHelper.GetString("ErrStairDivisionCurveNotPosible"));

				solidList.AddRange(this.CreateFloorpanelSolids(this.CurveBorderLeft));
				solidList.AddRange(this.CreateFloorpanelSolids(this.CurveBorderRight));
				Poly3List polyList = this.CreateStepPoly3List();
				// Step outlines start StepThickness below the tread level, so this vector brings
				// each top face up to it.
				Vector3 topDiff = new Vector3(0,0,this.mProps.StepThickness);
				
				foreach(Poly3 poly in polyList)
				{															
					Vector3 v1st = new Vector3(poly.Points[0]);
					Vector3 v2nd = new Vector3(poly.Points[poly.Points.Count-1]);
					Solid solidmove = new Solid();
					// The polygon is marked closed before sweeping.
					poly.Closed = true;
					solidmove.Sweep(poly,topDiff,this.mProps.cbh,this.mProps.cbh,this.mProps.cbh); 
					solidmove.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(v1st,v2nd);
					solidList.Add(solidmove);
				}

				// create handrailLeft
				if (this.mProps.HandrailLeft.CreateHandrail)
				{
					// Creating a handrail sets WoodenHandrail to true on the properties
					// themselves.
					mProps.HandrailLeft.WoodenHandrail = true;
					// create wood or wall handrail with its settings
					if (this.mProps.HandrailLeft.Handrail)
					{
						solidList.AddRange(this.CreateRail(this.mProps.HandrailLeft, true, this.mProps.HandrailLeft.HandrailHeight));
					} // end of handrail creation

					if (this.mProps.HandrailLeft.Staves)
					{
						SolidCollList staveSolidCollList = this.CreateStaves(this.mProps.HandrailLeft);
						if (staveSolidCollList.Count > 0)
						{
							solidList.AddRange(staveSolidCollList);
						}
					}

					if (this.mProps.HandrailLeft.Newel)
					{
						SolidCollList postSolidCollList = this.CreateNewels(this.mProps.HandrailLeft);
						if (postSolidCollList.Count > 0)
						{
							solidList.AddRange(postSolidCollList);
						}
					}
				}

				// create handrailRight
				if (this.mProps.HandrailRight.CreateHandrail)
				{
					mProps.HandrailRight.WoodenHandrail = true;
					// create wood or wall handrail with its settings
					if (this.mProps.HandrailRight.Handrail)
					{
						solidList.AddRange(this.CreateRail(this.mProps.HandrailRight, true, this.mProps.HandrailRight.HandrailHeight));
					} // end of handrail creation

					if (this.mProps.HandrailRight.Staves)
					{
						SolidCollList staveSolidCollList = this.CreateStaves(this.mProps.HandrailRight);
						if (staveSolidCollList.Count > 0)
						{
							solidList.AddRange(staveSolidCollList);
						}
					}

					if (this.mProps.HandrailRight.Newel)
					{
						SolidCollList postSolidCollList = this.CreateNewels(this.mProps.HandrailRight);
						if (postSolidCollList.Count > 0)
						{
							solidList.AddRange(postSolidCollList);
						}
					}
				}

				// All geometry is built relative to level zero and lifted by LevelStart only at
				// the end.
				double levelStart = this.mProps.LevelStart;
				foreach(Solid s in solidList)
				{
					s.Translate(0,0,levelStart);
				}

				return solidList;	
			}
			catch (Exception e)
			{
				// Callers receive null instead of an exception and must check for it.
				Logging.Log(this,e);
				return null;
			}
		}
	}
}
