/*
 * Shows a preview of the building parts an ExtendBuildingTool will move while the user drags the
 * reference point. In a 2D view, Draw first asks the tool to recompute its translation from the
 * pointer. It then outlines each hit wall from its stretched centre line, each support or chimney
 * from its face polygons shifted whole, and each roof section edge with an end inside the chosen
 * rectangle. Draw3D builds one geometry node with wall cursors, support and chimney scene nodes,
 * and thin boxes along moved roof edges, and reuses that node on later calls. Only endpoints
 * inside ChooseRect move, so parts reaching past it stretch rather than shift.
 */
using System;
using System.Drawing;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
	public class ExtendBuildingCursor : Cursor
	{
		/// <summary>
		/// The tool's fourth point, the reference of the move, is passed in here and exposed
		/// through StartPoint.
		/// </summary>
		private Vector3 startPoint;
		/// <summary>
		/// Height at which the 3D cursor is drawn; the tool passes the lowest story or foil level
		/// it scanned.
		/// </summary>
		private double levelZ;
		/// <summary>
		/// Created once per cursor, so the geometry node built in BuildCursor3D keeps one identity
		/// across rebuilds.
		/// </summary>
		private Guid cursorGuid;
		public ExtendBuildingCursor(Tool Tool, Vector3 startPoint, double z) : base(Tool)
		{
			this.startPoint = startPoint;
			this.levelZ = z;
			this.cursorGuid = Guid.NewGuid();
		}
		/// <summary>
		/// Adds a closed box 0.04 wide and 0.04 high around the line's plan projection, standing on
		/// p1's z (p2's z is ignored). Six quads follow, each as four vertices then AddFace: right
		/// side, end cap, left side, start cap, bottom, top. For a line from (0,0,1) to (2,0,1),
		/// the corners lie 0.02 either side of y = 0, run from x = 0 to x = 2, and span z = 1 to z
		/// = 1.04. All texture coordinates are zero.
		/// </summary>
		private void AddLineBox(Line3 line, IGeometryNode node)
		{
			if (line == null)
			{
				return;
			}
			double halfWidth = 0.02;
			double height = 0.04;
			double z = line.p1.z;
			Vector3 start = line.p1;
			Vector3 end = line.p2;
			Vector2 direction = new Vector2(end - start).Normalized();
			Vector2 texCoord = new Vector2();
			Vector2 start2D = new Vector2(start);
			Vector2 end2D = new Vector2(end);
			Vector2 left = direction.Perpendiculared();
			Vector2 right = direction.PerpendicularedRight();
			Vector2 startRight = start2D.AddedToPoint(halfWidth, right);
			Vector2 endRight = end2D.AddedToPoint(halfWidth, right);
			Vector2 endLeft = end2D.AddedToPoint(halfWidth, left);
			Vector2 startLeft = start2D.AddedToPoint(halfWidth, left);
			node.AddVertex(startRight.x, startRight.y, z, texCoord.x, texCoord.y);
			node.AddVertex(endRight.x, endRight.y, z, texCoord.x, texCoord.y);
			node.AddVertex(endRight.x, endRight.y, z + height, texCoord.x, texCoord.y);
			node.AddVertex(startRight.x, startRight.y, z + height, texCoord.x, texCoord.y);
			node.AddFace();
			node.AddVertex(endRight.x, endRight.y, z, texCoord.x, texCoord.y);
			node.AddVertex(endLeft.x, endLeft.y, z, texCoord.x, texCoord.y);
			node.AddVertex(endLeft.x, endLeft.y, z + height, texCoord.x, texCoord.y);
			node.AddVertex(endRight.x, endRight.y, z + height, texCoord.x, texCoord.y);
			node.AddFace();
			node.AddVertex(endLeft.x, endLeft.y, z, texCoord.x, texCoord.y);
			node.AddVertex(startLeft.x, startLeft.y, z, texCoord.x, texCoord.y);
			node.AddVertex(startLeft.x, startLeft.y, z + height, texCoord.x, texCoord.y);
			node.AddVertex(endLeft.x, endLeft.y, z + height, texCoord.x, texCoord.y);
			node.AddFace();
			node.AddVertex(startLeft.x, startLeft.y, z, texCoord.x, texCoord.y);
			node.AddVertex(startRight.x, startRight.y, z, texCoord.x, texCoord.y);
			node.AddVertex(startRight.x, startRight.y, z + height, texCoord.x, texCoord.y);
			node.AddVertex(startLeft.x, startLeft.y, z + height, texCoord.x, texCoord.y);
			node.AddFace();
			node.AddVertex(startRight.x, startRight.y, z, texCoord.x, texCoord.y);
			node.AddVertex(endRight.x, endRight.y, z, texCoord.x, texCoord.y);
			node.AddVertex(endLeft.x, endLeft.y, z, texCoord.x, texCoord.y);
			node.AddVertex(startLeft.x, startLeft.y, z, texCoord.x, texCoord.y);
			node.AddFace();
			node.AddVertex(startRight.x, startRight.y, z + height, texCoord.x, texCoord.y);
			node.AddVertex(endRight.x, endRight.y, z + height, texCoord.x, texCoord.y);
			node.AddVertex(endLeft.x, endLeft.y, z + height, texCoord.x, texCoord.y);
			node.AddVertex(startLeft.x, startLeft.y, z + height, texCoord.x, texCoord.y);
			node.AddFace();
		}
		/// <summary>
		/// Refills the 3D cursor node from the tool's hit objects and current translation. An
		/// existing Cursor3D is emptied and reused. If it is not a geometry node, the method
		/// returns and leaves it as it is. Nothing happens until the tool has both hit objects and
		/// a choose rectangle.
		/// </summary>
		private void BuildCursor3D(Vector3 point, IViewMapGeo viewMap, ExtendBuildingTool tool)
		{
			ViewMan3D viewMan3D = viewMap.ViewMan as ViewMan3D;
			if (tool != null && tool.HittedObjects != null && tool.ChooseRect != null)
			{
				IGeometryNode node;
				if (this.Cursor3D == null)
				{
					node = SceneManager.CreateGeometryNode();
					node.GUID = this.cursorGuid;
				}
				else
				{
					node = this.Cursor3D as IGeometryNode;
					if (node == null)
					{
						return;
					}
					node.RemoveChildren();
					node.ClearGeometry();
				}
				foreach (IBaseObject hitted in tool.HittedObjects)
				{
					BaseObject baseObject = (BaseObject)hitted;
					BaseWall wall = baseObject as BaseWall;
					BaseSupport support;
					BaseChimney chimney;
					BaseRoof roof;
					if (wall != null)
					{
						Line3 centerLine = new Line3(wall.CenterLine);
						// Only the ends inside the rectangle move, and they move on a copy, so the
						// wall itself is untouched and a wall crossing the rectangle's edge is
						// stretched rather than shifted.
						if (tool.ChooseRect.IsPointInside(centerLine.p1, true, true))
						{
							centerLine.p1.Translate(tool.Translation);
						}
						if (tool.ChooseRect.IsPointInside(centerLine.p2, true, true))
						{
							centerLine.p2.Translate(tool.Translation);
						}
						// When the wall adds no cursor geometry, the object falls through to the
						// support, chimney and roof checks below.
						if (wall.AddCursor3D(centerLine, node))
						{
							continue;
						}
					}
					support = baseObject as BaseSupport;
					if (support != null)
					{
						// The 3D view's cursoring node is preferred; otherwise a clone of the
						// element's visualization is used. An element with neither adds nothing.
						ISceneNode supportNode = viewMan3D.GetCursoringObject(support);
						if (supportNode == null)
						{
							ISceneNode visualization = ((BConstructionalElement)support).GetVisualizationObject();
							if (visualization != null)
							{
								supportNode = (ISceneNode)visualization.Clone();
							}
						}
						if (supportNode != null)
						{
							node.AddChild(supportNode);
						}
					}
					else
					{
						chimney = baseObject as BaseChimney;
						if (chimney != null)
						{
							ISceneNode chimneyNode = viewMan3D.GetCursoringObject(chimney);
							if (chimneyNode == null)
							{
								ISceneNode visualization = ((BConstructionalElement)chimney).GetVisualizationObject();
								if (visualization != null)
								{
									chimneyNode = (ISceneNode)visualization.Clone();
								}
							}
							if (chimneyNode != null)
							{
								node.AddChild(chimneyNode);
							}
						}
						else
						{
							roof = baseObject as BaseRoof;
							if (roof != null)
							{
								// A roof section adds a box along its reference edge only when at
								// least one end of that edge lies in the rectangle.
								foreach (IBaseObject child in roof.FindChildren(typeof(BaseRoofSection), false))
								{
									BaseRoofSection roofSection = child as BaseRoofSection;
									if (roofSection != null)
									{
										bool moved = false;
										Line3 referenceEdge = ((Torvolio.CaltaRa.Elements.Roof.RoofSection)roofSection.SectionProperties.Data).ReferenceEdge;
										Line3 movedEdge = new Line3(referenceEdge);
										if (tool.ChooseRect.IsPointInside(referenceEdge.p1, true, true))
										{
											moved = true;
											movedEdge.p1.Translate(tool.Translation);
										}
										if (tool.ChooseRect.IsPointInside(referenceEdge.p2, true, true))
										{
											moved = true;
											movedEdge.p2.Translate(tool.Translation);
										}
										if (moved)
										{
											this.AddLineBox(movedEdge, node);
										}
									}
								}
							}
						}
					}
				}
				// Assigned even when the node was reused, so a node created on the first call
				// becomes the cursor.
				this.Cursor3D = node;
			}
		}
		/// <summary>
		/// Lines3D is cleared before the view checks, so a view that returns early is left with no
		/// stale lines.
		/// </summary>
		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			base.Lines3D.Clear();
			if (!(viewMap is ViewMap2D))
			{
				return;
			}
			if ((viewMap as ViewMap2D).ViewMan == null)
			{
				return;
			}
			ExtendBuildingTool tool = this.Tool as ExtendBuildingTool;
			if (tool != null && tool.HittedObjects != null && tool.ChooseRect != null)
			{
				// Updating the tool's translation here keeps the preview and the tool's
				// Translation in step with the pointer. Every object below is moved by that value.
				tool.UpdateTranslation(point);
				foreach (IBaseObject hitted in tool.HittedObjects)
				{
					BaseObject baseObject = (BaseObject)hitted;
					BaseWall wall = baseObject as BaseWall;
					BaseSupport support;
					BaseChimney chimney;
					BaseRoof roof;
					if (wall != null)
					{
						Line3 centerLine = new Line3(wall.CenterLine);
						if (tool.ChooseRect.IsPointInside(centerLine.p1, true, true))
						{
							centerLine.p1.Translate(tool.Translation);
						}
						if (tool.ChooseRect.IsPointInside(centerLine.p2, true, true))
						{
							centerLine.p2.Translate(tool.Translation);
						}
						// A wall that returns no polygons is tried as a support, chimney or roof
						// below.
						Poly3ExList cursorPolys = wall.CursorPolys(centerLine, viewMap);
						if (cursorPolys != null)
						{
							this.Lines3DAddPolys(cursorPolys);
							continue;
						}
					}
					support = baseObject as BaseSupport;
					if (support != null)
					{
						// Face polygons are copied before translating, so the element's own faces
						// stay in place. Supports and chimneys move whole, whichever of their
						// points lie in the rectangle.
						if (((BConstructionalElement)support).FacesPolys.Count != 0)
						{
							Poly3ExList supportPolys = new Poly3ExList();
							foreach (Poly3Ex facePoly in ((BConstructionalElement)support).FacesPolys)
							{
								Poly3Ex facePolyCopy = new Poly3Ex(facePoly);
								supportPolys.Add(facePolyCopy);
							}
							supportPolys.Translate(tool.Translation);
							this.Lines3DAddPolys(supportPolys);
						}
					}
					else
					{
						chimney = baseObject as BaseChimney;
						if (chimney != null)
						{
							if (((BConstructionalElement)chimney).FacesPolys.Count != 0)
							{
								Poly3ExList chimneyPolys = new Poly3ExList();
								foreach (Poly3Ex facePoly in ((BConstructionalElement)chimney).FacesPolys)
								{
									Poly3Ex facePolyCopy = new Poly3Ex(facePoly);
									chimneyPolys.Add(facePolyCopy);
								}
								chimneyPolys.Translate(tool.Translation);
								this.Lines3DAddPolys(chimneyPolys);
							}
						}
						else
						{
							roof = baseObject as BaseRoof;
							if (roof != null)
							{
								foreach (IBaseObject child in roof.FindChildren(typeof(BaseRoofSection), false))
								{
									BaseRoofSection roofSection = child as BaseRoofSection;
									if (roofSection != null)
									{
										bool moved = false;
										Line3 referenceEdge = ((Torvolio.CaltaRa.Elements.Roof.RoofSection)roofSection.SectionProperties.Data).ReferenceEdge;
										Line3 movedEdge = new Line3(referenceEdge);
										if (tool.ChooseRect.IsPointInside(referenceEdge.p1, true, true))
										{
											moved = true;
											movedEdge.p1.Translate(tool.Translation);
										}
										if (tool.ChooseRect.IsPointInside(referenceEdge.p2, true, true))
										{
											moved = true;
											movedEdge.p2.Translate(tool.Translation);
										}
										if (moved)
										{
											this.Lines3DAddLine(movedEdge);
										}
									}
								}
							}
						}
					}
				}
				// The lines already carry the translation, so the base draw gets a zero offset.
				base.Draw(graphics, viewMap, new Vector3());
			}
		}
		/// <summary>
		/// Builds the 3D cursor node, then draws it at the node's world position with z replaced by
		/// the level handed over by the tool.
		/// </summary>
		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			ExtendBuildingTool tool = this.Tool as ExtendBuildingTool;
			if (tool != null)
			{
				this.BuildCursor3D(point, viewMap, tool);
				if (this.Cursor3D != null)
				{
					Vector3 position = this.Cursor3D.GetWorldPosition();
					position.z = this.levelZ;
					base.Draw3D(viewMap, position);
				}
			}
		}
		public Vector3 StartPoint
		{
			get
			{
				return this.startPoint;
			}
		}
	}
}
