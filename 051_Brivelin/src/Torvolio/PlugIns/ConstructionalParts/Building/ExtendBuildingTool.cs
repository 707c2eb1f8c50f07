/*
 * Lets the user pick a rectangle in the top view, then a reference point and a target point, and
 * moves the allowed building parts touched by the rectangle by the difference. TransferPoint steps
 * through the stages by point count. The third point closes the rectangle and collects hit
 * objects. The fourth makes those objects transparent and installs an ExtendBuildingCursor. The
 * fifth applies the move. The cursor calls UpdateTranslation while drawing, and ApplyTranslation
 * resets the points, hit list and cursor afterwards. Only points inside ChooseRect are moved, so a
 * part crossing its edge is stretched.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.ConstructionalParts.Properties;
using FenviVan.MelvaTix.Elements.Roof;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
	/// <summary>
	/// Structure for selecting constructional parts and moving it to a new location
	/// </summary>
	public class ExtendBuildingTool : ToolRectangle
	{
		private readonly bool showOptionsControl;
		/// <summary>
		/// Limits CollectHittedObjects to the current story, the current building or all buildings.
		/// </summary>
		private ExtendBuildingTool.ChooseType chooseType;
		private BaseObjectCollList hittedObjects = new BaseObjectCollList();
		private Poly3 chooseRect = new Poly3();
		private Vector3 translation = new Vector3();
		/// <summary>
		/// Lowest story level or foil working-plane z seen during collection; handed to the cursor
		/// as its drawing height.
		/// </summary>
		private double minLevel;
		private TypeList allowedTypes = new TypeList();
		public BaseObjectCollList HittedObjects
		{
			get
			{
				return this.hittedObjects;
			}
		}
		public Poly3 ChooseRect
		{
			get
			{
				return this.chooseRect;
			}
		}
		public Vector3 Translation
		{
			get
			{
				return this.translation;
			}
		}
		public override void SetStatusbarText()
		{
			// Once more than two points exist, the status bar prompts for the reference point and
			// shows the current point rounded to two decimals.
			if (this.Count>2)
			{
				Torvolio.CyCore.Application.StatusbarText = string.Format("{0} x: {1,6:F2}, y: {2,6:F2}, z: {3,6:F2}",new object[]
				{
					ResourceHelper.GetString("strExtendBuildingReferencePoint"),
					Util.Round(this.CurrentPoint.x,2),
					Util.Round(this.CurrentPoint.y,2),
					Util.Round(this.CurrentPoint.z,2)
				});
				return;
			}
			base.SetStatusbarText();
		}
		protected override Tool.Result TransferPoint(Vector3 point)
		{
			// Points are accepted only in a top view; any other view keeps the tool waiting and
			// does not pass the point on.
			if (!(this.startViewMap.ViewMan is ViewManTopView))
			{
				return Tool.Result.Wait;
			}
			Tool.Result result = base.TransferPoint(point);
			try
			{
				if (this.Count == 3)
				{
					this.chooseRect.Points.Clear();
					this.chooseRect.Points.AddRange(this.Points);
					// The fourth corner is Points[2] moved by the length of edge P0–P1 in the
					// direction from P1 to P0, at Points[2]'s height. With P0 (0,0), P1 (4,0) and
					// P2 (4,3), this gives (0,3) and closes the rectangle (0,0), (4,0), (4,3),
					// (0,3).
					Vector2 vector = new Vector2(this.Points[0] - this.Points[1]).Normalized();
					Vector2 vector2 = new Vector2(this.Points[2]);
					this.chooseRect.Points.Add(new Vector3(vector2.AddedToPoint(this.Points[0].GetDistanceTo(this.Points[1]), vector),this.Points[2].z));
					result = Tool.Result.Wait;
					this.CollectHittedObjects();
					// An empty selection cancels the tool instead of waiting for a reference
					// point.
					if (this.hittedObjects.Count == 0)
					{
						result = Tool.Result.Cancel;
					}
				}
				if (this.Count == 4)
				{
					// The fourth point is the reference point: hit parts turn transparent and the
					// moving cursor replaces the default one.
					this.SetTransparency(true);
					if (this.showOptionsControl)
					{
						this.optionsControl = new ToolExtendBuildingOptionsControl(this, false, false, true);
					}
					this.UpdateCursor();
					// The translation starts out at zero; the first call to UpdateTranslation
					// replaces it with a real offset.
					this.translation.CopyValuesFrom(new Vector3());
				}
				if (this.Count == 5)
				{
					// The fifth point is the target. Applying the move also resets the tool, and
					// Cancel ends it.
					this.ApplyTranslation();
					result = Tool.Result.Cancel;
				}
			}
			catch (BaseException)
			{
			}
			catch (Exception e)
			{
				// A BaseException is dropped without logging, while any other exception is logged.
				// In both cases the result set so far is returned.
				Logging.Log(this, "TransferPoint", e, LoggingType.Error);
			}
			return result;
		}
		public override Tool.Result OnMouseMove(object sender, System.Windows.Forms.MouseEventArgs e, IViewMapGeo viewMap)
		{
			Tool.Result result = base.OnMouseMove(sender, e, viewMap);
			// Before the reference point exists there is nothing to translate, so only the base
			// handling runs.
			if (this.Count <= 3 || this.Points[3] == null)
			{
				return result;
			}
			this.UpdateTranslation(this.CurrentPoint);
			if (this.optionsControl != null)
			{
				ToolExtendBuildingOptionsControl toolExtendBuildingOptionsControl = this.optionsControl as ToolExtendBuildingOptionsControl;
				if (toolExtendBuildingOptionsControl != null)
				{
					// The options control mirrors the live offset; dz stays 0 because
					// UpdateTranslation zeroes z.
					toolExtendBuildingOptionsControl.CurrentDX = this.translation.x;
					toolExtendBuildingOptionsControl.CurrentDY = this.translation.y;
					toolExtendBuildingOptionsControl.CurrentDZ = this.translation.z;
				}
			}
			return result;
		}
		/// <summary>
		/// A normal finish that the base reports as Cancel still applies the pending move. An
		/// aborted finish only restores opaque drawing of the hit parts.
		/// </summary>
		public override Tool.Result Finish(bool aborted)
		{
			Tool.Result result = base.Finish(aborted);
			if (!aborted)
			{
				if (result == Tool.Result.Cancel)
				{
					this.ApplyTranslation();
				}
			}
			if (aborted)
			{
				this.SetTransparency(false);
			}
			return result;
		}
		public void UpdateTranslation(Vector3 curPoint)
		{
			if (this.chooseRect == null)
			{
				return;
			}
			if (this.Points.Count <= 2)
			{
				return;
			}
			if (this.Points[3] == null)
			{
				return;
			}
			// The offset is pointer minus reference point plus ToggleOffset, flattened to z = 0 so
			// parts move only in plan. For example, reference (1,1,0), pointer (3,2,5) and a zero
			// ToggleOffset give (2,1,0).
			this.translation.CopyValuesFrom(curPoint - this.Points[3] + this.ToggleOffset);
			this.translation.z = 0.0;
		}
		private void ApplyTranslation()
		{
			// While an undo entry is open, no reshaping is done and the tool only resets its
			// state.
			if (base.document.DocUndoManager.CurrentEntry != null)
			{
				this.SetTransparency(false);
				this.hittedObjects.Clear();
				this.Points.Clear();
				this.Count = 0;
				this.UpdateCursor();
			}
			else
			{
				// View managers are disabled for the batch and re-enabled in finally only if this
				// call disabled them.
				bool flag = base.document.DisableAllViewMans(ViewManEnableToggleFlags.Cursor);
				try
				{
					BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
					List<BaseObjectEventDataReshaped> list = new List<BaseObjectEventDataReshaped>();
					foreach (IBaseObject iBaseObject in this.hittedObjects)
					{
						BaseObject baseObject = (BaseObject)iBaseObject;
						IReshapeable reshapeable = baseObject as IReshapeable;
						if (reshapeable != null)
						{
							IGeo3D geometricData = reshapeable.GeometricData;
							if (geometricData != null)
							{
								if (geometricData is Line3)
								{
									Line3 line = new Line3(geometricData as Line3);
									Line3 line2 = new Line3(line);
									// A line with both ends inside moves whole; otherwise only the
									// end inside moves, so the part stretches. A line with neither
									// end inside is still added with unchanged geometry.
									if (this.chooseRect.IsPointInside(line.p1, true, true) && this.chooseRect.IsPointInside(line.p2, true, true))
									{
										line2.Translate(this.translation);
									}
									else
									{
										if (this.chooseRect.IsPointInside(line.p1, true, true))
										{
											line2.p1.Translate(this.translation);
										}
										else
										{
											if (this.chooseRect.IsPointInside(line.p2, true, true))
											{
												line2.p2.Translate(this.translation);
											}
										}
									}
									baseObjectCollList.Add(baseObject);
									list.Add(new BaseObjectEventDataReshaped(line, line2));
								}
								else
								{
									if (geometricData is Poly3)
									{
										Poly3 poly = new Poly3(geometricData as Poly3);
										Poly3 poly2 = new Poly3(poly);
										// Each polygon vertex inside the rectangle moves by the
										// translation and the others stay, which reshapes the
										// polygon.
										for (int i = 0; i < poly.PointCount; i++)
										{
											Vector3 vector = poly.Points[i];
											if (this.chooseRect.IsPointInside(vector, true, true))
											{
												poly2.Points[i].Translate(this.translation);
											}
										}
										baseObjectCollList.Add(baseObject);
										list.Add(new BaseObjectEventDataReshaped(poly, poly2));
									}
									else
									{
										// A point geometry is moved without a rectangle test;
										// collection only kept point geometries lying inside the
										// rectangle.
										if (geometricData as Vector3 != null)
										{
											Vector3 vector2 = new Vector3(geometricData as Vector3);
											Vector3 vector3 = new Vector3(vector2);
											vector3.Translate(this.translation);
											baseObjectCollList.Add(baseObject);
											list.Add(new BaseObjectEventDataReshaped(vector2, vector3));
										}
									}
								}
							}
						}
					}
					// All old and new geometries go to the document in one ReshapeObjects call,
					// paired by index with the object list because both were filled in the same
					// order.
					base.document.ReshapeObjects(baseObjectCollList, list, true);
				}
				finally
				{
					// The reset runs even when reshaping throws. With Points cleared, UpdateCursor
					// restores the default cursor.
					this.SetTransparency(false);
					this.hittedObjects.Clear();
					this.Points.Clear();
					this.Count = 0;
					this.UpdateCursor();
					if (flag)
					{
						this.document.EnableAllViewMans(true);
					}
				}
			}
		}
		/// <summary>
		/// Fills hittedObjects with movable parts of an allowed type that have at least one point
		/// inside ChooseRect, and computes minLevel over the stories scanned.
		/// </summary>
		private void CollectHittedObjects()
		{
			if (this.chooseRect == null)
			{
				return;
			}
			if (this.chooseRect.PointCount <= 2)
			{
				return;
			}
			this.hittedObjects.Clear();
			BEnvironment environment = AECManager.GetEnvironment(this.document);
			if (environment == null)
			{
				return;
			}
			// minLevel starts at 10000 and is lowered by every scanned story level and foil plane
			// height. If no story is scanned it stays at 10000, and if the environment is missing
			// it keeps its previous value.
			this.minLevel = 10000.0;
			foreach (BBuilding bbuilding in environment.Buildings)
			{
				// Unless AllBuildings is chosen, only the current building is searched;
				// CurrentStory further limits the search to that building's current story.
				if (this.chooseType != ExtendBuildingTool.ChooseType.AllBuildings)
				{
					if (bbuilding != environment.CurrentBuilding)
					{
						continue;
					}
				}
				foreach (BStory bstory in bbuilding.Stories)
				{
					if (this.chooseType != ExtendBuildingTool.ChooseType.CurrentStory || bstory == bbuilding.CurrentStory)
					{
						this.minLevel = Util.Min(this.minLevel,(double)bstory.Level);
						foreach (IBaseObject iBaseObject in bstory.Foils.BaseObjectList)
						{
							BFoil bfoil = (BFoil)iBaseObject;
							this.minLevel = Util.Min(this.minLevel,bfoil.WorkingPlane.PlanePoint.z);
							foreach (IBaseObject iBaseObject2 in bfoil.BaseObjectList)
							{
								BaseObject baseObject = (BaseObject)iBaseObject2;
								if (this.allowedTypes.Contains(((object)baseObject).GetType()))
								{
									IReshapeable reshapeable = baseObject as IReshapeable;
									if (reshapeable != null)
									{
										if (reshapeable.IsModifiableBy(ReshapeModifications.Moving))
										{
											IGeo3D geometricData = reshapeable.GeometricData;
											if (geometricData != null)
											{
												Line3 line = geometricData as Line3;
												if (line != null)
												{
													if (this.chooseRect.IsPointInside(line.p1, true, true) || this.chooseRect.IsPointInside(line.p2, true, true))
													{
														this.hittedObjects.Add(baseObject);
													}
												}
												else
												{
													Poly3 poly = geometricData as Poly3;
													if (poly != null)
													{
														foreach (Vector3 vector in poly.Points)
														{
															if (this.chooseRect.IsPointInside(vector, true, true))
															{
																this.hittedObjects.Add(baseObject);
																// One vertex inside is enough; the break stops the
																// object being added once per vertex.
																break;
															}
														}
													}
													else
													{
														Vector3 vector2 = geometricData as Vector3;
														if (vector2 != null && this.chooseRect.IsPointInside(vector2, true, true))
														{
															this.hittedObjects.Add(baseObject);
														}
													}
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// Each constructional element is removed from the views and reinserted after its
		/// transparency flag changes, so the views redraw it with the new setting. Other hit
		/// objects are left alone.
		/// </summary>
		private void SetTransparency(bool makeTransparent)
		{
			bool flag = this.document.DisableAllViewMans(ViewManEnableToggleFlags.Cursor);
			try
			{
				foreach (IBaseObject iBaseObject in this.hittedObjects)
				{
					BaseObject baseObject = (BaseObject)iBaseObject;
					BConstructionalElement bconstructionalElement = baseObject as BConstructionalElement;
					if (bconstructionalElement != null)
					{
						this.document.ViewManRemove(baseObject,false);
						bconstructionalElement.TransparentVisualization = makeTransparent;
						this.document.ViewManInsert(baseObject,false);
					}
				}
			}
			finally
			{
				if (flag)
				{
					this.document.EnableAllViewMans(true);
				}
			}
		}
		/// <summary>
		/// Falls back to the default cursor until a reference point exists and something was hit.
		/// Otherwise it installs a new ExtendBuildingCursor at Points[3], drawn at minLevel,
		/// between two view updates.
		/// </summary>
		private void UpdateCursor()
		{
			if (this.Points.Count <= 3 || this.hittedObjects == null || this.hittedObjects.Count <= 0)
			{
				base.CreateDefaultCursor(false);
				return;
			}
			this.UpdateAllViews(ViewUpdateReason.Undefined);
			ExtendBuildingCursor cursor = new ExtendBuildingCursor(this,this.Points[3],this.minLevel);
			this.cursor = cursor;
			this.UpdateAllViews(ViewUpdateReason.RebuildCursor);
		}
		/// <summary>
		/// Create an instance of an ExtendBuildingTool object.
		/// </summary>
		/// <param name="viewMap">view, a tool belongs to</param>
		/// <param name="doc">document, containing the view</param>
		/// <param name="foil">Foil, a tool belongs to</param>
		/// <param name="undoText">Text of Undo/Redo command</param>
		/// <param name="cursor">cursor of the tool; a default cursor is created when null</param>
		/// <param name="exclusiveMode">defines exclusive mode</param>
		/// <param name="rectType">Type of Rectangle for selection</param>
		public ExtendBuildingTool(IViewMap viewMap, Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode, int nPoints, ToolRectangle.RectType rectType, bool showOptionsControl, ExtendBuildingTool.ChooseType chooseType) : base(doc, foil, undoText, cursor, exclusiveMode, nPoints, rectType)
		{
			// Exclusivity is set to None, whatever mode was passed to the base constructor.
			this.exclusivityMode = Tool.ExclusiveMode.None;
			this.allowedTypes.Add(typeof(BaseWall));
			this.allowedTypes.Add(typeof(BaseBearer));
			this.allowedTypes.Add(typeof(BaseRoofShape));
			this.allowedTypes.Add(typeof(BaseSupport));
			this.allowedTypes.Add(typeof(BaseChimney));
			this.allowedTypes.Add(typeof(BaseCeiling));
			this.showOptionsControl = showOptionsControl;
			this.chooseType = chooseType;
			if (cursor == null)
			{
				base.CreateDefaultCursor(false);
			}
			// TransferPoint checks this view map so that points are accepted only from a top view.
			this.startViewMap = viewMap;
		}
		public enum ChooseType
		{
			CurrentStory,
			CurrentBuilding,
			AllBuildings
		}
	}
}
