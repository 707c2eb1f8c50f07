/*
 * Moves a single power symbol or mesh object and, while it is dragged, snaps power symbols to the
 * surrounding walls. The constructor collects the wall lines, the object's 2D footprint and the
 * collision providers once, or finishes and pops the tool at once when no AEC environment exists.
 * On each mouse update UpdateCurrentFields runs SnapToWalls with a fresh PlacementState, which may
 * rewrite the shared angle. MoveSelectedObjects then applies that last snap: it records the wall
 * segment, relinks neighbouring symbols, rotates by the angle and moves. CursorPowerItem reads the
 * same angle through Angle to draw a matching preview.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PlugIns.PowerPlan;

namespace PowerPlacement
{
	internal class WallSnapMoveTool : ToolMove
	{
		/// <summary>
		/// Passed by ref to SnapToWalls, which can overwrite it on every mouse update, and read by
		/// the cursor and by MoveSelectedObjects.
		/// </summary>
		private double angle;

		/// <summary>
		/// Wall lines are gathered once at construction, so walls changed during the drag are not
		/// seen by the snap.
		/// </summary>
		private readonly List<Line2List> mp_cornerl;

		/// <summary>
		/// Footprint in the object's local coordinates; it keeps its default value when the object
		/// is neither a mesh nor a PowerSymbol.
		/// </summary>
		private BBox2 mp_symbolbb;

		private readonly BaseObject mp_moveObject;

		private readonly BRoom mp_room;

		private List<ICollisionControlProvider> mp_collisionProviders;

		/// <summary>
		/// Holds only the result of the latest snap; it stays null until a snapping power symbol
		/// has had a mouse update.
		/// </summary>
		private PlacementState mp_placementState;

		public WallSnapMoveTool(Torvolio.CyCore.Document doc, BFoil foil, ToolMoveFlags toolMoveFlags, BaseObject moveObject) : base(doc, foil, toolMoveFlags)
		{
			// The tool finishes and pops itself (if the stack is not empty) before any field is
			// set, which is why the other overrides check the environment again before using those
			// fields.
			if (AECManager.GetEnvironment(doc) == null)
			{
				Finish(true);
				if (!doc.ToolStack.IsEmpty)
				{
					doc.ToolStack.Pop(Tool.Result.Cancel);
				}
				return;
			}
			mp_moveObject = moveObject;
			mp_cornerl = PowerSymbolPlaceTool.CollectWallLines(Document);
			BMeshObject bMeshObject = moveObject as BMeshObject;
			if (bMeshObject != null)
			{
				mp_symbolbb = new BBox2(new Vector2(bMeshObject.GetVisualizationObject().LocalBounds.BoxMin), new Vector2(bMeshObject.GetVisualizationObject().LocalBounds.BoxMax));
			}
			else if (moveObject is PowerSymbol powerSymbol)
			{
				mp_symbolbb = new BBox2(powerSymbol.V2DObjects.GetBoundingBox().min, powerSymbol.V2DObjects.GetBoundingBox().max);
				// Scales the drawing bounds to the symbol's nominal size, e.g. drawing width 2 and
				// Props.Width 0.5 give an x factor of 0.25.
				mp_symbolbb.Scale(new Vector2(powerSymbol.Props.Width / mp_symbolbb.Width, powerSymbol.Props.Height / mp_symbolbb.Height));
			}
			mp_collisionProviders = Document.FindBaseObjectsByType<ICollisionControlProvider>(false, null, true);
		}

		public double Angle
		{
			get
			{
				return angle;
			}
			set
			{
				angle = value;
			}
		}

		protected override void UpdateCurrentFields(IViewMapGeo newViewMap, int newMousePosX, int newMousePosY)
		{
			if (AECManager.GetEnvironment(document) == null)
			{
				Finish(true);
				return;
			}
			// Copy of the point from before the base update, kept so it can be restored and handed
			// to SnapToWalls as the previous position.
			var other = new Vector3(currentPoint);
			base.UpdateCurrentFields(newViewMap, newMousePosX, newMousePosY);
			if (mp_room != null && !mp_room.Contour.IsPointInside(new Vector2(currentPoint)))
			{
				currentPoint = other;
			}
			var powerSymbol = mp_moveObject as PowerSymbol;
			if (powerSymbol != null && ((PowerSymbolProperties)powerSymbol.Props).PlaceSettings != PowerItemPlaceSettings.SnapNowhere)
			{
				// A new state each update keeps a segment or neighbour found at an earlier cursor
				// position from reaching MoveSelectedObjects.
				mp_placementState = new PlacementState();
				PowerSymbolPlaceTool.SnapToWalls(this, mp_symbolbb, mp_cornerl, ref angle, mp_collisionProviders, mp_moveObject, mp_placementState, other);
			}
		}

		protected override void MoveSelectedObjects(Vector3 lastPos, bool undo = true)
		{
			if (AECManager.GetEnvironment(document) == null)
			{
				Finish(true);
				return;
			}
			try
			{
				if (transformableObjects.Count == 1)
				{
					// With no translation nothing is moved or rotated, but the finally block still
					// refreshes the views.
					if (Util.NearZero(translation.LengthSquared))
					{
						return;
					}
					if (WithReferencePoint)
					{
						// Reference-point path: the offset is relative to lastPos, constrained,
						// then applied, and the object is rotated about CurrentPoint by the angle.
						Vector3 other = new Vector3(translation - lastPos);
						var vector = new Vector3(transformableObjects[0].MutationOrigin + other);
						lastCurrentPoint.CopyValuesFrom(transformableObjects[0].MutationOrigin);
						transformableObjects[0].ToolConstraintStack.ConstrainPoint(this, ref vector);
						// The offset is recomputed because the constraint stack may have changed
						// the target.
						other = vector - transformableObjects[0].MutationOrigin;
						document.MoveObject(transformableObjects[0].TransformableObject, other, undo);
						document.RotateObject(transformableObjects[0].TransformableObject, CurrentPoint, Vector3.unitZ, angle, true);
						return;
					}
					var powerSymbol = mp_moveObject as PowerSymbol;
					if (powerSymbol != null)
					{
						if (mp_placementState?.RefSeg != null)
						{
							if (powerSymbol.WallInfo == null)
							{
								// A new WallInfo keeps the height from FixedPosition.z; an
								// existing one gets the snapped segment copied into it.
								powerSymbol.WallInfo = new PowerSymbolWallInfo(mp_placementState.RefSeg, powerSymbol.PowerProps.FixedPosition.z);
							}
							else
							{
								powerSymbol.WallInfo.Seg.CopyValuesFrom(mp_placementState.RefSeg);
							}
						}
						if (mp_placementState?.RefSymbol != null)
						{
							// A found neighbour is told about this symbol as New when the snap is
							// vertical and as Delete otherwise, at the snap index.
							mp_placementState.RefSymbol?.ChangeWallInfo(powerSymbol, mp_placementState.Vertical ? PowerSymbolChangeReason.New : PowerSymbolChangeReason.Delete, mp_placementState.Index);
						}
						else if (powerSymbol.WallInfo?.OtherSymbols.Count > 0)
						{
							// Without a new neighbour, every previously linked neighbour is told
							// to drop this symbol; ids that no longer resolve to a PowerSymbol are
							// skipped.
							for (int i = 0; i < powerSymbol.WallInfo.OtherSymbols.Count; i++)
							{
								var id = powerSymbol.WallInfo.OtherSymbols[i];
								var neighbour = Document.FindBaseObjectByGuid(id) as PowerSymbol;
								neighbour?.ChangeWallInfo(powerSymbol, PowerSymbolChangeReason.Delete, powerSymbol.WallInfo.Index);
							}
						}
						powerSymbol.IsPlaced = true;
					}
					var translate = new Vector3();
					var scale = new Vector3();
					var rotation = new Vector3();
					var shear = new Vector3();
					// The current z rotation is extracted so the turn below sets an absolute
					// orientation, e.g. current 0.3 and angle 0.5 give a turn of -0.8, ending at
					// -0.5.
					Matrix4.Decompose(mp_moveObject.Transformation.Matrix, translate, scale, rotation, shear);
					// The rotation is about the object's own translation and is done before the
					// move, so the object turns in place and is then translated.
					document.RotateObject(transformableObjects[0].TransformableObject, transformableObjects[0].TransformableObject.Transformation.ExtractTranslate(), Vector3.unitZ, 0.0 - angle - rotation.z, true);
					document.MoveObject(transformableObjects[0].TransformableObject, translation, undo);
					return;
				}
				// Several objects: no snapping or rotation; each target is constrained on its own
				// and all are moved in one call.
				var baseObjectCollList = new BaseObjectCollList(transformableObjects.Count);
				var offsets = new Vector3List(transformableObjects.Count);
				foreach (Torvolio.CyCore.Tools.MultiSelection.MultiSelectionModification transformableObject in transformableObjects)
				{
					var offset = new Vector3(translation);
					var target = transformableObject.MutationOrigin + offset;
					lastCurrentPoint.CopyValuesFrom(transformableObject.MutationOrigin);
					transformableObject.ToolConstraintStack.ConstrainPoint(this, ref target);
					offset = target - transformableObject.MutationOrigin;
					baseObjectCollList.Add(transformableObject.TransformableObject);
					offsets.Add(offset);
				}
				document.MoveObjects(baseObjectCollList, offsets, undo);
			}
			finally
			{
				// Runs on every exit, including the early returns, so views are always refreshed.
				UpdateAllViews(ViewUpdateReason.BeforeAnything);
			}
		}
	}
}
