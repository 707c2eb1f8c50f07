/*
 * Previews power items under the cursor during placement or moving, drawing 2D outlines and
 * exposing a hull that can be snapped. The constructors store the objects; meshes are cloned and
 * turned by a placing tool's angle, so the document objects are left unchanged. DrawLines2D builds
 * outlines only when the tool is a WallSnapMoveTool, scaling and rotating them to match that
 * tool's angle. It stores the first outline built for each 2D view in linesByViewMan and caches
 * single mesh representations per view and file in meshCache. OnAngleChanged then turns those
 * cached outlines and meshes by the change in angle instead of rebuilding them, or evicts
 * section-view entries so the next draw rebuilds them. GetCursorHull works only from lines that a
 * draw has already cached.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Collections;
using PowerPlacement;

namespace Torvolio.PlugIns.PowerPlan.Tools
{
	public class CursorPowerItem : CursorStandard, ISnapableCursor
	{
		protected SceneNodeList sceneNodes;
		protected BaseObjectCollList baseObjects = new BaseObjectCollList();
		/// <summary>
		/// Maps each ViewMan2D object to its outline in view coordinates; read by GetCursorHull and
		/// rotated or evicted by OnAngleChanged.
		/// </summary>
		protected Hashtable linesByViewMan = new Hashtable();
		/// <summary>
		/// Own copy of the reference point; it stays the zero vector when no refPoint is given.
		/// </summary>
		protected Vector3 referencePoint = new Vector3();
		protected Vector3 drawOrigin = new Vector3();
		/// <summary>
		/// View guid string to a dictionary of mesh file name to V2DMeshObject, exposed through
		/// MeshObjectCache.
		/// </summary>
		protected StringObjectDictionary meshCache = new StringObjectDictionary();

		public CursorPowerItem(Torvolio.CyCore.Tools.Tool tool, BaseObject baseObject, Vector3 refPoint) : base(tool, CyCore.Cursors.CursorStandard.CursorType.None)
		{
			if (baseObject == null)
			{
				throw new BaseArgumentNullException("baseObject");
			}
			BaseObject @object = baseObject;
			// Meshes are cloned only under a ToolPlaceObject, so the rotation by the tool's angle
			// applies to the copy; otherwise the original object is added as it is.
			if (@object is Torvolio.CyCore.Graphics3D.BMeshObject)
			{
				CyCore.Tools.ToolPlaceObject toolPlaceObject = tool as CyCore.Tools.ToolPlaceObject;
				if (toolPlaceObject != null)
				{
					double angle = toolPlaceObject.Angle;
					@object = (BaseObject)baseObject.Clone();
					if (!Util.NearZero(angle))
					{
						@object.Rotate(@object.Transformation.Matrix.Origin, Vector3.unitZ, angle, false);
					}
				}
			}
			baseObjects.Add(@object);
			if (refPoint != null)
			{
				referencePoint.CopyValuesFrom(refPoint);
			}
		}

		public CursorPowerItem(Torvolio.CyCore.Tools.Tool tool, Torvolio.CyCore.Collections.BaseObjectCollList baseObjects, Vector3 refPoint) : base(tool, CyCore.Cursors.CursorStandard.CursorType.None)
		{
			if (baseObjects == null)
			{
				throw new BaseArgumentNullException("baseObjects");
			}
			CyCore.Tools.ToolPlaceObject toolPlaceObject = tool as CyCore.Tools.ToolPlaceObject;
			// The angle is read once for all items; non-mesh items and all items under other tools
			// are added by reference.
			double angle = 0.0;
			if (toolPlaceObject != null)
			{
				angle = toolPlaceObject.Angle;
			}
			foreach (BaseObject item in baseObjects)
			{
				var o = item;
				BaseObject @object = o;
				if (toolPlaceObject != null && @object is Torvolio.CyCore.Graphics3D.BMeshObject)
				{
					@object = (BaseObject)o.Clone();
					if (!Util.NearZero(angle))
					{
						@object.Rotate(@object.Transformation.Matrix.Origin, Vector3.unitZ, angle, false);
					}
				}
				this.baseObjects.Add(@object);
			}
			if (refPoint != null)
			{
				referencePoint.CopyValuesFrom(refPoint);
			}
		}

		/// <summary>
		/// No 3D preview is drawn.
		/// </summary>
		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			// Outlines are drawn first, so the standard cursor appears on top of them.
			DrawLines2D(graphics, viewMap, point);
			base.Draw(graphics, viewMap, point);
		}

		public virtual void DrawLines2D(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			ViewMan2D viewMan2D = viewMap.ViewMan as ViewMan2D;
			if (viewMan2D == null)
			{
				return;
			}
			Line2List line2List = null;
			// Only a WallSnapMoveTool produces outlines; under any other tool nothing is drawn or
			// cached here.
			WallSnapMoveTool toolPlaceObject = Tool as WallSnapMoveTool;
			if (toolPlaceObject != null)
			{
				double angle = toolPlaceObject.Angle;
				string viewKey = viewMan2D.ViewManGuid.ToString();
				foreach (BaseObject item in baseObjects)
				{
					var baseObject = item;
					Line2List itemLines = null;
					var powerSymbol = baseObject as PowerSymbol;
					if (powerSymbol != null)
					{
						V2DObjectList v2DObjectList = powerSymbol.V2DObjects.Clone() as V2DObjectList;
						V2DBoundingBox boundingBox = v2DObjectList.GetBoundingBox();
						Matrix4 matrix = new Matrix4();
						// Same scaling as the move tool's footprint: drawing bounds are stretched
						// to Props width and height.
						matrix.InitScaled(powerSymbol.Props.Width / boundingBox.Width, powerSymbol.Props.Height / boundingBox.Height, 1.0);
						v2DObjectList.Transform(matrix);
						if (!Util.NearZero(angle))
						{
							Matrix4 matrix2 = new Matrix4();
							// Rotates by minus the angle, matching the orientation the move tool
							// gives the object.
							matrix2.InitAxisRotated(new Vector3(0.0, 0.0, 1.0), -angle);
							v2DObjectList.Transform(matrix2);
						}
						Line2List lines = v2DObjectList.GetLines();
						// Lines are shifted to where the world origin falls in view coordinates;
						// the shift is skipped when that is already zero.
						Vector2 vector = new Vector2(viewMan2D.WCtoViewManC(Vector3.zeroVector));
						if (!vector.NearEqual(Vector2.zeroVector))
						{
							Matrix4 matrix3 = Matrix4.Translation(vector.x, vector.y, 0.0);
							lines.Transform(matrix3);
						}
						itemLines = lines;
					}
					// Fallback for meshes or symbols with no lines: the view's own 2D
					// representation is used, else one is built from the visualization with the
					// inverse view transform; if that throws, the item contributes no lines.
					if (itemLines == null || itemLines.Count == 0)
					{
						if (baseObject is Torvolio.CyCore.Graphics3D.BMeshObject)
						{
							Torvolio.CyCore.Graphics3D.BMeshObject bMeshObject = baseObject as Torvolio.CyCore.Graphics3D.BMeshObject;
							V2DMeshObject v2DMeshObject = null;
							V2DObjectList v2DObjectList2 = bMeshObject.Get2DRep(viewMan2D);
							if (v2DObjectList2 != null && v2DObjectList2.Count > 0)
							{
								itemLines = v2DObjectList2.GetLines();
								// A mesh representation is cached only when it is the single entry
								// in the list.
								if (v2DObjectList2.Count == 1 && v2DObjectList2[0] is V2DMeshObject)
								{
									v2DMeshObject = (V2DMeshObject)v2DObjectList2[0];
								}
							}
							else
							{
								try
								{
									Matrix4 matrix4 = viewMan2D.Transform.Inverse();
									v2DMeshObject = new V2DMeshObject(bMeshObject.GetVisualizationObject(), tool.CurrentPoint, matrix4, CyGUI.Drawing.LineProperties.Default, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Snapable, viewMan2D.RepresentationFlags);
									itemLines = v2DMeshObject.GetLines();
								}
								catch
								{
									itemLines = null;
								}
							}
							if (meshCache != null && v2DMeshObject != null)
							{
								StringObjectPair stringObjectPair;
								var meshesByFile = default(StringObjectDictionary);
								// The per-view dictionary is created on first use; a later mesh
								// with the same file name replaces the cached entry, so each view
								// holds one mesh per file.
								if (!meshCache.ContainsKey(viewKey))
								{
									stringObjectPair = new StringObjectPair(viewMan2D.ViewManGuid.ToString(), new StringObjectDictionary());
									meshCache.Add(stringObjectPair);
								}
								else
								{
									int index = meshCache.IndexOfKey(viewKey);
									stringObjectPair = meshCache[index];
								}
								if (stringObjectPair.Value is StringObjectDictionary)
								{
									meshesByFile = (StringObjectDictionary)stringObjectPair.Value;
								}
								if (meshesByFile != null)
								{
									if (!meshesByFile.ContainsKey(bMeshObject.Filename))
									{
										var meshEntry = new StringObjectPair(bMeshObject.Filename, v2DMeshObject);
										meshesByFile.Add(meshEntry);
									}
									else
									{
										int index2 = meshesByFile.IndexOfKey(bMeshObject.Filename);
										if (index2 >= 0)
										{
											StringObjectPair stringObjectPair2 = meshesByFile[index2];
											stringObjectPair2.Value = v2DMeshObject;
										}
									}
								}
							}
						}
					}
					if (itemLines != null)
					{
						if (line2List == null)
						{
							// The first item's list becomes the accumulator and later items are
							// appended into it.
							line2List = itemLines;
						}
						else
						{
							line2List.AddRange(itemLines);
						}
					}
				}
				// Only the first outline per view is stored and later draws do not replace it,
				// which is why OnAngleChanged must rotate the stored lines itself.
				if (!linesByViewMan.ContainsKey(viewMan2D))
				{
					linesByViewMan.Add(viewMan2D, line2List);
				}
			}
			// The preview is drawn at the point plus the tool's ToggleOffset.
			Vector3 vector2 = point + tool.ToggleOffset;
			if (line2List != null)
			{
				DrawViewManLines2D(graphics, viewMap, vector2, line2List);
			}
		}

		/// <summary>
		/// Turns cached data by the change in angle instead of rebuilding; a change near zero does
		/// nothing.
		/// </summary>
		public void OnAngleChanged(double angle, double deltaAngle)
		{
			if (Util.NearZero(deltaAngle))
			{
				return;
			}
			try
			{
				Tool.Document.UpdateAllViews(ViewUpdateReason.BeforeAnything, null);
				if (visuObject != null)
				{
					// The visual object and cloned meshes are turned by the delta; meshRotated
					// marks that mesh-based caches are now stale.
					visuObject.TransformControl.RotateZ(deltaAngle);
				}
				bool meshRotated = false;
				foreach (BaseObject item in baseObjects)
				{
					var baseObject = item;
					if (baseObject is Torvolio.CyCore.Graphics3D.BMeshObject)
					{
						baseObject.Rotate(baseObject.Transformation.Matrix.Origin, Vector3.unitZ, deltaAngle, false);
						meshRotated = true;
					}
				}
				var list = new List<ViewMan>();
				foreach (object key in linesByViewMan.Keys)
				{
					var viewMan = key as ViewMan;
					if (viewMan != null)
					{
						// Section views with rotated meshes are queued for removal and lose their
						// mesh cache, so the next draw rebuilds them.
						if (meshRotated && viewMan is ViewManSection)
						{
							list.Add(viewMan);
							if (meshCache != null && meshCache.ContainsKey(viewMan.ViewManGuid.ToString()))
							{
								int index = meshCache.IndexOfKey(viewMan.ViewManGuid.ToString());
								if (index >= 0)
								{
									StringObjectPair item2 = meshCache[index];
									meshCache.Remove(item2);
								}
							}
						}
						else
						{
							// In top views the cached meshes turn by +delta, while their lines
							// below turn by -delta about the view origin.
							if (meshRotated && viewMan is ViewManTopView && meshCache != null && meshCache.ContainsKey(viewMan.ViewManGuid.ToString()))
							{
								var stringObjectDictionary = meshCache.GetByKey(viewMan.ViewManGuid.ToString()) as StringObjectDictionary;
								if (stringObjectDictionary != null)
								{
									foreach (object value in stringObjectDictionary.Values)
									{
										var v2DMeshObject = value as V2DMeshObject;
										if (v2DMeshObject != null)
										{
											var rotation = new Matrix4();
											rotation.InitAxisRotated(new Vector3(0.0, 0.0, 1.0), deltaAngle);
											v2DMeshObject.Transform(rotation);
										}
									}
								}
							}
							var line2List = linesByViewMan[key] as Line2List;
							if (line2List != null)
							{
								var viewMan2D = viewMan as ViewMan2D;
								if (viewMan2D != null)
								{
									Matrix4 matrix;
									if (viewMan is ViewManTopView)
									{
										matrix = new Matrix4();
										matrix.InitAxisRotated(new Vector3(0.0, 0.0, 1.0), -deltaAngle);
									}
									else
									{
										// Other 2D views turn about the view position of the world
										// origin: translate it to zero, rotate, translate back;
										// e.g. origin (10,5) stays fixed and everything else turns
										// around it.
										var rotation = new Matrix4();
										rotation.InitAxisRotated(new Vector3(0.0, 0.0, 1.0), -deltaAngle);
										Vector3 viewOrigin = viewMan2D.WCtoViewManC(Vector3.zeroVector);
										matrix = new Matrix4();
										matrix.PostTranslate(viewOrigin.Inverted());
										matrix.PostConcat(rotation);
										matrix.PostTranslate(viewOrigin);
									}
									line2List.Transform(matrix);
								}
							}
						}
					}
				}
				if (list.Count > 0)
				{
					// Removal is done after the key loop because the Hashtable cannot be changed
					// while its keys are enumerated.
					for (int i = list.Count - 1; i >= 0; i--)
					{
						linesByViewMan.Remove(list[i]);
					}
				}
				list.Clear();
				// Only the cursors are redrawn, with the rotated data.
				Tool.Document.UpdateAllViews(ViewUpdateReason.OnlyCursors, null);
			}
			catch (Exception e)
			{
				// Errors are logged and not rethrown, so a failed rotation leaves the caches
				// partly updated.
				Logging.Log(this, "OnAngleChanged", e, LoggingType.Error);
			}
		}

		public Vector3 ReferencePoint => referencePoint;

		public StringObjectDictionary MeshObjectCache => meshCache;

		private static bool SceneNodeHasSnapPointsRecursive(Torvolio.CyVisu.Public.ISceneNode sceneNode)
		{
			if (sceneNode == null)
			{
				return false;
			}
			if (sceneNode.HasSnapPoints)
			{
				return true;
			}
			for (int i = 0; i < sceneNode.ChildCount; i++)
			{
				if (SceneNodeHasSnapPointsRecursive(sceneNode.GetChild(i)))
				{
					return true;
				}
			}
			return false;
		}

		public IGeo3D GetCursorHull(Vector3 point, ViewMapGeo viewMap)
		{
			ViewMan2D viewMan2D = viewMap.ViewMan as ViewMan2D;
			if (viewMan2D == null)
			{
				return null;
			}
			// The Hashtable indexer yields null for a view that has not been drawn yet, so no hull
			// is returned.
			var line2List = linesByViewMan[viewMan2D] as Line2List;
			if (line2List != null)
			{
				// The hull of all outline points becomes a polygon, which is moved to the given
				// point.
				Poly3 poly = new Poly3(Poly2.ConvexHull(line2List));
				poly.Translate(point);
				return poly;
			}
			return null;
		}
	}
}
