/*
 * Draws the rubber-band preview while a building is turned with RotateBuildingTool. In 2D it turns
 * the tool's outline about the tool's start point by the angle the tool computes for the cursor.
 * It XOR-draws that outline with a cross at the cursor, a line from start point to cursor, a
 * reference line along the base axis and an arc between the two lines. In 3D it builds one scene
 * group from the objects' visualizations once, then on each draw undoes the previous rotation and
 * applies the new one. Nothing is drawn before the tool has a start point.
 */
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;


namespace Torvolio.PlugIns.ConstructionalParts
{
	namespace Building
	{
		public class RotateBuildingCursor : CursorBaseObject
		{
			private Poly3List contour;
			/// <summary>
			/// Last angle and pivot applied to the 3D node, kept so Draw3D can undo them; both
			/// start at zero, so the first undo does nothing.
			/// </summary>
			private double lastAngle;
            private Vector3 lastRotationPoint = new Vector3(0.0, 0.0, 0.0);

            public RotateBuildingCursor(Tool tool, BaseObjectCollList baseObjects, Poly3List contour, Vector3 refPoint)
				: base(tool, baseObjects, refPoint)
			{
				this.contour = contour;
			}
			/// <summary>
			/// Draws the given graphics.
			/// </summary>
			///
			/// <param name="graphics">the graphics.</param>
			/// <param name="viewMap">the view map.</param>
			/// <param name="point">the point.</param>
			///
			/// <remarks>Implements Cursor.</remarks>
			public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
			{
				// With XOR drawing a line drawn twice erases itself, which is why duplicate pixel
				// lines are filtered below.
				using (GdiXorDrawing drawing = new GdiXorDrawing(graphics, this.lineWidth, this.lineColor))
				{
					Point pc = ((IViewMap)viewMap).WCtoDC(point);

					RotateBuildingTool tool = this.tool as RotateBuildingTool;
					if (tool != null)
					{
						if (tool.StartPoint == null)
						    return;

						Vector3 startPoint = (Vector3)tool.StartPoint.Clone();
						double degAngle = tool.CalculateAngle(point);
						Matrix4 matrix = new Matrix4();
						// Rotation by the negated angle about the axis, moved to pivot on the
						// start point: shift the start point to the origin, rotate, shift back.
						// The tool's ApplyRotation uses the same negated angle, so the preview
						// matches the result.
						matrix.InitAxisRotated(tool.Axis, -degAngle);
						matrix.PreTranslate(startPoint.Inverted());
						matrix.PostTranslate(startPoint);
						// The contour is turned into 3D lines only on the first draw and reused
						// afterwards.
						if (base.Lines3D.Count == 0)
						{
							Poly3ExList conList = new Poly3ExList();
							foreach (Poly3 p3 in this.contour)
							{
								conList.Add(new Poly3Ex(p3));
							}
							this.Lines3DAddPolys(conList);
						}

						LinePixList linePix = new LinePixList();
						// Each line is rotated and mapped to device pixels, and a linear search
						// drops any line whose pixel ends equal one already kept, so coincident
						// edges are not XOR-drawn twice.
						foreach (Line3 l3 in base.Lines3D)
						{
							Vector3 lineStart = l3.p1.Transformed(matrix);
							Vector3 lineEnd = l3.p2.Transformed(matrix);
							Point pcStart = ((IViewMap)viewMap).WCtoDC(lineStart);
							Point pcEnd = ((IViewMap)viewMap).WCtoDC(lineEnd);
							LinePix linePix2 = new LinePix(pcStart.X, pcStart.Y, pcEnd.X, pcEnd.Y);
							bool doublicate = false;
							foreach (LinePix lp in linePix)
							{
								doublicate = lp.Equals(linePix2);
								if (doublicate == true)
									break;
							}
							if (!doublicate)
								linePix.Add(linePix2);
						}
						foreach (LinePix lp in linePix)
						{
							drawing.DrawLine(lp.p1, lp.p2);
						}

						// A cross reaching 10 pixels each way marks the cursor.
						Point pIC1 = new Point(pc.X, pc.Y - 10);
						Point pIC2 = new Point(pc.X, pc.Y + 10);
						drawing.DrawLine(pIC1, pIC2);
						pIC1.X = pc.X - 10;
						pIC1.Y = pc.Y;
						pIC2.X = pc.X + 10;
						pIC2.Y = pc.Y;
						drawing.DrawLine(pIC1, pIC2);

						Point toolPoint = ((IViewMap)viewMap).WCtoDC(startPoint);

						drawing.DrawLine(toolPoint, pc);

						// The reference line runs from the start point along the base axis for the
						// start-to-cursor distance, for example 4 units when the cursor is 4 units
						// away.
						double maxDist = startPoint.GetDistanceTo(point);
						Point mV = ((IViewMap)viewMap).WCtoDC((Vector3)(startPoint + tool.BaseAxis * maxDist));

						drawing.DrawLine(mV, toolPoint);
						Vector2 c1 = new Vector2();
						Vector2 c2 = new Vector2();
						// The arc's circle is centred on the start point in x and y with 75% of
						// that distance as radius, 3 for a distance of 4; the arc runs between the
						// reference line's end and the cursor in pixels.
						new Circle2(new Vector2(startPoint.x, startPoint.y), maxDist * 0.75).GetCorners(ref c1, ref c2);
						Point cPix1 = ((IViewMap)viewMap).WCtoDC(new Vector3(c1));
						Point cPix2 = ((IViewMap)viewMap).WCtoDC(new Vector3(c2));
						Point startPointPix = mV;
						Point endPointPix = pc;
						drawing.DrawArc(cPix1, cPix2, endPointPix, startPointPix);
					}
				}
			}
			/// <summary>
			/// Draws the cursor in a 3D view.
			/// </summary>
			///
			/// <param name="viewMap">the view map.</param>
			/// <param name="point">the point.</param>
			public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
			{
				// Built only once: each object's cursoring node from the 3D view manager, or else
				// a clone of its constructional element's visualization. The group is kept only if
				// it received children.
				if (base.visuObject == null)
				{
					IGroupNode node = SceneManager.CreateGroupNode();
					ViewMan3D ourViewMan =  ((IViewMap)viewMap).ViewMan as ViewMan3D;

                    foreach (IBaseObject bo in base.baseObjects)
					{
						BaseObject baseObject = (BaseObject)bo;

						ISceneNode cursorObjectNode = ourViewMan.GetCursoringObject(baseObject);
						if (cursorObjectNode != null)
						{
							node.AddChild(cursorObjectNode);
							continue;
						}

						BConstructionalElement constructionalElement = baseObject as BConstructionalElement;
						if (constructionalElement != null)
						{
							ISceneNode visuObj = constructionalElement.GetVisualizationObject();
							if (visuObj != null)
							{
								cursorObjectNode = (ISceneNode)visuObj.Clone();
								node.AddChild(cursorObjectNode);
							}
						}
					}
					if (node.ChildCount > 0)
					    base.visuObject = node;
				}

				if (base.visuObject == null)
				    return;

			    ViewMap3D viewMap3d = viewMap as ViewMap3D;
				 
				 if (viewMap3d!=null) 
				 {
					 RotateBuildingTool tool = this.tool as RotateBuildingTool;
					 if (tool != null)
					 {
						 if (tool.StartPoint == null)
						     return;

						 Vector3 startPoint = (Vector3)tool.StartPoint.Clone();
						double moveByDegree = tool.CalculateAngle(point);

						// Undo the previous turn, then apply the new one, so the node's rotation
						// always equals the current angle. After a draw at 0.5 rad lastAngle is
						// -0.5, so a draw at 0.7 rad first rotates by +0.5 and then by -0.7.
						base.visuObject.TransformControl.Rotate(this.lastRotationPoint ,tool.Axis, -this.lastAngle);
						base.visuObject.TransformControl.Rotate(startPoint, tool.Axis, -moveByDegree);

						viewMap3d.AddVisuObject(base.visuObject);
						this.lastAngle = -moveByDegree;

						this.lastRotationPoint.CopyValuesFrom(startPoint);
					}
				}
			}

        }
	}
}
