/*
 * Models an opening (door, window or cut-out) that sits in a wall, ceiling, stair or roof and cuts
 * a solid out of its parent. The opening keeps a local contour, a reference normal and a
 * transformation. ConstructSolidGeometry works out floor offsets, sweeps the contour into a local
 * solid with CreateOpeningSolid, assigns inside and outside materials, caches face polygons,
 * anchor points and measure lines, and then moves the solid into world space with
 * TransformOpeningSolid. Parent notifications first refresh parentDepth and the solidDeeper values
 * through OnParentChanged and then rebuild, or follow a reshaped wall line in OnParentReshaped.
 * The rest supplies quantities, top-view drawing helpers, wall measure lines, child-text
 * placement, mirroring and snapping, plus static helpers that read and write contours as file
 * chunks and swap doors for windows.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Controls;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools.MultiCopy;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// Base class of all openings (doors, windows, cut outs) inside walls, ceilings and roofs.
	/// </summary>
	[Serializable]
	[ClassVersion(CurrentClassVersion)]
	public abstract class BaseOpening : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IMeasureHeightProvider,
	                                    ICustomTaskProvider, IAreaProvider, IVolumeProvider, IChildTextProvider, ISnapable, IDifferentPasteable
	{
		#region Fields

		/// <summary>
		/// Single contour that ConstructSolidGeometry sweeps into the opening solid; it is scaled
		/// to Width and Height on each use. It must not be set together with contours, or
		/// ConstructSolidGeometry throws.
		/// </summary>
		protected BaseOpeningElementContour elementContour;
		protected V2DObjectList elementSymbol;
		/// <summary>
		/// Alternative contour list; when only this is set, ConstructSolidGeometry builds no solid
		/// but still refreshes anchor points and measure lines.
		/// </summary>
		protected BaseOpeningContourList contours;
		/// <summary>
		/// Direction the opening faces. It is horizontal for wall openings and ±Z for ceiling
		/// openings, and its horizontal angle drives the Z rotation of the transformation and of
		/// the solid.
		/// </summary>
		protected Vector3 refNormal;
		/// <summary>
		/// In-plane rotation applied to every contour polygon before it is raised into XZ, skipped
		/// when near zero; it is one of the two values serialized by this class.
		/// </summary>
		protected double refNormalRotation;
		/// <summary>
		/// Opening solid in world coordinates after ConstructSolidGeometry; Move and Rotate keep it
		/// in step with the transformation so it need not be rebuilt.
		/// </summary>
		protected Solid openingSolid;
		/// <summary>
		/// Face polygons taken from the solid before TransformOpeningSolid runs, so they are in the
		/// opening's local frame; GetOpeningPolys hands out copies.
		/// </summary>
		protected Poly3ExList openingPolys;
		/// <summary>
		/// Thickness of the parent across the opening as set by OnParentChanged; the local solid
		/// spans y from -parentDepth/2 to +parentDepth/2 before the solidDeeper extensions.
		/// </summary>
		protected double parentDepth;
		protected double parentHeight = DefaultParentHeight;
		/// <summary>
		/// Extra extrusion added past the inner face (-y) of the parent, for example the
		/// construction below a thin roof cladding.
		/// </summary>
		protected double solidDeeperInside;
		/// <summary>
		/// Extra extrusion added past the outer face (+y), for example the floor slab of the
		/// adjacent story above a ceiling opening.
		/// </summary>
		protected double solidDeeperOutside;
		/// <summary>
		/// Floor offset for this build: taken from the object properties, replaced by
		/// autoFloorOffset when automatic, and forced to 0 whenever a parapet height is set.
		/// </summary>
		protected double floorOffset;
		/// <summary>
		/// Drop level of the floor next to the wall relative to the story level; GetAutoText
		/// subtracts it when the finished sill height is shown.
		/// </summary>
		protected double autoFloorOffset;
		/// <summary>
		/// Cleared after reference reconstruction and after deserialization, set once
		/// OnReconstructSolidGeometry has rebuilt the solid.
		/// </summary>
		protected bool reconstructedSolidGeometry;
		/// <summary>
		/// When set, CreateOpeningSolid turns the sweep polygon by π about Z and reverses it;
		/// VisuObjectReverted reports the same flag.
		/// </summary>
		protected bool mirrorOpeningSolid;
		/// <summary>
		/// When set, the scaled contour is flipped with Flip(false, true) before any solid is built
		/// from it.
		/// </summary>
		protected bool flipOpeningContour;
		/// <summary>
		/// Shutter model loaded from file by UpdateShutter; it stays locked against disposal until
		/// the next reload replaces it.
		/// </summary>
		protected ISceneNode loadedShutter;
		protected ISceneNode foldSolid;
		/// <summary>
		/// Materials pulled out of the loaded shutter model; they are reused when the same file is
		/// loaded again and cleared when the file changes.
		/// </summary>
		protected MaterialList loadedShutterMaterials;
		protected int shutterMatID = -1;
		protected int foldMatID = -1;

		/// <summary>
		/// Written to ObjectVersion by the contour constructor and named in the ClassVersion
		/// attribute.
		/// </summary>
		private const int CurrentClassVersion = 10;
		private const double DefaultParentDepth = 0.3;
		/// <summary>
		/// Parent height used before a parent is known and whenever OnParentChanged resets its
		/// values.
		/// </summary>
		private const double DefaultParentHeight = 2.8;
		private const double DefaultTolerance = 0.01;
		/// <summary>
		/// Extra sweep depth used only by the plain rectangular case of CreateOpeningSolid; the
		/// other cases add DefaultOpeningExtrudeFaces.
		/// </summary>
		private const double DefaultSolidOverlap = 0.02;

		/// <summary>
		/// Rebuilt in place by UpdateAnchorPoints. The field is readonly, so the list instance
		/// handed out by AnchorPoints stays the same across rebuilds.
		/// </summary>
		private readonly Vector3List anchorPoints = new Vector3List();
		/// <summary>
		/// Rebuilt in place by UpdateMeasureIntersectionLines and handed out by
		/// MeasureIntersectionLines.
		/// </summary>
		private readonly Line3List measureIntersectionLines = new Line3List();
		/// <summary>
		/// Material IDs given to the two halves of the solid by AssignOpeningSolidMaterials; -1
		/// until SetOpeningSolidMaterialIDs is called.
		/// </summary>
		private int insideMaterialID = -1;
		private int outsideMaterialID = -1;
		/// <summary>
		/// Types this opening may snap to; InitializeSnapping fills it in every constructor.
		/// </summary>
		private List<Type> includeSnapTypes;
		/// <summary>
		/// Undo information from the last parent reshape that moved or removed this opening; a Move
		/// that creates its own undo entry clears it.
		/// </summary>
		private ReshapeMoveInfo reshapeUndoInfo;
		/// <summary>
		/// Prepared 2D shutter drawing; when present it is drawn instead of projecting the loaded
		/// shutter mesh.
		/// </summary>
		private V2DObjectList shutterRepresentation;
		/// <summary>
		/// Depth of folds or porch drawn in front of the opening, worked out in
		/// InsertOpeningFilling2DRep; GetAutoPosition pushes the sill text out by it.
		/// </summary>
		private double additionalElementsDepth;
		/// <summary>
		/// File the current shutter model came from, compared case-insensitively to decide whether
		/// the cached materials can be reused.
		/// </summary>
		private string loadedShutterFile;

		#endregion

		#region Abstract members

		/// <summary>
		/// Full width including rabbets; OpeningWidth subtracts the rabbets from it.
		/// </summary>
		public abstract double Width { get; set; }

		/// <summary>
		/// Full height including rabbets; OpeningHeight subtracts the top and bottom rabbets from
		/// it.
		/// </summary>
		public abstract double Height { get; set; }

		public abstract OpeningObjectProperties OpeningObjectProps { get; }

		#endregion

		#region Constructors

		/// <summary>
		/// Stores a clone of the contour and of the normal so that later edits by the caller do not
		/// reach this opening. Only this overload stamps ObjectVersion; a null transformation keeps
		/// the default one from the base class.
		/// </summary>
		public BaseOpening(Document doc, BaseOpeningElementContour contour, Transform3D transformation, Vector3 referenceNormal)
			: base(doc)
		{
			elementContour = contour != null ? (BaseOpeningElementContour) contour.Clone() : null;
			elementSymbol = null;
			contours = null;
			refNormal = (Vector3) referenceNormal.Clone();
			if (transformation != null)
			{
				this.transformation.CopyValuesFrom(transformation);
			}
			InitializeSnapping();
			ObjectVersion = CurrentClassVersion;
		}

		/// <summary>
		/// Contour-list variant. elementContour stays null, so ConstructSolidGeometry only
		/// refreshes anchors and measure lines and builds no solid.
		/// </summary>
		public BaseOpening(Document doc, BaseOpeningContourList contours, Transform3D transformation, Vector3 referenceNormal)
			: base(doc)
		{
			elementContour = null;
			elementSymbol = null;
			this.contours = contours != null ? contours.Copy() : null;
			refNormal = (Vector3) referenceNormal.Clone();
			if (transformation != null)
			{
				this.transformation.CopyValuesFrom(transformation);
			}
			InitializeSnapping();
		}

		/// <summary>
		/// Copies geometry and parent-derived values, including a cloned world-space solid. The
		/// mirror flag, material IDs, shutter state and the reconstructed flag keep their defaults,
		/// so the copy needs ConstructSolidGeometry before its solid reflects those settings.
		/// </summary>
		public BaseOpening(BaseOpening source)
			: base(source)
		{
			elementContour = source.elementContour != null ? (BaseOpeningElementContour) source.elementContour.Clone() : null;
			elementSymbol = source.elementSymbol != null ? (V2DObjectList) source.elementSymbol.Clone() : null;
			contours = source.contours != null ? source.contours.Copy() : null;
			refNormal = (Vector3) source.refNormal.Clone();
			refNormalRotation = source.refNormalRotation;
			openingSolid = source.openingSolid != null ? (Solid) source.openingSolid.Clone() : null;
			openingPolys = source.openingPolys != null ? source.openingPolys.Copy() : null;
			parentDepth = source.parentDepth;
			parentHeight = source.parentHeight;
			solidDeeperInside = source.solidDeeperInside;
			solidDeeperOutside = source.solidDeeperOutside;
			floorOffset = source.floorOffset;
			autoFloorOffset = source.autoFloorOffset;
			flipOpeningContour = source.flipOpeningContour;
			InitializeSnapping();
		}

		/// <summary>
		/// Reads the same two values that GetObjectData writes. Everything else is rebuilt later,
		/// and OnDeserializationFinished marks the solid as not yet reconstructed.
		/// </summary>
		protected BaseOpening(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			refNormal = (Vector3) info.GetValue("RefNormal", typeof(Vector3));
			refNormalRotation = (double) info.GetValue("RefNormalRotation", typeof(double));
			InitializeSnapping();
		}

		#endregion

		#region Overrides

		/// <summary>
		/// Appends the width and height, formatted with the unit at index 1 of the unit settings,
		/// in the form " (W x H)". Without that unit the base description is returned unchanged.
		/// </summary>
		public override string ItemDescription
		{
			get
			{
				Unit unit = Application.Settings.Unit.Units[1];
				if (unit != null)
				{
					return string.Format("{0} ({1} x {2})", base.ItemDescription, unit.FormatValue(Width, false), unit.FormatValue(Height, false));
				}
				return base.ItemDescription;
			}
		}

		/// <summary>
		/// For multi-copy this clears permission bits 2, 4, 8, 32, 128, 256 and 512 and then fills
		/// in the reference normal and the dimensions (Width, parentDepth, Height), so the copy
		/// tool lays copies out along the opening's own frame.
		/// </summary>
		public override void ModifyMutationOptions(Modifications modification, object options)
		{
			base.ModifyMutationOptions(modification, options);
			ToolMultiCopyOptions multiCopyOptions = options as ToolMultiCopyOptions;
			if (multiCopyOptions != null)
			{
				int permissions = (int) multiCopyOptions.Permissions;
				FlagSet.RemoveFlag(ref permissions, 2);
				FlagSet.RemoveFlag(ref permissions, 4);
				FlagSet.RemoveFlag(ref permissions, 8);
				FlagSet.RemoveFlag(ref permissions, 32);
				FlagSet.RemoveFlag(ref permissions, 128);
				FlagSet.RemoveFlag(ref permissions, 256);
				FlagSet.RemoveFlag(ref permissions, 512);
				multiCopyOptions.Permissions = (MultiCopyPermissionFlags) permissions;
				multiCopyOptions.UserNormal = new Vector3(refNormal);
				multiCopyOptions.UserDimensions = new Vector3(Width, parentDepth, Height);
			}
		}

		/// <summary>
		/// An opening whose normal points straight up or down, such as a ceiling opening, shows its
		/// element contour, moved by the transformation, as its top-view outline. Every other case
		/// and every other view manager falls back to the base outline.
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			if (viewMan == null || viewMan is ViewManTopView)
			{
				if (refNormal.NearEqual(Vector3.unitZ) || refNormal.NearEqual(Vector3.negativeUnitZ))
				{
					Poly2 poly = GetOpeningPoly2(OpeningContourType.Element);
					if (poly != null)
					{
						poly.Transform(transformation.Matrix);
						return poly;
					}
				}
			}
			return base.GetPoly2D(viewMan);
		}

		/// <summary>
		/// When the parent wall was pasted in the same batch, the opening keeps it. Otherwise
		/// ValidateParent looks for a wall under the opening, and parent data is refreshed only if
		/// a new wall was actually attached.
		/// </summary>
		public override void OnPastedObject(CopyObjectsEventArgs eventArgs)
		{
			base.OnPastedObject(eventArgs);
			bool validate = true;
			if (Parent is BaseWall)
			{
				foreach (IBaseObject pastedObject in eventArgs.Objects)
				{
					if ((object) pastedObject != this && (object) pastedObject == Parent)
					{
						validate = false;
						break;
					}
				}
			}
			if (validate && ValidateParent())
			{
				OnParentChanged();
			}
		}

		/// <summary>
		/// The solid is kept in world space, so it is translated along with the transformation. A
		/// move that writes its own undo entry makes any stored reshape undo information stale, so
		/// that information is dropped.
		/// </summary>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move(translation, createUndoEntry);
			if (createUndoEntry)
			{
				reshapeUndoInfo = null;
			}
			if (openingSolid != null)
			{
				openingSolid.Translate(translation);
			}
		}

		/// <summary>
		/// The normal is rotated only for rotations about +Z; rotating about any other axis moves
		/// the solid and the transformation but leaves refNormal as it was.
		/// </summary>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			if (openingSolid != null)
			{
				openingSolid.Rotate(center, axis, angle);
			}
			if (axis.NearEqual(Vector3.unitZ))
			{
				refNormal.Rotate(Vector3.zeroVector, axis, angle);
				refNormal.Normalize();
			}
		}

		/// <summary>
		/// Rebuilt references make the cached solid unreliable, so the flag is cleared until
		/// OnReconstructSolidGeometry runs.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			reconstructedSolidGeometry = false;
		}

		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();
			ConstructSolidGeometry();
			reconstructedSolidGeometry = true;
		}

		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();
			reconstructedSolidGeometry = false;
		}

		/// <summary>
		/// Uses the world-space opening solid when one exists; otherwise the base bounds apply, for
		/// example for contour-list openings.
		/// </summary>
		public override IBounds GetBounds()
		{
			if (openingSolid != null)
			{
				return openingSolid.GetBounds();
			}
			return base.GetBounds();
		}

		/// <summary>
		/// True as soon as any mutator reports its bounds touching the opening's bounds. Missing or
		/// empty bounds count as visible.
		/// </summary>
		public override bool IsInvisibleByMutator()
		{
			if (MutatorReferences != null)
			{
				IBounds bounds = GetBounds();
				if (bounds == null || bounds.Empty)
				{
					return false;
				}
				foreach (IMutatorObject mutator in MutatorReferences)
				{
					if (mutator.CheckBounds(bounds) != BoundsIntersectionType.None)
					{
						return true;
					}
				}
			}
			return false;
		}

		public override bool IsHandledByAECManagerIntersection()
		{
			return true;
		}

		/// <summary>
		/// Rebuild order matters: offsets first, then the local solid, materials and face polygons,
		/// then anchors and measure lines from the top-view polygon, and last the transform into
		/// world space. The face polygons are therefore taken in local coordinates.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			if (openingSolid != null)
			{
				openingSolid.Dispose();
				openingSolid = null;
			}

			OpeningObjectProperties openingObjectProps = OpeningObjectProps;
			floorOffset = openingObjectProps != null ? openingObjectProps.ElementFloorOffset : 0d;

			BaseWall wall = Parent as BaseWall;
			if (wall != null)
			{
				if (wall.Foil != null)
				{
					// Probe point 0.02 beyond the wall face on the side the normal points to, so
					// it lands on the floor outside the wall.
					Vector2 probePosition = new Vector2(transformation.ExtractTranslate() + refNormal*(0.5*wall.Thickness + 0.02));
					double dropLevel;
					try
					{
						dropLevel = wall.Foil.GetDropLevel(probePosition.x, probePosition.y);
						// Together with the subtraction below this gives autoFloorOffset = drop
						// level − story level; for example a story at 3.00 and a drop level of
						// 3.05 give 0.05.
						double planeOffset = wall.Foil.WorkingPlane.PlanePoint.z - (wall.ParentStory != null ? wall.ParentStory.Level : 0d);
						dropLevel += planeOffset;
					}
					catch
					{
						// If the foil cannot report a drop level, the working plane height is
						// used, which makes autoFloorOffset exactly 0.
						dropLevel = wall.Foil.WorkingPlane.PlanePoint.z;
					}
					autoFloorOffset = dropLevel - wall.Foil.WorkingPlane.PlanePoint.z;
				}
				else
				{
					autoFloorOffset = 0d;
				}

				if (openingObjectProps != null && openingObjectProps.AutoElementFloorOffset)
				{
					floorOffset = autoFloorOffset;
				}
			}
			else
			{
				autoFloorOffset = 0d;
			}

			// Missing object properties or a non-zero parapet height force floorOffset to 0,
			// overriding both the manual and the automatic value.
			if (openingObjectProps == null || !Util.NearZero(openingObjectProps.ParapetHeight))
			{
				floorOffset = 0d;
			}

			if (contours != null && elementContour != null)
			{
				throw new BaseInvalidOperationException("Use the opening element contour OR opening contours!");
			}

			// With no contour at all there is nothing to rebuild; the old solid is already
			// disposed, and anchors and measure lines keep their previous contents.
			if (elementContour == null && (contours == null || contours.Count < 1))
			{
				return;
			}

			if (elementContour != null)
			{
				// Built with overlap so the cut extends slightly past the parent faces; materials
				// are assigned while the solid is still in local coordinates, where the split
				// plane is a plain y value.
				openingSolid = CreateOpeningSolid(true);
				AssignOpeningSolidMaterials();
			}

			if (openingSolid != null)
			{
				openingPolys = openingSolid.FacesPolys();
			}

			UpdateAnchorPoints();
			UpdateMeasureIntersectionLines();
			TransformOpeningSolid(openingSolid);
		}

		/// <summary>
		/// When the opening reaches into the adjacent story, the walls there are updated too, so
		/// their cuts follow this opening.
		/// </summary>
		public override bool InitializeUpdate()
		{
			bool result = base.InitializeUpdate();
			BaseWall wall = Parent as BaseWall;
			if (wall == null)
			{
				return result;
			}

			if (AECManager.OpeningOverlapsStory(this, Foil))
			{
				BaseWallList adjacentWalls = wall.GetWallsFromAdjacentStory(this, true, true);
				if (adjacentWalls != null && adjacentWalls.Count > 0)
				{
					foreach (BaseWall adjacentWall in adjacentWalls)
					{
						AECManager.UpdateOneWall(adjacentWall, true);
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Reacts only to events whose sender is the parent, never while this object is updating
		/// itself, and never to events flagged Reactive.
		/// </summary>
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			if (updatingObject)
			{
				return;
			}

			if ((object) Parent != eventArgs.Sender)
			{
				return;
			}

			switch (eventArgs.Description)
			{
				case BaseObjectEventDescription.PropertiesChanged:
					if (!eventArgs.Reactive)
					{
						OnParentChanged();
						ConstructSolidGeometry();
					}
					return;

				// View managers are paused, and the opening is taken out of the views and put back
				// around the rebuild, so the views pick up the new geometry; the finally block
				// restores them even if the rebuild throws.
				case BaseObjectEventDescription.Modified:
					if (!eventArgs.Reactive)
					{
						bool enableViewMans = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
						try
						{
							Document.ViewManRemove(this, false);
							OnParentChanged();
							ConstructSolidGeometry();
							Document.ViewManInsert(this, false);
							FireBaseObjectModifiedEvent(BaseObjectEventDescription.Modified, null, true);
						}
						finally
						{
							if (enableViewMans)
							{
								Document.EnableAllViewMans(true);
							}
						}
					}
					return;

				case BaseObjectEventDescription.Reshaped:
					if (!eventArgs.Reactive)
					{
						OnParentReshaped(eventArgs);
					}
					return;
			}
		}

		#endregion

		#region Parent reshaping

		/// <summary>
		/// Follows the reshaped parent wall, moves the opening back into the wall or removes it.
		/// </summary>
		void OnParentReshaped(BaseObjectEventArgs eventArgs)
		{
			bool removeOpening = false;
			bool enableViewMans = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
			try
			{
				BaseObjectEventDataReshaped reshapeData = eventArgs.Data as BaseObjectEventDataReshaped;
				if (reshapeData == null)
				{
					return;
				}

				Line3 oldLine = reshapeData.oldGeo as Line3;
				Line3 newLine = reshapeData.newGeo as Line3;
				if (oldLine == null || newLine == null)
				{
					return;
				}

				objectDocument.ViewManRemove(this, false);

				Vector3 oldDirection = oldLine.p2 - oldLine.p1;
				Vector3 newDirection = newLine.p2 - newLine.p1;
				if (oldDirection.NearEqual(newDirection))
				{
					// Same direction: the wall only shifted, so the opening moves by the shift of
					// the start point without a separate undo entry.
					Move(newLine.p1 - oldLine.p1, false);
				}
				else
				{
					if (UseOldReshapeBehaviour)
					{
						// Old behaviour keeps the opening at the same line parameter on the new
						// line and at its old height, then rebuilds the normal and the
						// transformation from scratch.
						Vector3 position = transformation.ExtractTranslate();
						double lineParameter = 0.0;
						oldLine.OnLineSegment(position, 1e-05, ref lineParameter);
						Vector3 newPosition = newLine.CreateCollinearPointEx(lineParameter);
						newPosition.z = position.z;
						Vector2 normalPoint = new Vector2(position + refNormal*(0.5*parentDepth));
						Line2 oldLine2 = new Line2(oldLine);
						// The new normal is perpendicular to the new line; it is inverted when a
						// point half a depth along the old normal lay left of the old line, so the
						// opening keeps facing the same side.
						Vector3 normal = newDirection.CrossProduct(Vector3.unitZ);
						normal.Normalize();
						if (oldLine2.OnLeftSide(normalPoint))
						{
							normal.Invert();
						}
						refNormal.CopyValuesFrom(normal);
						transformation.Reset();
						transformation.RotateZ(RefNormalRotationZ);
						transformation.Move(newPosition);
					}
					else
					{
						Vector2 position = new Vector2(transformation.ExtractTranslate());
						Line2 newLine2 = new Line2(newLine);
						// Prompts when the centre left the new line or sits closer than half the
						// opening width to either end, where the opening would stick out of the
						// wall.
						if (!newLine2.OnLineSegment(position) || position.GetDistanceTo(newLine2.p1) < OpeningWidth/2d ||
						    position.GetDistanceTo(newLine2.p2) < OpeningWidth/2d)
						{
							RemoveOrMoveOpeningsDialog dialog = new RemoveOrMoveOpeningsDialog();
							dialog.ShowDialog(Application.MDIParent as System.Windows.Forms.IWin32Window);
							removeOpening = dialog.RemoveOnly;
							if (!removeOpening)
							{
								Vector2 targetPosition;
								if (position.GetDistanceTo(newLine2.p2) > position.GetDistanceTo(newLine2.p1))
								{
									targetPosition = newLine2.CreateCollinearPoint(OpeningWidth/2d);
								}
								else
								{
									targetPosition = newLine2.CreateCollinearPoint(newLine2.Length - OpeningWidth/2d);
								}

								// Saves the description and data of the running reshape entry,
								// records the move as its own entry, and then reopens a reshape
								// entry holding the parent, so undo sees the move and the reshape
								// separately.
								UndoRedoEntry reshapeEntry = new UndoRedoEntry(Document.DocUndoManager, UndoManager.UndoType.Reshape,
								                                               Document.DocUndoManager.CurrentEntry.Description,
								                                               Document.DocUndoManager.CurrentEntry.Data);
								Vector3 moveBy = new Vector3(targetPosition - position);
								Document.DocUndoManager.OpenEntry(UndoManager.UndoType.Move, GetTypeName(TypeNameCase.Normal), moveBy);
								Move(moveBy, true);
								Document.DocUndoManager.CloseEntry();
								Document.DocUndoManager.OpenEntry(UndoManager.UndoType.Reshape, reshapeEntry.Description, reshapeEntry.Data);
								Document.DocUndoManager.AddElement((BaseObject) Parent);
								Document.DocUndoManager.CloseEntry();
								// Stores the reverse move so the reshape can be undone.
								reshapeUndoInfo = new ReshapeMoveInfo(-moveBy, false);
							}
						}
					}

					if (!removeOpening)
					{
						ConstructSolidGeometry();
					}
				}

				// A removed opening is never put back into the view managers.
				if (!removeOpening)
				{
					objectDocument.ViewManInsert(this, false);
					FireBaseObjectModifiedEvent(BaseObjectEventDescription.Modified, null, true);
				}
				else if (Parent is BaseObject)
				{
					// Deletion is recorded only when the opening belongs to a foil, again by
					// splitting the running reshape entry into a delete entry and a new reshape
					// entry.
					if (Foil != null)
					{
						UndoRedoEntry reshapeEntry = new UndoRedoEntry(Document.DocUndoManager, UndoManager.UndoType.Reshape,
						                                               Document.DocUndoManager.CurrentEntry.Description,
						                                               Document.DocUndoManager.CurrentEntry.Data);
						Document.DocUndoManager.OpenEntry(UndoManager.UndoType.Delete, GetTypeName(TypeNameCase.Normal));
						Document.DocUndoManager.AddElement(this);
						Document.Remove(this, Torvolio.CyCore.Document.UndoMode.None, false, true);
						Document.DocUndoManager.CloseEntry();
						Document.DocUndoManager.OpenEntry(UndoManager.UndoType.Reshape, reshapeEntry.Description, reshapeEntry.Data);
						Document.DocUndoManager.AddElement((BaseObject) Parent);
						Document.DocUndoManager.CloseEntry();
					}

					// Keeps undo information already stored by an earlier move; the removal marker
					// is only written when none exists.
					if (reshapeUndoInfo == null)
					{
						reshapeUndoInfo = new ReshapeMoveInfo(null, true);
					}
				}
			}
			finally
			{
				if (enableViewMans)
				{
					Document.EnableAllViewMans(true);
				}
			}
		}

		#endregion

		#region Quantities

		/// <summary>
		/// Area of the scaled element contour. An optional first argument picks the contour type,
		/// and the rabbet is applied only on the side that carries it. Returns 0 when there is no
		/// element contour.
		/// </summary>
		public double GetArea(params object[] options)
		{
			OpeningContourType contourType = OpeningContourType.Element;
			if (options != null && options.Length != 0 && options[0] is OpeningContourType)
			{
				contourType = (OpeningContourType) options[0];
			}

			Poly2 poly = GetOpeningPoly2(contourType);
			if (poly != null)
			{
				return poly.Area;
			}
			return 0d;
		}

		/// <summary>
		/// Same contour choice as GetArea, returned as a formula result built from the polygon;
		/// null when there is no element contour.
		/// </summary>
		public AreaResult GetAreaResult(params object[] options)
		{
			OpeningContourType contourType = OpeningContourType.Element;
			if (options != null && options.Length != 0 && options[0] is OpeningContourType)
			{
				contourType = (OpeningContourType) options[0];
			}

			Poly2 poly = GetOpeningPoly2(contourType);
			if (poly != null)
			{
				return FormulaCreator.CreateAreaResult(new Poly3Ex(new Poly3(poly)));
			}
			return null;
		}

		/// <summary>
		/// Volume of a temporary solid built without overlap, so the extra cut margin is not
		/// counted; the solid is disposed after measuring.
		/// </summary>
		public double GetVolume(params object[] options)
		{
			Solid solid = CreateOpeningSolid(false);
			if (solid != null)
			{
				double volume = solid.Volume();
				solid.Dispose();
				return volume;
			}
			return 0d;
		}

		/// <summary>
		/// The solid passed to the formula creator is built without overlap and is not disposed
		/// here.
		/// </summary>
		public VolumeResult GetVolumeResult(params object[] options)
		{
			return FormulaCreator.CreateVolumeResult(CreateOpeningSolid(false));
		}

		#endregion

		#region Parent handling

		/// <summary>
		/// Derives parentDepth, parentHeight and the two solidDeeper values from the parent. Values
		/// are reset first, so a parent of an unknown type, or no parent at all, leaves the
		/// defaults with parentDepth set to arrowSize.
		/// </summary>
		public virtual void OnParentChanged()
		{
			parentDepth = arrowSize;
			parentHeight = DefaultParentHeight;
			solidDeeperInside = 0d;
			solidDeeperOutside = 0d;

			if (Parent == null)
			{
				return;
			}

			BaseWall wall = Parent as BaseWall;
			if (wall != null)
			{
				parentDepth = wall.Thickness;
				parentHeight = wall.Height;
			}

			BaseCeiling ceiling = null;
			Vector3 position = transformation.ExtractTranslate();

			// Inside a stair, the ceiling found at the opening's plan position on the stair's
			// story stands in for the parent.
			BaseStair stair = Parent as BaseStair;
			if (stair != null)
			{
				BStory stairStory = AECManager.GetStoryFromFoil(stair.Document, stair.Foil);
				if (stairStory != null && stairStory.Building != null)
				{
					ceiling = stairStory.Building.Environment.GetObjectAtPos(ObjectSearchScope.GivenObject, stairStory, typeof(BaseCeiling),
					                                                         new Vector2(position.x, position.y)) as BaseCeiling;
				}
			}

			if (ceiling == null)
			{
				ceiling = Parent as BaseCeiling;
			}

			// A ceiling gives depth and height equal to its thickness. A floor on the adjacent
			// story at the same plan position extends the cut outward by that floor's thickness.
			if (ceiling != null)
			{
				parentDepth = ceiling.Thickness;
				parentHeight = ceiling.Thickness;
				BStory ceilingStory = AECManager.GetStoryFromFoil(ceiling.Document, ceiling.Foil);
				if (ceilingStory != null && ceilingStory.Building != null)
				{
					BStory adjacentStory = ceilingStory.Building.GetAdjacentStory(ceilingStory, true);
					if (adjacentStory != null)
					{
						BaseFloor floor = ceilingStory.Building.Environment.GetObjectAtPos(ObjectSearchScope.GivenObject, adjacentStory, typeof(BaseFloor),
						                                                                   new Vector2(position.x, position.y)) as BaseFloor;
						if (floor != null)
						{
							solidDeeperOutside = floor.FloorProps.Thickness;
						}
					}
				}
			}

			// For a roof, the thinner of cladding and construction sets a symmetric parentDepth,
			// and the rest of the thicker layer is added on its own side.
			BaseRoof roof = Parent as BaseRoof;
			if (roof != null)
			{
				double claddingThickness = roof.RoofProps.CladdingProps.CladdingThickness;
				double constructionThickness = roof.RoofProps.DefaultCrease.ConstructionThickness;
				BStory roofStory = AECManager.GetStoryFromFoil(objectDocument, objectFoilGuid);
				if (roofStory != null && roofStory.Building != null)
				{
					BaseInternalCladding internalCladding = roofStory.Building.Environment.GetObjectAtPos(ObjectSearchScope.GivenObject, roofStory,
					                                                                                       typeof(BaseInternalCladding),
					                                                                                       new Vector2(position.x, position.y)) as BaseInternalCladding;
					if (internalCladding != null)
					{
						// An internal cladding below the roof at this position replaces the
						// construction thickness with rafter height plus cladding thickness.
						constructionThickness = roof.RoofProps.DefaultCrease.Rafter.Height + internalCladding.Thickness;
					}
				}

				// Example: cladding 0.05 and construction 0.20 give parentDepth 0.10 and
				// solidDeeperInside 0.15, so Depth is 0.25, the sum of both layers.
				if (claddingThickness < constructionThickness)
				{
					parentDepth = 2d*claddingThickness;
					solidDeeperInside = constructionThickness - claddingThickness;
					return;
				}

				// Example: cladding 0.30 and construction 0.20 give parentDepth 0.40 and
				// solidDeeperOutside 0.10, so Depth is 0.50.
				parentDepth = 2d*constructionThickness;
				solidDeeperOutside = claddingThickness - constructionThickness;
			}
		}

		/// <summary>
		/// Plane through the opening's origin with the reference normal as its normal.
		/// </summary>
		public Torvolio.CyMath.Plane GetRefPlane()
		{
			Vector3 position = transformation.ExtractTranslate();
			return new Torvolio.CyMath.Plane(refNormal, position);
		}

		public void SetOpeningSolidMaterialIDs(int insideMaterialID, int outsideMaterialID)
		{
			this.insideMaterialID = insideMaterialID;
			this.outsideMaterialID = outsideMaterialID;
		}

		/// <summary>
		/// True when the foot of the perpendicular from the opening's plan origin lies on the
		/// segment. Zero-length segments and front or rear faces (the wall ends) never count.
		/// </summary>
		public bool IsInsideWallSegment(WallSegment wallSegment)
		{
			if (wallSegment == null || Util.NearZero(wallSegment.Length))
			{
				return false;
			}

			if (wallSegment.WallSide.Location == WallFaceLocation.Front || wallSegment.WallSide.Location == WallFaceLocation.Rear)
			{
				return false;
			}

			Vector2 origin = new Vector2(transformation.Matrix.Origin);
			Vector2 perpendicularPoint = wallSegment.PerpendicularPoint(origin);
			return wallSegment.OnLineSegment(perpendicularPoint);
		}

		#endregion

		#region Geometry

		/// <summary>
		/// Plan outline in the opening's local XY frame: x runs across the width, y runs from the
		/// inner face at -parentDepth/2 to the outer face at +parentDepth/2. Returns an empty
		/// polygon when there are no opening properties.
		/// </summary>
		public virtual Poly3 GetTopViewPoly()
		{
			BaseOpeningProperties openingProps = OpeningProps;
			Poly3 topViewPoly = new Poly3();
			if (openingProps == null)
			{
				return topViewPoly;
			}

			double left = -0.5*Width;
			double right = 0.5*Width;
			// A contour that records its parent's original size supplies the x range from its own
			// bounding box instead of the symmetric ±Width/2.
			BBox2 contourBox = elementContour?.GetPolygon()?.GetBBox();
			if (contourBox != null && !elementContour.ParentOrigSize.NearEqual(Vector3.zeroVector))
			{
				left = contourBox.min.x;
				right = contourBox.max.x;
			}

			switch (openingProps.RabbetType)
			{
				// Full width up to the rabbet line, narrowed by the rabbets in the outer band.
				// Example with width 1.0, depth 0.3, rabbets 0.05 and rabbet depth 0.1: the
				// outline narrows to x ±0.45 for y above 0.05.
				case RabbetType.Inside:
					topViewPoly.Points.Add(new Vector3(left, -0.5*parentDepth, 0d));
					topViewPoly.Points.Add(new Vector3(right, -0.5*parentDepth, 0d));
					topViewPoly.Points.Add(new Vector3(right, 0.5*parentDepth - openingProps.RabbetDepth, 0d));
					topViewPoly.Points.Add(new Vector3(right - openingProps.RabbetRight, 0.5*parentDepth - openingProps.RabbetDepth, 0d));
					topViewPoly.Points.Add(new Vector3(right - openingProps.RabbetRight, 0.5*parentDepth, 0d));
					topViewPoly.Points.Add(new Vector3(left + openingProps.RabbetLeft, 0.5*parentDepth, 0d));
					topViewPoly.Points.Add(new Vector3(left + openingProps.RabbetLeft, 0.5*parentDepth - openingProps.RabbetDepth, 0d));
					topViewPoly.Points.Add(new Vector3(left, 0.5*parentDepth - openingProps.RabbetDepth, 0d));
					break;

				// Mirror image of the inside case: the narrow part runs from the inner face up to
				// the rabbet line, and the full width lies in the outer band.
				case RabbetType.Outside:
					topViewPoly.Points.Add(new Vector3(left + openingProps.RabbetLeft, -0.5*parentDepth, 0d));
					topViewPoly.Points.Add(new Vector3(right - openingProps.RabbetRight, -0.5*parentDepth, 0d));
					topViewPoly.Points.Add(new Vector3(right - openingProps.RabbetRight, 0.5*parentDepth - openingProps.RabbetDepth, 0d));
					topViewPoly.Points.Add(new Vector3(right, 0.5*parentDepth - openingProps.RabbetDepth, 0d));
					topViewPoly.Points.Add(new Vector3(right, 0.5*parentDepth, 0d));
					topViewPoly.Points.Add(new Vector3(left, 0.5*parentDepth, 0d));
					topViewPoly.Points.Add(new Vector3(left, 0.5*parentDepth - openingProps.RabbetDepth, 0d));
					topViewPoly.Points.Add(new Vector3(left + openingProps.RabbetLeft, 0.5*parentDepth - openingProps.RabbetDepth, 0d));
					break;

				default:
					topViewPoly.Points.Add(new Vector3(left, -0.5*parentDepth, 0d));
					topViewPoly.Points.Add(new Vector3(right, -0.5*parentDepth, 0d));
					topViewPoly.Points.Add(new Vector3(right, 0.5*parentDepth, 0d));
					topViewPoly.Points.Add(new Vector3(left, 0.5*parentDepth, 0d));
					break;
			}

			topViewPoly.Closed = true;
			openingProps.ApplyMitreToTopViewPoly(topViewPoly);
			return topViewPoly;
		}

		/// <summary>
		/// Returns a copy so callers cannot change the cached local face polygons; null before a
		/// solid has been built.
		/// </summary>
		public Poly3ExList GetOpeningPolys()
		{
			if (openingPolys != null)
			{
				return openingPolys.Copy();
			}
			return null;
		}

		/// <summary>
		/// Works on a scaled clone so the stored contour keeps its original size. Winding is
		/// cleared before any rabbet is applied.
		/// </summary>
		public Poly2 GetOpeningPoly2(OpeningContourType contourType)
		{
			if (elementContour == null)
			{
				return null;
			}

			BaseOpeningElementContour scaledContour = (BaseOpeningElementContour) elementContour.Clone();
			ScaleElementContour(scaledContour);
			Poly2 poly = scaledContour.GetPolygon();
			poly.Winding = Util.WindingRule.Undefined;

			BaseOpeningProperties openingProps = OpeningProps;
			switch (contourType)
			{
				// The rabbet narrows the side it is cut into: the inside contour for an outside
				// rabbet and the outside contour for an inside rabbet. Element and the other
				// contour types stay unchanged.
				case OpeningContourType.Inside:
					if (openingProps != null && openingProps.RabbetType == RabbetType.Outside)
					{
						openingProps.ApplyRabbet(poly);
					}
					break;

				case OpeningContourType.Outside:
					if (openingProps != null && openingProps.RabbetType == RabbetType.Inside)
					{
						openingProps.ApplyRabbet(poly);
					}
					break;
			}

			if (!Util.NearZero(refNormalRotation))
			{
				poly.Rotate(refNormalRotation);
			}
			return poly;
		}

		/// <summary>
		/// Raised into the XZ plane, the same plane CreateOpeningSolid sweeps from.
		/// </summary>
		public Poly3 GetOpeningPoly3(OpeningContourType contourType)
		{
			Poly2 poly = GetOpeningPoly2(contourType);
			if (poly == null)
			{
				return null;
			}
			return poly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
		}

		/// <summary>
		/// Inside niche depth is what remains of the parent behind the rabbet and the element. For
		/// example, depth 0.3, rabbet 0.1 and element 0.07 give 0.13 plus solidDeeperInside. The
		/// outside niche is the rabbet depth plus solidDeeperOutside.
		/// </summary>
		public virtual double GetNicheDepth(bool inside)
		{
			BaseOpeningProperties openingProps = OpeningProps;
			if (openingProps == null)
			{
				return 0d;
			}

			double elementThickness = 0d;
			if (elementContour != null)
			{
				elementThickness = elementContour.ElementThickness;
			}

			if (inside)
			{
				return parentDepth - openingProps.RabbetDepth - elementThickness + solidDeeperInside;
			}
			return openingProps.RabbetDepth + solidDeeperOutside;
		}

		/// <summary>
		/// Cuts the top-view outline down to the niche on one side of the element and optionally
		/// pushes its face edge outwards. Returns null when the niche has no depth on that side.
		/// </summary>
		public virtual Poly3 GetNichePolygon(bool inside, bool extrudeBoundingEdge, double additionalBoundingEdgeMovement)
		{
			BaseOpeningProperties openingProps = OpeningProps;
			double rabbetDepth = 0d;
			if (openingProps != null)
			{
				rabbetDepth = openingProps.RabbetDepth;
			}
			else
			{
				// Cut-outs without opening properties use their own depth as the rabbet depth,
				// negated for the inside niche.
				BaseCutOut cutOut = this as BaseCutOut;
				if (cutOut != null)
				{
					rabbetDepth = inside ? -cutOut.Depth : cutOut.Depth;
				}
			}

			double elementThickness = 0d;
			if (elementContour != null)
			{
				elementThickness = elementContour.ElementThickness;
			}

			Poly2 nichePoly = new Poly2(GetTopViewPoly(), Util.AxisType.Z);
			Poly2 clipPoly = new Poly2();
			if (inside)
			{
				// The inside niche ends at the back of the element. If that line reaches the inner
				// face or lies beyond it, no clip polygon is built and null is returned.
				double y = 0.5*parentDepth - rabbetDepth - elementThickness;
				if (y > -0.5*parentDepth)
				{
					clipPoly.Points.Add(new Vector2(Width, y));
					clipPoly.Points.Add(new Vector2(-Width, y));
					// The clip band spans ±Width, twice the outline's nominal width, so only the y
					// limit cuts anything.
					clipPoly.Points.Add(new Vector2(-Width, y - parentDepth));
					clipPoly.Points.Add(new Vector2(Width, y - parentDepth));
				}
			}
			else
			{
				// Outside niche starts at the rabbet line; a zero rabbet puts it on the outer face
				// and yields null.
				double y = 0.5*parentDepth - rabbetDepth;
				if (y < 0.5*parentDepth)
				{
					clipPoly.Points.Add(new Vector2(-Width, y));
					clipPoly.Points.Add(new Vector2(Width, y));
					clipPoly.Points.Add(new Vector2(Width, y + parentDepth));
					clipPoly.Points.Add(new Vector2(-Width, y + parentDepth));
				}
			}

			if (clipPoly.PointCount == 0)
			{
				return null;
			}

			Poly2List clipped = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, nichePoly, clipPoly);
			if (clipped != null && clipped.Count >= 1)
			{
				// Only the first piece of the intersection is kept.
				nichePoly.CopyValuesFrom(clipped[0]);
			}

			if (extrudeBoundingEdge || !Util.NearZero(additionalBoundingEdgeMovement) ||
			    (inside && !Util.NearZero(solidDeeperInside) || !inside && !Util.NearZero(solidDeeperOutside)))
			{
				int boundingEdgeIndex = -1;
				// The face edge is the edge lying exactly on the parent face of the chosen side;
				// when none matches, nothing is moved.
				double boundingY = inside ? -0.5*parentDepth : 0.5*parentDepth;
				Line2 edge = new Line2();
				for (int index = 0; index < nichePoly.EdgeCount; index++)
				{
					nichePoly.GetEdge(index, edge);
					if (Util.NearEqual(edge.p1.y, boundingY) && Util.NearEqual(edge.p2.y, boundingY))
					{
						boundingEdgeIndex = index;
						break;
					}
				}

				if (boundingEdgeIndex >= 0)
				{
					// Total push is the solidDeeper value of that side, plus
					// DefaultOpeningExtrudeFaces when extruding, plus the extra movement asked
					// for.
					double movement = inside ? solidDeeperInside : solidDeeperOutside;
					if (extrudeBoundingEdge)
					{
						movement += DefaultOpeningExtrudeFaces;
					}
					movement += additionalBoundingEdgeMovement;
					nichePoly.MoveEdgeParallel(boundingEdgeIndex, movement);
				}
			}

			return new Poly3(nichePoly);
		}

		/// <summary>
		/// Sweeps the niche outline up by Height and lowers it by half, so the solid is centred on
		/// the opening's origin like the opening itself.
		/// </summary>
		public virtual Solid GetNicheSolid(bool inside, bool extrudeBoundingEdge, double additionalBoundingEdgeMovement)
		{
			Poly3 nichePoly = GetNichePolygon(inside, extrudeBoundingEdge, additionalBoundingEdgeMovement);
			if (nichePoly == null || !nichePoly.IsValid)
			{
				return null;
			}

			Solid nicheSolid = new Solid();
			nicheSolid.Sweep(nichePoly, Vector3.unitZ*Height);
			nicheSolid.Translate(0d, 0d, -0.5*Height);
			return nicheSolid;
		}

		/// <summary>
		/// Returns the two measure texts parented to this opening, in the order they appear on the
		/// foil. Finding fewer than two gives null, and scanning stops at the second match.
		/// </summary>
		public BOpeningMeasureText[] FindOpeningMeasureText()
		{
			if (objectFoil == null)
			{
				return null;
			}

			BOpeningMeasureText[] measureTexts = new BOpeningMeasureText[2];
			int count = 0;
			foreach (IBaseObject baseObject in objectFoil.BaseObjectList)
			{
				BOpeningMeasureText measureText = baseObject as BOpeningMeasureText;
				if (measureText != null)
				{
					if ((object) measureText.Parent == this)
					{
						measureTexts[count++] = measureText;
					}
					if (count == 2)
					{
						return measureTexts;
					}
				}
			}
			return null;
		}

		#endregion

		#region Properties

		public bool UseOldReshapeBehaviour { get; set; }

		public BaseOpeningElementContour ElementContour
		{
			get { return elementContour; }
		}

		public BaseOpeningContourList Contours
		{
			get { return contours; }
		}

		public Vector3 RefNormal
		{
			get { return refNormal; }
		}

		public double RefNormalRotation
		{
			get { return refNormalRotation; }
		}

		public double RefNormalRotationXY
		{
			get { return GetNormalRotationXY(refNormal); }
		}

		public double RefNormalRotationZ
		{
			get { return GetNormalRotationZ(refNormal); }
		}

		/// <summary>
		/// Turns the local frame onto the normal: tilt about X by the normal's elevation, then turn
		/// about Z by the signed angle from +Y to its horizontal part. A vertical normal returns a
		/// default-constructed matrix.
		/// </summary>
		public Matrix4 RefNormalRotationMatrix
		{
			get
			{
				if (Util.NearEqual(refNormal.z, 1d) || Util.NearEqual(refNormal.z, -1d))
				{
					return new Matrix4();
				}

				Vector3 horizontalNormal = new Vector3(refNormal.x, refNormal.y, 0d);
				horizontalNormal.Normalize();
				double angleZ = horizontalNormal.GetAngleTo(Vector3.unitY);
				// GetAngleTo gives an unsigned angle, so the sign is taken from the x component.
				if (horizontalNormal.x < 0d)
				{
					angleZ *= -1d;
				}

				Matrix4 matrix = Matrix4.RotationX(horizontalNormal.GetAngleTo(refNormal));
				matrix.PostConcat(Matrix4.RotationZ(angleZ));
				return matrix;
			}
		}

		/// <summary>
		/// A missing parent or a wall without usable inner-side segments counts as pointing inside;
		/// for a ceiling only a normal of exactly +Z counts as pointing outside.
		/// </summary>
		public bool RefNormalPointsInside
		{
			get
			{
				if (Parent == null)
				{
					return true;
				}

				if (Parent is BaseCeiling)
				{
					return !refNormal.NearEqual(Vector3.unitZ);
				}

				BaseWall wall = Parent as BaseWall;
				if (wall != null)
				{
					WallSide innerSide = wall.GetInnerWallSide();
					if (innerSide == null || innerSide.Segments.Count == 0)
					{
						return true;
					}
					return refNormal.NearEqual(innerSide.GetNormal());
				}
				return true;
			}
		}

		public Solid OpeningSolid
		{
			get { return openingSolid; }
		}

		public virtual BaseOpeningProperties OpeningProps
		{
			get { return objectProps.GetTypedObject(typeof(BaseOpeningProperties)) as BaseOpeningProperties; }
		}

		/// <summary>
		/// Total thickness of the cut, as used by CreateOpeningSolid's plain case: the parent depth
		/// plus both extensions.
		/// </summary>
		public virtual double Depth
		{
			get { return parentDepth + solidDeeperInside + solidDeeperOutside; }
		}

		/// <summary>
		/// Clear width between rabbets: Width 1.0 with rabbets of 0.05 on each side gives 0.90. The
		/// setter adds the rabbets back, so OpeningWidth = 0.9 stores Width 1.0.
		/// </summary>
		public double OpeningWidth
		{
			get
			{
				BaseOpeningProperties openingProps = OpeningProps;
				if (openingProps != null && openingProps.RabbetType != RabbetType.None)
				{
					return Width - openingProps.RabbetLeft - openingProps.RabbetRight;
				}
				return Width;
			}
			set
			{
				BaseOpeningProperties openingProps = OpeningProps;
				if (openingProps != null && openingProps.RabbetType != RabbetType.None)
				{
					Width = value + openingProps.RabbetLeft + openingProps.RabbetRight;
					return;
				}
				Width = value;
			}
		}

		/// <summary>
		/// Height counterpart of OpeningWidth, using the top and bottom rabbets.
		/// </summary>
		public double OpeningHeight
		{
			get
			{
				BaseOpeningProperties openingProps = OpeningProps;
				if (openingProps != null && openingProps.RabbetType != RabbetType.None)
				{
					return Height - openingProps.RabbetTop - openingProps.RabbetBottom;
				}
				return Height;
			}
			set
			{
				BaseOpeningProperties openingProps = OpeningProps;
				if (openingProps != null && openingProps.RabbetType != RabbetType.None)
				{
					Height = value + openingProps.RabbetTop + openingProps.RabbetBottom;
					return;
				}
				Height = value;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strAddtionalOpeningElementsProps", AssignablePropertyType.Default)]
		public AdditionalElementsProperties AdditionalElementsProps
		{
			get { return Properties.GetTypedObject(typeof(AdditionalElementsProperties)) as AdditionalElementsProperties; }
		}

		internal double ParentDepth
		{
			get { return parentDepth; }
		}

		internal double SolidDeeperInside
		{
			get { return solidDeeperInside; }
		}

		internal double SolidDeeperOutside
		{
			get { return solidDeeperOutside; }
		}

		#endregion

		#region Serialization

		/// <summary>
		/// Only the normal and its rotation are written here; they must match the names read in the
		/// serialization constructor.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("RefNormal", refNormal);
			info.AddValue("RefNormalRotation", refNormalRotation);
		}

		#endregion

		#region Anchor points and measuring

		public Vector3List AnchorPoints
		{
			get { return anchorPoints; }
		}

		public bool IsObjectContainer
		{
			get { return false; }
		}

		public Line3List MeasureIntersectionLines
		{
			get { return measureIntersectionLines; }
		}

		/// <summary>
		/// Height shown by measuring is the clear height between top and bottom rabbets.
		/// </summary>
		public virtual double MeasureHeight
		{
			get { return OpeningHeight; }
		}

		/// <summary>
		/// Adds toggle points at both width edges and, where a rabbet exists, at the rabbet step.
		/// Which rabbet sits on which edge swaps with the normal's side. Zero width yields no
		/// points and false.
		/// </summary>
		public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
		{
			double width = Width;
			if (Util.NearZero(width))
			{
				return false;
			}

			BaseOpeningProperties openingProps = OpeningProps;
			bool pointsInside = RefNormalPointsInside;

			toggleOffsets.Add(new Vector3(-0.5*width, 0d, 0d));
			if (openingProps != null && openingProps.RabbetType != RabbetType.None)
			{
				if (pointsInside && !Util.NearZero(openingProps.RabbetRight))
				{
					toggleOffsets.Add(new Vector3(-0.5*width + openingProps.RabbetRight, 0d, 0d));
				}
				else if (!pointsInside && !Util.NearZero(openingProps.RabbetLeft))
				{
					toggleOffsets.Add(new Vector3(-0.5*width + openingProps.RabbetLeft, 0d, 0d));
				}
			}

			toggleOffsets.Add(new Vector3(0.5*width, 0d, 0d));
			if (openingProps != null && openingProps.RabbetType != RabbetType.None)
			{
				if (pointsInside && !Util.NearZero(openingProps.RabbetLeft))
				{
					toggleOffsets.Add(new Vector3(0.5*width - openingProps.RabbetLeft, 0d, 0d));
				}
				else if (!pointsInside && !Util.NearZero(openingProps.RabbetRight))
				{
					toggleOffsets.Add(new Vector3(0.5*width - openingProps.RabbetRight, 0d, 0d));
				}
			}
			return true;
		}

		/// <summary>
		/// Turns the local x offset into a vector along the wall direction; y and z of the offset
		/// are discarded. Parents that are not walls leave it unchanged.
		/// </summary>
		public override void TransformToggleOffset(Vector3 toggleOffset)
		{
			BaseWall wall = Parent as BaseWall;
			if (wall != null)
			{
				Vector3 offset = toggleOffset.x*wall.Direction;
				toggleOffset.CopyValuesFrom(offset);
			}
		}

		#endregion

		#region Custom tasks

		/// <summary>
		/// Offers direction flip, hinge flip when the hinge is choosable, and a swap between door
		/// and window. Roof windows get no tasks at all and return false.
		/// </summary>
		public virtual bool AddCustomTasks(CustomTaskList customTasks)
		{
			if (customTasks == null)
			{
				throw new BaseArgumentNullException("customTasks");
			}

			if (this is BaseRoofWindow)
			{
				return false;
			}

			customTasks.Add(new CustomTask(Strings.mnuChangeOpeningDirection, new EventHandler(OnChangeOpeningDirection),
			                               System.Windows.Forms.Shortcut.None));

			OpeningObjectProperties openingObjectProps = OpeningObjectProps;
			if (openingObjectProps != null && openingObjectProps.ChoosableHinge)
			{
				customTasks.Add(new CustomTask(Strings.mnuChangeOpeningHinge, new EventHandler(OnChangeOpeningHinge),
				                               System.Windows.Forms.Shortcut.None));
			}

			string replaceText = this is BaseWindow || this is BaseWindowConstruction
				                     ? Strings.mnuChangeToDoor
				                     : this is BaseDoor ? Strings.mnuChangeToWindow : string.Empty;
			if (replaceText != string.Empty)
			{
				customTasks.Add(new CustomTask(replaceText, new EventHandler(OnReplaceDoorOrWindow), System.Windows.Forms.Shortcut.None));
			}
			return true;
		}

		#endregion

		#region Child texts

		/// <summary>
		/// Index 0 is the sill text, placed on the side opposite the normal, half the wall
		/// thickness plus any fold or porch depth away from the origin.
		/// </summary>
		public Vector3 GetAutoPosition(int childTextIndex)
		{
			Vector3 position = transformation.ExtractTranslate();
			BaseWall wall = Parent as BaseWall;
			if (wall != null && childTextIndex == 0)
			{
				position -= refNormal*(0.5*wall.Thickness + additionalElementsDepth);
			}
			return position;
		}

		/// <summary>
		/// Index 0 returns the sill level (less the floor drop when the finished height is wanted),
		/// index 1 the height and any other index the width. Without representation properties the
		/// text falls back to two decimals with " m".
		/// </summary>
		public string GetAutoText(int childTextIndex)
		{
			bool showSillTextDimension = true;
			OpeningRepresentationProperties representationProps =
				objectProps.GetTypedObject(typeof(OpeningRepresentationProperties), true) as OpeningRepresentationProperties;
			if (representationProps != null)
			{
				showSillTextDimension = representationProps.ShowSillTextDimension;
			}

			Unit unit = (Unit) Application.Settings.Unit.Units[1].Clone();
			if (childTextIndex == 0)
			{
				double level = Level;
				if (representationProps != null && representationProps.ShowFinishedSillHeight)
				{
					level -= autoFloorOffset;
				}
				if (unit != null)
				{
					return unit.FormatValue(level, showSillTextDimension);
				}
				return string.Format("{0:f2} m", level);
			}

			if (childTextIndex == 1)
			{
				if (representationProps != null)
				{
					return representationProps.FormatMeasureValue(Height, representationProps, unit);
				}
				return string.Format("{0:f2} m", Height);
			}

			if (representationProps != null)
			{
				return representationProps.FormatMeasureValue(Width, representationProps, unit);
			}
			return string.Format("{0:f2} m", Width);
		}

		public double GetAutoAngle(int childTextIndex)
		{
			// Folds the text angle into (-π/2, π/2] so text never reads upside down: -π/2 becomes
			// +π/2, and 2.0 becomes 2.0 − π ≈ -1.14.
			double angle = -RefNormalRotationZ;
			if (angle < -Math.PI/2 || Util.NearEqual(angle, -Math.PI/2))
			{
				angle += Math.PI;
			}
			else if (angle > Math.PI/2)
			{
				angle -= Math.PI;
			}

			// Measure texts run across the normal. Above 30° they turn by -π/2, otherwise by +π/2;
			// for example 0.2 rad becomes 0.2 + π/2.
			if (childTextIndex == 1 || childTextIndex == 2)
			{
				if (angle > Util.DegreesToRadians(30d))
				{
					angle -= Math.PI/2;
				}
				else
				{
					angle += Math.PI/2;
				}
			}
			return angle;
		}

		public HAlignment GetAutoHAlign(int childTextIndex)
		{
			return HAlignment.Center;
		}

		/// <summary>
		/// The sill text hangs below its anchor exactly in the cases where GetAutoAngle had to flip
		/// the angle.
		/// </summary>
		public VAlignment GetAutoVAlign(int childTextIndex)
		{
			if (childTextIndex == 0)
			{
				double angle = -RefNormalRotationZ;
				if (angle < -Math.PI/2 || Util.NearEqual(angle, -Math.PI/2) || angle > Math.PI/2)
				{
					return VAlignment.Top;
				}
				return VAlignment.Bottom;
			}

			if (childTextIndex == 1)
			{
				return VAlignment.Top;
			}
			return VAlignment.Bottom;
		}

		#endregion

		#region Representation

		/// <summary>
		/// Order matters: the tilt about X is applied before the turn about Z, then the solid is
		/// moved to the origin of the transformation. With normal (0,-1,0) both rotations are 0, so
		/// the local frame already matches world axes; with normal (1,0,0) the turn is -π/2.
		/// </summary>
		public void TransformOpeningSolid(Solid localOpeningSolid)
		{
			if (localOpeningSolid == null)
			{
				return;
			}

			localOpeningSolid.Rotate(RefNormalRotationXY, 0d, 0d);
			localOpeningSolid.Rotate(0d, 0d, RefNormalRotationZ);
			Vector3 position = transformation.ExtractTranslate();
			localOpeningSolid.Translate(position);
		}

		/// <summary>
		/// Looks for an insertion wall under the opening's position in the active view map and
		/// attaches to it when it differs from the current parent. Returns true only when it
		/// re-parented.
		/// </summary>
		protected virtual bool ValidateParent()
		{
			IAECElement oldParent = Parent;
			Vector3 position = transformation.ExtractTranslate();
			BaseWall wall = null;

			ObjectDetectionArgs detectionArgs = new ObjectDetectionArgs();
			detectionArgs.IncludeTypes.Add(typeof(BaseWall));
			detectionArgs.ActiveFoil = objectFoil;

			IViewMapGeo viewMap = Application.ActiveViewMap as IViewMapGeo;
			if (viewMap != null)
			{
				wall = viewMap.ObjectUnderCursor(position, detectionArgs) as BaseWall;
			}

			if (wall != null && !wall.IsInsertionWall)
			{
				wall = null;
			}

			if ((object) oldParent != wall && wall != null)
			{
				// Both objects leave the view managers while the child is attached and are
				// inserted again afterwards, so their views rebuild with the new cut.
				wall.Document.ViewManRemove(wall, false);
				objectDocument.ViewManRemove(this, false);
				wall.AddChildElement(this, false);
				wall.Document.ViewManInsert(wall, false);
				objectDocument.ViewManInsert(this, false);
				return true;
			}
			return false;
		}

		/// <summary>
		/// Draws the filled outline and any shutter, fold and loaded-shutter drawings, top view
		/// only. A set flag in the view's excluded subtypes hides the matching part: flag 1 the
		/// shutter polygon, flag 2 the folds, flag 0 the loaded model.
		/// </summary>
		protected virtual void InsertOpeningFilling2DRep(ViewMan2D viewMan, OpeningRepresentationProperties representationProps, Poly3 topViewPoly)
		{
			if (!(viewMan is ViewManTopView))
			{
				return;
			}

			// Reset each redraw; folds set it to their depth, and a porch then overwrites it with
			// its own depth.
			additionalElementsDepth = 0d;

			LineProperties lineProps = LineProperties.Empty;
			if (DrawCustom)
			{
				lineProps.LineColor = CustomDrawColor;
			}

			HatchFillProperties fillProps = new HatchFillProperties(representationProps.TopViewFillProps);
			CreateCustomDrawProps(ref lineProps, ref fillProps);

			V2DPolygon filling = new V2DPolygon(new Poly2(topViewPoly, Util.AxisType.Z), fillProps, LineProperties.Empty, V2DObjectBehaviorFlags.All);
			filling.Transform(transformation.Matrix);
			viewMan.InsertV2DObject(this, filling);

			VisibilitySubType visibility =
				viewMan.ViewVisibilities.ExcludedSubTypes.Find(subType => subType.BaseObjectType == typeof(AdditionalElementVisibilityHelper));

			if (visibility == null || !visibility.Flags[1])
			{
				if (AdditionalElementsProps?.ShutterRep != null)
				{
					V2DPolygon shutterRep = new V2DPolygon(AdditionalElementsProps.ShutterRep);
					shutterRep.Transform(transformation.Matrix);
					viewMan.InsertV2DObject(this, shutterRep);
				}
			}

			if (visibility == null || !visibility.Flags[2])
			{
				if (AdditionalElementsProps != null && AdditionalElementsProps.FoldProps.Create)
				{
					// Copies the stored fold polygons before the drawn objects are built from
					// them.
					Poly2ExList foldPolys = new Poly2ExList();
					foreach (Poly2Ex foldPoly in AdditionalElementsProps.FoldProps.FoldRep2D)
					{
						foldPolys.Add(new Poly2Ex(foldPoly));
					}

					foreach (Poly2Ex foldPoly in foldPolys)
					{
						V2DPolygon foldRep = new V2DPolygon(foldPoly, HatchFillProperties.Default, LineProperties.Default, V2DObjectBehaviorFlags.Default);
						foldRep.Transform(transformation.Matrix);
						viewMan.InsertV2DObject(this, foldRep);
					}
					additionalElementsDepth = AdditionalElementsProps.FoldProps.Depth;
				}
			}

			if (visibility == null || !visibility.Flags[0])
			{
				if (loadedShutter != null)
				{
					if (AdditionalElementsProps?.ShutterType == ShutterType.Porch || AdditionalElementsProps?.ShutterType == ShutterType.Support)
					{
						// A prepared 2D drawing is preferred; otherwise the loaded 3D shutter is
						// projected through the inverse of the view transform.
						if (shutterRepresentation != null)
						{
							viewMan.InsertV2DObjectList(this, shutterRepresentation);
						}
						else
						{
							V2DMeshObject meshObject = new V2DMeshObject(loadedShutter, loadedShutter.GetWorldPosition(), viewMan.Transform.Inverse(),
							                                             LineProperties.Default, V2DObjectBehaviorFlags.All, viewMan.RepresentationFlags);
							viewMan.InsertV2DObject(this, meshObject);
						}

						if (AdditionalElementsProps.ShutterType == ShutterType.Porch)
						{
							additionalElementsDepth = AdditionalElementsProps.Depth;
						}
					}
				}
			}
		}

		/// <summary>
		/// Draws the lines of the inner face (y = -parentDepth/2) and outer face (+parentDepth/2),
		/// shortened on the side where the rabbet narrows the outline, top view only.
		/// </summary>
		protected virtual void InsertOpeningEdges2DRep(ViewMan2D viewMan, OpeningRepresentationProperties representationProps, Poly3 topViewPoly)
		{
			if (!(viewMan is ViewManTopView))
			{
				return;
			}

			BaseOpeningProperties openingProps = OpeningProps;
			if (openingProps == null)
			{
				return;
			}

			Line2 innerEdge = new Line2();
			Line2 outerEdge = new Line2();
			innerEdge.p1.x = -0.5*Width;
			innerEdge.p1.y = -0.5*parentDepth;
			innerEdge.p2.x = 0.5*Width;
			innerEdge.p2.y = -0.5*parentDepth;
			outerEdge.p1.x = -0.5*Width;
			outerEdge.p1.y = 0.5*parentDepth;
			outerEdge.p2.x = 0.5*Width;
			outerEdge.p2.y = 0.5*parentDepth;

			switch (openingProps.RabbetType)
			{
				case RabbetType.Inside:
					outerEdge.p1.x += openingProps.RabbetLeft;
					outerEdge.p2.x -= openingProps.RabbetRight;
					break;
				case RabbetType.Outside:
					innerEdge.p1.x += openingProps.RabbetLeft;
					innerEdge.p2.x -= openingProps.RabbetRight;
					break;
			}

			if (openingProps.MitreInfoLeft != null || openingProps.MitreInfoRight != null)
			{
				// With mitres, the lines are lengthened by 1 at both ends and cut back to the
				// top-view outline, so they end on the mitred edges; the first clipped piece is
				// used.
				innerEdge.Extend(1d, 1d);
				outerEdge.Extend(1d, 1d);
				Poly2 clipPoly = new Poly2(topViewPoly, Util.AxisType.Z);
				Line2List innerClipped = clipPoly.CreateClippedLines(innerEdge, true);
				if (innerClipped.Count > 0)
				{
					innerEdge.CopyValuesFrom(innerClipped[0]);
				}
				Line2List outerClipped = clipPoly.CreateClippedLines(outerEdge, true);
				if (outerClipped.Count > 0)
				{
					outerEdge.CopyValuesFrom(outerClipped[0]);
				}
			}

			V2DLine innerLine = V2DLine.CreateFromLine(innerEdge, representationProps.InnerEdgeLineProps, V2DObjectBehaviorFlags.Default);
			V2DLine outerLine = V2DLine.CreateFromLine(outerEdge, representationProps.OuterEdgeLineProps, V2DObjectBehaviorFlags.Default);
			if (DrawCustom)
			{
				innerLine.LineProps.LineColor = CustomDrawColor;
				outerLine.LineProps.LineColor = CustomDrawColor;
			}

			innerLine.Transform(transformation.Matrix);
			outerLine.Transform(transformation.Matrix);
			viewMan.InsertV2DObject(this, innerLine);
			viewMan.InsertV2DObject(this, outerLine);
		}

		/// <summary>
		/// Builds distance lines from the wall ends to the opening along both wall sides and
		/// shortens copies of them at neighbouring openings. With onlyLines the lines are returned;
		/// otherwise they are drawn and an empty list is returned.
		/// </summary>
		public override Line2List GetMeasuring(ViewMan2D viewMan, Poly3 topViewPoly, bool onlyLines)
		{
			// With several objects selected or a hidden view there is nothing to measure. Without
			// onlyLines, unselected openings get no lines, and non-wall parents give null.
			if (Document.SelectedObjects.Count > 1 || viewMan.ViewMap != null && !viewMan.ViewMap.ViewForm.Visible)
			{
				return new Line2List();
			}

			ChangeButtons.Clear();

			Poly2 openingPoly = new Poly2(topViewPoly, Util.AxisType.Z);
			if (!onlyLines)
			{
				openingPoly.Transform(transformation.Matrix);
			}

			BaseWall wall = Parent as BaseWall;
			if (!onlyLines && !IsSelected)
			{
				return new Line2List();
			}

			if (wall == null)
			{
				return null;
			}

			Line2List rightSegments = new Line2List();
			Line2List leftSegments = new Line2List();
			foreach (WallSide wallSide in wall.WallSides)
			{
				if (wallSide.Location == WallFaceLocation.Right || wallSide.Location == WallFaceLocation.Left)
				{
					foreach (WallSegment segment in wallSide.Segments)
					{
						if (wallSide.Location == WallFaceLocation.Right)
						{
							rightSegments.Add(new Line2(segment));
						}
						else
						{
							leftSegments.Add(new Line2(segment));
						}
					}
				}
			}

			// Both first segments are turned so the right one is horizontal. If the right one then
			// lies above the left one, the lists are swapped, so "right" always names the lower
			// side in that frame.
			if (leftSegments.Count > 0)
			{
				Line2 leftLine = new Line2(leftSegments[0]);
				Line2 rightLine = new Line2(rightSegments[0]);
				leftLine.Rotate(rightLine.p1, -rightLine.Angle);
				rightLine.Rotate(rightLine.p1, -rightLine.Angle);
				if (rightLine.p1.y > leftLine.p1.y)
				{
					Line2List swapList = new Line2List(leftSegments);
					leftSegments = new Line2List(rightSegments);
					rightSegments = swapList;
				}
			}

			Line2List openingEdges = openingPoly.GetEdges();
			Line2List splitLines = new Line2List();

			// Split the right side segments at the opening
			for (int index = 0; index < rightSegments.Count; index++)
			{
				// Only the first segment that contains a whole opening edge is split into two
				// lines from its ends to that edge. Segments not touching the opening are dropped
				// from the list.
				Line2 segment = rightSegments[index];
				bool found = false;
				foreach (Line2 edge in openingEdges)
				{
					if (segment.OnLineSegmentEx(edge.p1) && segment.OnLineSegmentEx(edge.p2))
					{
						// Edge end p1 lies nearer the segment start. Each measure line is turned
						// to match the segment's direction and tagged with its own copy for the
						// move dialog.
						if (segment.p1.GetDistanceTo(edge.p1) < segment.p1.GetDistanceTo(edge.p2))
						{
							Line2 measureLine = new Line2(edge.p1, segment.p1);
							splitLines.Add(measureLine);
							bool reversed = segment.GetDirection().IsNegative() != measureLine.GetDirection().IsNegative();
							if (reversed)
							{
								measureLine.SwapPoints();
							}
							measureLine.Tag = new MeasureLineInfo(true, new Line2(measureLine), 0);

							measureLine = new Line2(edge.p2, segment.p2);
							splitLines.Add(measureLine);
							if (segment.GetDirection().IsNegative() != measureLine.GetDirection().IsNegative())
							{
								measureLine.SwapPoints();
							}
							measureLine.Tag = new MeasureLineInfo(false, new Line2(measureLine), 0);
						}
						else
						{
							// Edge ends are the other way round; the lines are built crosswise and
							// are not tagged as movable.
							splitLines.Add(new Line2(edge.p1, segment.p2));
							splitLines[splitLines.Count - 1].Tag = -1;
							splitLines.Add(new Line2(segment.p1, edge.p2));
						}
						found = true;
						break;
					}
				}
				if (found)
				{
					break;
				}
			}

			rightSegments.Clear();
			rightSegments.AddRange(splitLines);
			splitLines.Clear();

			// Split the left side segments at the opening
			for (int index = 0; index < leftSegments.Count; index++)
			{
				Line2 segment = leftSegments[index];
				bool found = false;
				foreach (Line2 edge in openingEdges)
				{
					if (segment.OnLineSegmentEx(edge.p1) && segment.OnLineSegmentEx(edge.p2))
					{
						if (segment.p1.GetDistanceTo(edge.p1) < segment.p1.GetDistanceTo(edge.p2))
						{
							Line2 measureLine = new Line2(edge.p1, segment.p1);
							splitLines.Add(measureLine);
							bool reversed = segment.GetDirection().IsNegative() != measureLine.GetDirection().IsNegative();
							if (reversed)
							{
								measureLine.SwapPoints();
							}
							measureLine.Tag = new MeasureLineInfo(reversed, new Line2(measureLine), 0);

							measureLine = new Line2(edge.p2, segment.p2);
							splitLines.Add(measureLine);
							if (segment.GetDirection().IsNegative() != measureLine.GetDirection().IsNegative())
							{
								measureLine.SwapPoints();
							}
							measureLine.Tag = new MeasureLineInfo(false, new Line2(measureLine), 0);
						}
						else
						{
							splitLines.Add(new Line2(edge.p2, segment.p1));
							splitLines.Add(new Line2(edge.p1, segment.p2));
						}
						found = true;
						break;
					}
				}
				if (found)
				{
					break;
				}
			}

			leftSegments.Clear();
			leftSegments.AddRange(splitLines);

			// Copies are shortened so the original split lines keep their full lengths for
			// drawing.
			Line2List adjustedLeftLines = new Line2List();
			Line2List rightCopies = new Line2List();
			Line2List leftCopies = new Line2List();

			foreach (Line2 line in leftSegments)
			{
				Line2 copy = new Line2(line);
				MeasureLineInfo info = line.Tag as MeasureLineInfo;
				if (info != null)
				{
					copy.Tag = new MeasureLineInfo(info.MoveOuter, new Line2(info.Line), info.PointIndex);
				}
				leftCopies.Add(copy);
			}

			foreach (Line2 line in rightSegments)
			{
				Line2 copy = new Line2(line);
				MeasureLineInfo info = line.Tag as MeasureLineInfo;
				if (info != null)
				{
					copy.Tag = new MeasureLineInfo(info.MoveOuter, new Line2(info.Line), info.PointIndex);
				}
				rightCopies.Add(copy);
			}

			// Shorten the measure lines up to the neighbouring openings
			Line2List adjustedRightLines = new Line2List();
			foreach (Line2 leftCopy in leftCopies)
			{
				foreach (BaseOpening otherOpening in wall.Openings)
				{
					if (otherOpening == this)
					{
						continue;
					}

					Poly2 otherPoly = new Poly2(otherOpening.GetTopViewPoly(), Util.AxisType.Z);
					otherPoly.Transform(otherOpening.Transformation.Matrix);
					foreach (Vector2 point in otherPoly.Points)
					{
						// A neighbour's outline corner on the line becomes its new far end: the
						// end inside this opening's outline is kept and the other end moves to the
						// corner. The tag line follows.
						if (leftCopy.OnLineSegmentEx(point))
						{
							MeasureLineInfo info = leftCopy.Tag as MeasureLineInfo;
							if (openingPoly.IsPointInside(leftCopy.p1, true, true))
							{
								leftCopy.p2.CopyValuesFrom(point);
							}
							else
							{
								leftCopy.p1.CopyValuesFrom(point);
							}
							if (info != null)
							{
								info.Line.CopyValuesFrom(leftCopy);
							}
							if (!adjustedLeftLines.Contains(leftCopy))
							{
								adjustedLeftLines.Add(leftCopy);
							}
						}

						// Right copies are checked for every corner too; Contains keeps each line
						// from being listed twice.
						foreach (Line2 rightCopy in rightCopies)
						{
							if (rightCopy.OnLineSegmentEx(point))
							{
								MeasureLineInfo info = rightCopy.Tag as MeasureLineInfo;
								if (openingPoly.IsPointInside(rightCopy.p1, true, true))
								{
									rightCopy.p2.CopyValuesFrom(point);
								}
								else
								{
									rightCopy.p1.CopyValuesFrom(point);
								}
								if (info != null)
								{
									info.Line.CopyValuesFrom(rightCopy);
								}
								if (!adjustedRightLines.Contains(rightCopy))
								{
									adjustedRightLines.Add(rightCopy);
								}
							}
						}
					}
				}
			}

			for (int index = 0; index < adjustedRightLines.Count; index++)
			{
				Line2 rightLine = adjustedRightLines[index];
				foreach (Line2 leftLine in adjustedLeftLines)
				{
					// A shortened right line is dropped when a left one is parallel and equal in
					// length within 1e-5, so the same distance is not shown on both sides.
					if (leftLine.IsParallelTo(rightLine) && Util.Abs(leftLine.Length - rightLine.Length) < 1e-05)
					{
						adjustedRightLines.Remove(rightLine);
						index--;
						break;
					}
				}
			}

			Line2List result = new Line2List();

			foreach (Line2 line in leftSegments)
			{
				MeasureLineInfo info = line.Tag as MeasureLineInfo;
				if (onlyLines)
				{
					result.Add(line);
					// With onlyLines the tag is overwritten with 1 when the wall holds other
					// openings and 0 otherwise.
					line.Tag = wall.Openings.Count > 1 ? 1 : 0;
				}
				else
				{
					DrawMeasureLine(line, viewMan, LineProperties.Default, LineProperties.Default, info, false, adjustedLeftLines.Count > 0 ? 1 : 0, -1d);
				}
			}

			foreach (Line2 line in adjustedLeftLines)
			{
				bool isNew = true;
				foreach (Line2 segment in leftSegments)
				{
					// Shortened lines are added only when Equals finds no match among the
					// full-length lines.
					if (Equals(line, segment))
					{
						isNew = false;
					}
				}

				if (isNew)
				{
					MeasureLineInfo info = line.Tag as MeasureLineInfo;
					if (onlyLines)
					{
						result.Add(line);
					}
					else
					{
						DrawMeasureLine(line, viewMan, LineProperties.Default, LineProperties.Default, info, false, 0, -1d);
					}
				}
			}

			foreach (Line2 line in rightSegments)
			{
				MeasureLineInfo info = line.Tag as MeasureLineInfo;
				if (onlyLines)
				{
					result.Add(line);
					line.Tag = wall.Openings.Count > 1 ? 1 : 0;
				}
				else
				{
					DrawMeasureLine(line, viewMan, LineProperties.Default, LineProperties.Default, info, false, adjustedRightLines.Count > 0 ? 1 : 0, -1d);
				}
			}

			// Shortened right lines are shown only when the wall holds more than one opening.
			if (wall.Openings.Count > 1)
			{
				foreach (Line2 line in adjustedRightLines)
				{
					bool isNew = true;
					foreach (Line2 segment in rightSegments)
					{
						if (Equals(line, segment))
						{
							isNew = false;
						}
					}

					if (isNew)
					{
						MeasureLineInfo info = line.Tag as MeasureLineInfo;
						if (onlyLines)
						{
							result.Add(line);
						}
						else
						{
							DrawMeasureLine(line, viewMan, LineProperties.Default, LineProperties.Default, info, false, 0, -1d);
						}
					}
				}
			}

			return result;
		}

		/// <summary>
		/// Draws a door swing in local top-view coordinates, opening away from the inner face at y
		/// = -parentDepth/2, then shifted by xOffset. A double leaf draws two mirrored leaves of
		/// half the width each.
		/// </summary>
		protected virtual void DrawDoorRepresentation(V2DObjectList drawTarget, Poly3 topViewPoly, double xOffset, double doorWidth,
		                                              DoorRepresentationProperties.DoorRepresentationType repType, LineProperties lineProps,
		                                              bool leftHinge, bool doubleLeaf, bool doubleLineDoor, double lineDistance)
		{
			LineProperties doorLineProps = new LineProperties(lineProps);
			if (DrawCustom)
			{
				doorLineProps.LineColor = CustomDrawColor;
			}

			if (doubleLeaf)
			{
				if (repType == DoorRepresentationProperties.DoorRepresentationType.Simplified)
				{
					// The simplified form draws diagonal lines from the centre instead of arcs.
					V2DLine swingLine = new V2DLine(new Line2(0d, -0.5*parentDepth, 0.5*doorWidth, -(0.5*parentDepth + 0.5*doorWidth)),
					                                doorLineProps, V2DObjectBehaviorFlags.Default);
					swingLine.Line.Translate(xOffset, 0d);
					drawTarget.Add(swingLine);

					swingLine = new V2DLine(new Line2(0d, -0.5*parentDepth, -0.5*doorWidth, -(0.5*parentDepth + 0.5*doorWidth)),
					                        doorLineProps, V2DObjectBehaviorFlags.Default);
					swingLine.Line.Translate(xOffset, 0d);
					drawTarget.Add(swingLine);
				}
				else
				{
					// Arcs of radius half the door width, centred on the inner face at the two
					// hinge points x = ±doorWidth/2.
					Arc2 swingArc = new Arc2(0.5*doorWidth, Math.PI, Math.PI/2);
					swingArc.Center.x = 0.5*doorWidth;
					swingArc.Center.y = -0.5*parentDepth;
					V2DPolygon arcPolygon = new V2DPolygon(swingArc.Discretize(false), HatchFillProperties.Empty, doorLineProps, V2DObjectBehaviorFlags.Default);
					arcPolygon.Poly.Translate(xOffset, 0d);
					drawTarget.Add(arcPolygon);

					swingArc.Center.x -= doorWidth;
					swingArc.StartAngle = swingArc.StartAngle + Math.PI/2;
					arcPolygon = new V2DPolygon(swingArc.Discretize(false), HatchFillProperties.Empty, doorLineProps, V2DObjectBehaviorFlags.Default);
					arcPolygon.Poly.Translate(xOffset, 0d);
					drawTarget.Add(arcPolygon);
				}

				V2DLine leafLine = new V2DLine(new Line2(0.5*doorWidth, -0.5*parentDepth, 0.5*doorWidth, -(0.5*parentDepth + 0.5*doorWidth)),
				                               doorLineProps, V2DObjectBehaviorFlags.Default);
				leafLine.Line.Translate(xOffset, 0d);
				drawTarget.Add(leafLine);

				leafLine = new V2DLine(new Line2(-0.5*doorWidth, -0.5*parentDepth, -0.5*doorWidth, -(0.5*parentDepth + 0.5*doorWidth)),
				                       doorLineProps, V2DObjectBehaviorFlags.Default);
				leafLine.Line.Translate(xOffset, 0d);
				drawTarget.Add(leafLine);

				if (doubleLineDoor)
				{
					double leafLength = 0.5*doorWidth;
					if (repType == DoorRepresentationProperties.DoorRepresentationType.Simplified)
					{
						leafLength -= lineDistance;
					}
					else
					{
						// The second leaf line stops on the arc: r − (r − d/tan(asin(d/r))) equals
						// √(r² − d²). With r = 0.9 and d = 0.05 the line is about 0.8986 long; in
						// the simplified form it is r − d.
						leafLength -= 0.5*doorWidth - lineDistance/Util.Tan(Util.ASin(lineDistance/(0.5*doorWidth)));
					}

					leafLine = new V2DLine(new Line2(0.5*doorWidth - lineDistance, -0.5*parentDepth, 0.5*doorWidth - lineDistance, -(0.5*parentDepth + leafLength)),
					                       doorLineProps, V2DObjectBehaviorFlags.Default);
					leafLine.Line.Translate(xOffset, 0d);
					drawTarget.Add(leafLine);

					leafLine = new V2DLine(new Line2(-0.5*doorWidth + lineDistance, -0.5*parentDepth, -0.5*doorWidth + lineDistance, -(0.5*parentDepth + leafLength)),
					                       doorLineProps, V2DObjectBehaviorFlags.Default);
					leafLine.Line.Translate(xOffset, 0d);
					drawTarget.Add(leafLine);

					leafLine = new V2DLine(new Line2(0.5*doorWidth, -0.5*parentDepth, 0.5*doorWidth - lineDistance, -0.5*parentDepth),
					                       doorLineProps, V2DObjectBehaviorFlags.Default);
					leafLine.Line.Translate(xOffset, 0d);
					drawTarget.Add(leafLine);

					leafLine = new V2DLine(new Line2(-0.5*doorWidth, -0.5*parentDepth, -0.5*doorWidth + lineDistance, -0.5*parentDepth),
					                       doorLineProps, V2DObjectBehaviorFlags.Default);
					leafLine.Line.Translate(xOffset, 0d);
					drawTarget.Add(leafLine);
				}
			}
			else
			{
				if (repType == DoorRepresentationProperties.DoorRepresentationType.Simplified)
				{
					V2DLine swingLine = new V2DLine(leftHinge
						                                ? new Line2(-0.5*doorWidth, -(0.5*parentDepth + doorWidth), 0.5*doorWidth, -0.5*parentDepth)
						                                : new Line2(-0.5*doorWidth, -0.5*parentDepth, 0.5*doorWidth, -(0.5*parentDepth + doorWidth)),
					                                doorLineProps, V2DObjectBehaviorFlags.Default);
					swingLine.Line.Translate(xOffset, 0d);
					drawTarget.Add(swingLine);
				}
				else
				{
					Arc2 swingArc = new Arc2(doorWidth, Math.PI, Math.PI/2);
					swingArc.Center.x = 0.5*doorWidth;
					swingArc.Center.y = -0.5*parentDepth;
					// A left hinge moves the arc centre to the other edge and turns its start by
					// π/2, so the swing mirrors.
					if (leftHinge)
					{
						swingArc.Center.x -= doorWidth;
						swingArc.StartAngle += Math.PI/2;
					}
					V2DPolygon arcPolygon = new V2DPolygon(swingArc.Discretize(false), HatchFillProperties.Empty, doorLineProps, V2DObjectBehaviorFlags.Default);
					arcPolygon.Poly.Translate(xOffset, 0d);
					drawTarget.Add(arcPolygon);
				}

				double leafX = 0.5*doorWidth;
				if (leftHinge)
				{
					leafX = -0.5*doorWidth;
				}

				V2DLine leafLine = new V2DLine(new Line2(leafX, -0.5*parentDepth, leafX, -(0.5*parentDepth + doorWidth)), doorLineProps, V2DObjectBehaviorFlags.Default);
				leafLine.Line.Translate(xOffset, 0d);
				drawTarget.Add(leafLine);

				if (doubleLineDoor)
				{
					double leafLength = doorWidth;
					if (repType == DoorRepresentationProperties.DoorRepresentationType.Simplified)
					{
						leafLength -= lineDistance;
					}
					else
					{
						leafLength -= doorWidth - lineDistance/Util.Tan(Util.ASin(lineDistance/doorWidth));
					}

					leafX += leftHinge ? lineDistance : -lineDistance;
					leafLine = new V2DLine(new Line2(leafX, -0.5*parentDepth, leafX, -(0.5*parentDepth + leafLength)), doorLineProps, V2DObjectBehaviorFlags.Default);
					leafLine.Line.Translate(xOffset, 0d);
					drawTarget.Add(leafLine);

					leafLine = new V2DLine(leftHinge
						                       ? new Line2(-0.5*doorWidth, -0.5*parentDepth, -0.5*doorWidth + lineDistance, -0.5*parentDepth)
						                       : new Line2(0.5*doorWidth, -0.5*parentDepth, 0.5*doorWidth - lineDistance, -0.5*parentDepth),
					                       doorLineProps, V2DObjectBehaviorFlags.Default);
					leafLine.Line.Translate(xOffset, 0d);
					drawTarget.Add(leafLine);
				}
			}
		}

		protected virtual void DrawDoorPredefinedRepresentation(V2DObjectList drawTarget, Poly3 topViewPoly, double xOffset, double doorWidth,
		                                                        PredefinedRepresentationType repType, LineProperties lineProps, bool leftHinge,
		                                                        bool doubleLeaf, bool doubleLineDoor, double lineDistance)
		{
			// Predefined types draw on top of the plain swing. None draws nothing, and only
			// folding and sliding doors are handled.
			if (repType == PredefinedRepresentationType.None)
			{
				return;
			}

			LineProperties doorLineProps = new LineProperties(lineProps);
			switch (repType)
			{
				case PredefinedRepresentationType.FoldingDoor:
				{
					Line2 arrowLine = leftHinge
						                  ? new Line2(-0.5*doorWidth, 0d, 0.5*doorWidth, 0d)
						                  : new Line2(0.5*doorWidth, 0d, -0.5*doorWidth, 0d);
					arrowLine.Translate(xOffset, 0d);
					DrawArrow(drawTarget, arrowLine, doorLineProps);

					// Zig-zag with six points stepping 0.1 of the arrow length, four steps in all,
					// alternating between both parent faces. A 1.0-wide door covers 0.4 of the
					// width starting at the hinge edge.
					double step = 0.1*arrowLine.Length;
					double x = leftHinge ? -0.5*doorWidth : 0.5*doorWidth;
					double y = 0d;
					Poly2 foldPoly = new Poly2(6, false);
					foldPoly.AddPoint(new Vector2(x, y));
					x = leftHinge ? x + 0.5*step : x - 0.5*step;
					y = -0.5*parentDepth;
					foldPoly.AddPoint(new Vector2(x, y));
					x = leftHinge ? x + step : x - step;
					y = 0.5*parentDepth;
					foldPoly.AddPoint(new Vector2(x, y));
					x = leftHinge ? x + step : x - step;
					y = -0.5*parentDepth;
					foldPoly.AddPoint(new Vector2(x, y));
					x = leftHinge ? x + step : x - step;
					y = 0.5*parentDepth;
					foldPoly.AddPoint(new Vector2(x, y));
					x = leftHinge ? x + 0.5*step : x - 0.5*step;
					y = 0d;
					foldPoly.AddPoint(new Vector2(x, y));
					foldPoly.Translate(xOffset, 0d);
					drawTarget.Add(new V2DPolygon(foldPoly, HatchFillProperties.Empty, doorLineProps, V2DObjectBehaviorFlags.Default));
					break;
				}

				case PredefinedRepresentationType.SlidingDoor:
				{
					// The sliding leaf sits lineDistance in front of the inner face, moved
					// sideways by arrowSize times the door width toward the hinge side.
					double leafX = leftHinge ? xOffset - arrowSize*doorWidth : xOffset + arrowSize*doorWidth;
					double leafY = -0.5*parentDepth - lineDistance;
					V2DLine leafLine = new V2DLine(new Line2(-0.5*doorWidth, 0d, 0.5*doorWidth, 0d), doorLineProps, V2DObjectBehaviorFlags.Default);
					leafLine.Line.Translate(leafX, leafY);
					drawTarget.Add(leafLine);

					if (doubleLineDoor)
					{
						leafLine = new V2DLine(new Line2(-0.5*doorWidth, 0d, -0.5*doorWidth, -lineDistance), doorLineProps, V2DObjectBehaviorFlags.Default);
						leafLine.Line.Translate(leafX, leafY);
						drawTarget.Add(leafLine);

						leafLine = new V2DLine(new Line2(0.5*doorWidth, 0d, 0.5*doorWidth, -lineDistance), doorLineProps, V2DObjectBehaviorFlags.Default);
						leafLine.Line.Translate(leafX, leafY);
						drawTarget.Add(leafLine);

						leafLine = new V2DLine(new Line2(-0.5*doorWidth, -lineDistance, 0.5*doorWidth, -lineDistance), doorLineProps, V2DObjectBehaviorFlags.Default);
						leafLine.Line.Translate(leafX, leafY);
						drawTarget.Add(leafLine);

						leafY -= 0.5*lineDistance;
					}

					Line2 arrowLine = leftHinge
						                  ? new Line2(arrowSize*doorWidth, 0d, 0.5*doorWidth, 0d)
						                  : new Line2(-0.3*doorWidth, 0d, -0.5*doorWidth, 0d);
					arrowLine.Translate(xOffset, leafY);
					DrawArrow(drawTarget, arrowLine, doorLineProps);
					break;
				}
			}
		}

		protected void DrawArrow(V2DObjectList drawTarget, Line2 arrowLine, LineProperties lineProps)
		{
			drawTarget.Add(V2DLine.CreateFromLine(arrowLine, lineProps, V2DObjectBehaviorFlags.Default));

			double headLength = Util.Min(0.12, 0.2*arrowLine.Length);
			double headWidth = Util.Min(0.08, 0.75*headLength);
			// Direction points from the tip back along the line, so the head base lies inside the
			// line.
			Vector2 direction = arrowLine.p1 - arrowLine.p2;
			direction.Normalize();
			Vector2 side = direction.Perpendiculared();
			Vector2 otherSide = side.Inverted();

			Poly2 arrowHead = new Poly2(3, true);
			arrowHead.AddPoint(new Vector2(arrowLine.p2));
			Vector2 headBase = arrowLine.p2 + direction*headLength;
			arrowHead.AddPoint(headBase + side*(0.5*headWidth));
			arrowHead.AddPoint(headBase + otherSide*(0.5*headWidth));
			drawTarget.Add(new V2DPolygon(arrowHead, HatchFillProperties.DefaultBlack, lineProps, V2DObjectBehaviorFlags.Default));
		}

		/// <summary>
		/// Draws the glass line or lines and optional jambs in local top-view coordinates, clipped
		/// to the outline when mitres or rabbets change its shape.
		/// </summary>
		protected virtual void DrawWindowRepresentation(V2DObjectList drawTarget, Poly3 topViewPoly, double xOffset, double windowWidth,
		                                                WindowRepresentationProperties.WindowRepresentationType repType, LineProperties lineProps,
		                                                bool useRabbetDepth, double jambWidth, double lineDistance)
		{
			BaseOpeningProperties openingProps = OpeningProps;
			LineProperties windowLineProps = new LineProperties(lineProps);

			double yOffset = 0d;
			if (useRabbetDepth && openingProps != null)
			{
				// Places the glass at the rabbet line, half the line distance further in for
				// double lines.
				yOffset = 0.5*parentDepth - openingProps.RabbetDepth;
				if (repType != WindowRepresentationProperties.WindowRepresentationType.SingleLine)
				{
					yOffset -= 0.5*lineDistance;
				}
				// Clipping is done 0.001 below the rabbet line, where the line crosses the
				// outline's interior rather than running along its rabbet edge; the shift is
				// undone after clipping.
				yOffset -= 0.001;
			}

			Poly2 clipPoly = null;
			if (openingProps != null)
			{
				if (openingProps.MitreInfoLeft != null || openingProps.MitreInfoRight != null || openingProps.RabbetType != RabbetType.None)
				{
					clipPoly = new Poly2(topViewPoly, Util.AxisType.Z);
				}
			}

			if (repType == WindowRepresentationProperties.WindowRepresentationType.SingleLine)
			{
				Line2 glassLine = new Line2(-0.5*windowWidth, 0d, 0.5*windowWidth, 0d);
				glassLine.Translate(xOffset, yOffset);
				if (clipPoly != null)
				{
					glassLine.Extend(1d, 1d);
					Line2List clipped = clipPoly.CreateClippedLines(glassLine, true);
					if (clipped.Count > 0)
					{
						glassLine.CopyValuesFrom(clipped[0]);
					}
				}
				if (useRabbetDepth && openingProps != null)
				{
					glassLine.Translate(0d, 0.001);
				}
				drawTarget.Add(V2DLine.CreateFromLine(glassLine, windowLineProps, V2DObjectBehaviorFlags.Default));
			}
			else
			{
				Line2 innerLine = new Line2(-0.5*windowWidth, -0.5*lineDistance, 0.5*windowWidth, -0.5*lineDistance);
				Line2 outerLine = new Line2(-0.5*windowWidth, 0.5*lineDistance, 0.5*windowWidth, 0.5*lineDistance);
				innerLine.Translate(xOffset, yOffset);
				outerLine.Translate(xOffset, yOffset);
				if (clipPoly != null)
				{
					innerLine.Extend(1d, 1d);
					outerLine.Extend(1d, 1d);
					Line2List innerClipped = clipPoly.CreateClippedLines(innerLine, true);
					if (innerClipped.Count > 0)
					{
						innerLine.CopyValuesFrom(innerClipped[0]);
					}
					Line2List outerClipped = clipPoly.CreateClippedLines(outerLine, true);
					if (outerClipped.Count > 0)
					{
						outerLine.CopyValuesFrom(outerClipped[0]);
					}
				}
				if (useRabbetDepth && openingProps != null)
				{
					innerLine.Translate(0d, 0.001);
					outerLine.Translate(0d, 0.001);
				}
				drawTarget.Add(V2DLine.CreateFromLine(outerLine, windowLineProps, V2DObjectBehaviorFlags.Default));
				drawTarget.Add(V2DLine.CreateFromLine(innerLine, windowLineProps, V2DObjectBehaviorFlags.Default));
			}

			// Jambs are short cross lines jambWidth in from each end, spanning the gap between the
			// two glass lines.
			if (repType == WindowRepresentationProperties.WindowRepresentationType.DoubleLineWithJambs)
			{
				Line2 leftJamb = new Line2(-0.5*windowWidth + jambWidth, -0.5*lineDistance, -0.5*windowWidth + jambWidth, 0.5*lineDistance);
				leftJamb.Translate(xOffset, yOffset);
				drawTarget.Add(V2DLine.CreateFromLine(leftJamb, windowLineProps, V2DObjectBehaviorFlags.Default));

				Line2 rightJamb = new Line2(0.5*windowWidth - jambWidth, -0.5*lineDistance, 0.5*windowWidth - jambWidth, 0.5*lineDistance);
				rightJamb.Translate(xOffset, yOffset);
				drawTarget.Add(V2DLine.CreateFromLine(rightJamb, windowLineProps, V2DObjectBehaviorFlags.Default));
			}
		}

		#endregion

		#region Opening solid

		/// <summary>
		/// Builds the cut solid in local coordinates: contour in the XZ plane, swept along +Y
		/// through the parent thickness, centred on y = 0. useSolidOverlap pushes the cut slightly
		/// past the faces and the bottom edge so Boolean cuts leave no skins; volume queries pass
		/// false.
		/// </summary>
		protected Solid CreateOpeningSolid(bool useSolidOverlap)
		{
			if (elementContour == null)
			{
				return null;
			}

			BaseOpeningProperties openingProps = OpeningProps;
			OpeningObjectProperties openingObjectProps = OpeningObjectProps;

			BaseOpeningElementContour scaledContour = (BaseOpeningElementContour) elementContour.Clone();
			ScaleElementContour(scaledContour);
			Poly2 contourPoly = scaledContour.GetPolygon();
			if (flipOpeningContour)
			{
				contourPoly.Flip(false, true);
			}
			contourPoly.Winding = Util.WindingRule.Undefined;

			// Without a parapet the bottom edge is lowered too, so the cut also runs through the
			// floor line.
			if (useSolidOverlap && openingObjectProps != null && Util.NearZero(openingObjectProps.ParapetHeight))
			{
				OpeningObjectProperties.ExtendBottomEdge(contourPoly, DefaultOpeningExtrudeFaces);
			}

			Poly2 rotatedPoly = (Poly2) contourPoly.Clone();
			if (!Util.NearZero(refNormalRotation))
			{
				rotatedPoly.Rotate(refNormalRotation);
			}

			Poly3 sweepPoly = rotatedPoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
			if (mirrorOpeningSolid)
			{
				sweepPoly.Rotate(Vector3.zeroVector, Vector3.unitZ, Math.PI);
				sweepPoly.Revert();
			}

			if (openingProps != null)
			{
				// The opening properties are told the current parent depth before any rabbet or
				// mitre is applied.
				openingProps.UpdateParentDepth(parentDepth);
			}

			Solid solid = new Solid();
			double sweepDepth;
			double offset;

			if (openingProps == null || openingProps.RabbetType == RabbetType.None)
			{
				BaseCutOut cutOut = this as BaseCutOut;
				BaseRoofWindow roofWindow = this as BaseRoofWindow;
				// Roof window: the rabbet is clamped to the range from -element thickness to the
				// total depth minus the element thickness. An outer prism is swept, then a pitched
				// inner part whose edges follow the roof pitch (π/4 without a crease).
				if (roofWindow != null && openingProps != null)
				{
					BaseRoofWindowProperties roofWindowProps = roofWindow.RoofWindowProps;
					double rabbetDepth = openingProps.RabbetDepth;
					if (openingProps.RabbetDepth < -elementContour.ElementThickness)
					{
						rabbetDepth = -elementContour.ElementThickness;
					}
					if (openingProps.RabbetDepth > parentDepth + solidDeeperInside + solidDeeperOutside - elementContour.ElementThickness)
					{
						rabbetDepth = parentDepth + solidDeeperInside + solidDeeperOutside - elementContour.ElementThickness;
					}

					double innerDepth = parentDepth + solidDeeperInside + solidDeeperOutside - rabbetDepth - elementContour.ElementThickness;
					sweepDepth = rabbetDepth + solidDeeperOutside + elementContour.ElementThickness;
					if (useSolidOverlap)
					{
						sweepDepth += DefaultOpeningExtrudeFaces;
					}
					if (sweepDepth > 0d)
					{
						solid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
						offset = 0.5*parentDepth - rabbetDepth - elementContour.ElementThickness;
						solid.Translate(0d, offset, 0d);
					}

					Solid pitchedSolid = new Solid();
					Poly2 pitchedPoly = (Poly2) contourPoly.Clone();
					Poly2 innerPoly = (Poly2) contourPoly.Clone();
					double pitch = Math.PI/4;
					if (roofWindow.ParentRoofCrease != null)
					{
						pitch = roofWindow.ParentRoofCrease.Pitch;
					}
					roofWindowProps.UpdateEdgeSegments(pitchedPoly, innerDepth, pitch);
					if (!Util.NearZero(refNormalRotation))
					{
						pitchedPoly.Rotate(refNormalRotation);
						innerPoly.Rotate(refNormalRotation);
					}

					Poly3 pitchedPoly3 = pitchedPoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
					Poly3 innerPoly3 = innerPoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
					sweepDepth = parentDepth - rabbetDepth - elementContour.ElementThickness + solidDeeperInside;
					if (useSolidOverlap)
					{
						sweepDepth += DefaultOpeningExtrudeFaces;
					}
					if (sweepDepth > 0d)
					{
						innerPoly3.Translate(Vector3.unitY*sweepDepth);
						pitchedSolid.PolyBox(pitchedPoly3, innerPoly3);
						offset = -(0.5*parentDepth + solidDeeperInside);
						if (useSolidOverlap)
						{
							offset -= DefaultOpeningExtrudeFaces;
						}
						pitchedSolid.Translate(0d, offset, 0d);
						solid.Union(pitchedSolid);
					}
				}
				else if (cutOut != null)
				{
					// Cut-out: swept from the inner face by its own depth plus the extension on
					// the side the normal points to.
					bool pointsInside = RefNormalPointsInside;
					sweepDepth = cutOut.Depth + (pointsInside ? solidDeeperInside : solidDeeperOutside);
					if (useSolidOverlap)
					{
						sweepDepth += DefaultOpeningExtrudeFaces;
					}
					solid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
					offset = -0.5*parentDepth;
					if (pointsInside)
					{
						offset -= solidDeeperInside;
					}
					if (useSolidOverlap)
					{
						offset -= DefaultOpeningExtrudeFaces;
					}
					solid.Translate(0d, offset, 0d);
				}
				else
				{
					// Plain opening: the sweep covers parentDepth and both extensions. For
					// example, depth 0.3 without extensions or overlap sweeps 0.3 from y -0.15 to
					// 0.15.
					sweepDepth = parentDepth + solidDeeperInside + solidDeeperOutside;
					if (useSolidOverlap)
					{
						sweepDepth += DefaultSolidOverlap;
					}

					// Mitres give different outer and inner contours, joined by PolyBox instead of
					// a straight sweep.
					if (openingProps != null && (openingProps.MitreInfoLeft != null || openingProps.MitreInfoRight != null))
					{
						Poly2 outsidePoly = (Poly2) contourPoly.Clone();
						Poly2 insidePoly = (Poly2) contourPoly.Clone();
						double mitreDepth = openingProps.RabbetDepth + solidDeeperOutside;
						if (useSolidOverlap)
						{
							mitreDepth += DefaultOpeningExtrudeFaces;
						}
						openingProps.ApplyMitreToContour(outsidePoly, true, mitreDepth, sweepDepth);
						openingProps.ApplyMitreToContour(insidePoly, false, mitreDepth, sweepDepth);
						if (!Util.NearZero(refNormalRotation))
						{
							outsidePoly.Rotate(refNormalRotation);
							insidePoly.Rotate(refNormalRotation);
						}
						Poly3 outsidePoly3 = outsidePoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
						Poly3 insidePoly3 = insidePoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
						insidePoly3.Translate(Vector3.unitY*sweepDepth);
						solid.PolyBox(outsidePoly3, insidePoly3);
					}
					else
					{
						solid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
					}

					offset = -(0.5*parentDepth + solidDeeperInside);
					if (useSolidOverlap)
					{
						offset -= DefaultOpeningExtrudeFaces;
					}
					solid.Translate(0d, offset, 0d);
				}
			}
			else if (openingProps.RabbetType == RabbetType.Inside)
			{
				// Inside rabbet: the full contour runs from the inner face to the rabbet line, and
				// the rabbeted contour fills the outer band. With depth 0.3 and rabbet 0.1 that is
				// y -0.15…0.05, then 0.05…0.15.
				sweepDepth = parentDepth - openingProps.RabbetDepth + solidDeeperInside;
				if (useSolidOverlap)
				{
					sweepDepth += DefaultOpeningExtrudeFaces;
				}
				solid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
				offset = -(0.5*parentDepth + solidDeeperInside);
				if (useSolidOverlap)
				{
					offset -= DefaultOpeningExtrudeFaces;
				}
				solid.Translate(0d, offset, 0d);

				Solid rabbetSolid = new Solid();
				rotatedPoly = (Poly2) contourPoly.Clone();
				openingProps.ApplyRabbet(rotatedPoly);
				if (!Util.NearZero(refNormalRotation))
				{
					rotatedPoly.Rotate(refNormalRotation);
				}
				sweepPoly = rotatedPoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
				sweepDepth = openingProps.RabbetDepth + solidDeeperOutside;
				if (useSolidOverlap)
				{
					sweepDepth += DefaultOpeningExtrudeFaces;
				}
				rabbetSolid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
				offset = 0.5*parentDepth - openingProps.RabbetDepth;
				rabbetSolid.Translate(0d, offset, 0d);
				solid.Union(rabbetSolid);
			}
			else if (openingProps.RabbetType == RabbetType.Outside)
			{
				// Outside rabbet: the full contour fills the outer band from the rabbet line, and
				// the rabbeted contour runs from the inner face up to that line.
				sweepDepth = openingProps.RabbetDepth + solidDeeperOutside;
				if (useSolidOverlap)
				{
					sweepDepth += DefaultOpeningExtrudeFaces;
				}
				solid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
				offset = 0.5*parentDepth - openingProps.RabbetDepth;
				solid.Translate(0d, offset, 0d);

				Solid rabbetSolid = new Solid();
				rotatedPoly = (Poly2) contourPoly.Clone();
				openingProps.ApplyRabbet(rotatedPoly);
				if (!Util.NearZero(refNormalRotation))
				{
					rotatedPoly.Rotate(refNormalRotation);
				}
				sweepPoly = rotatedPoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
				sweepDepth = parentDepth - openingProps.RabbetDepth + solidDeeperInside;
				if (useSolidOverlap)
				{
					sweepDepth += DefaultOpeningExtrudeFaces;
				}
				rabbetSolid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
				offset = -(0.5*parentDepth + solidDeeperInside);
				if (useSolidOverlap)
				{
					offset -= DefaultOpeningExtrudeFaces;
				}
				rabbetSolid.Translate(0d, offset, 0d);
				solid.Union(rabbetSolid);
			}

			AdditionalElementsProperties additionalProps = AdditionalElementsProps;
			if (additionalProps?.FoldProps != null)
			{
				// Folds receive the last sweep polygon, which in the rabbet cases is the rabbeted
				// one.
				additionalProps.FoldProps.OpeningPoly = new Poly3(sweepPoly);
			}

			Solid shutterSolid = additionalProps?.CreateShutterSolid(this, -1, true);
			if (shutterSolid != null)
			{
				solid.Union(shutterSolid);
			}
			return solid;
		}

		/// <summary>
		/// Same construction as CreateOpeningSolid, but for the given opening and a given depth,
		/// which is also written into that opening's parentDepth. The result is moved to world
		/// space with the opening's own transform. Scaling goes through this instance's
		/// ScaleElementContour and so reads this instance's Width and Height.
		/// </summary>
		public Solid CreatePreviewSolid(BaseOpening opening, bool useSolidOverlap, double height, double depth, AdditionalElementsProperties additionalElementsProps)
		{
			BaseOpeningElementContour contour = opening.elementContour;
			opening.parentDepth = depth;
			if (contour == null)
			{
				return null;
			}

			BaseOpeningProperties openingProps = opening.OpeningProps;
			OpeningObjectProperties openingObjectProps = opening.OpeningObjectProps;

			BaseOpeningElementContour scaledContour = (BaseOpeningElementContour) contour.Clone();
			ScaleElementContour(scaledContour);
			Poly2 contourPoly = scaledContour.GetPolygon();
			if (opening.flipOpeningContour)
			{
				contourPoly.Flip(false, true);
			}
			contourPoly.Winding = Util.WindingRule.Undefined;

			if (useSolidOverlap && openingObjectProps != null && Util.NearZero(openingObjectProps.ParapetHeight))
			{
				OpeningObjectProperties.ExtendBottomEdge(contourPoly, DefaultOpeningExtrudeFaces);
			}

			Poly2 rotatedPoly = (Poly2) contourPoly.Clone();
			if (!Util.NearZero(opening.refNormalRotation))
			{
				rotatedPoly.Rotate(opening.refNormalRotation);
			}

			Poly3 sweepPoly = rotatedPoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
			if (opening.mirrorOpeningSolid)
			{
				sweepPoly.Rotate(Vector3.zeroVector, Vector3.unitZ, Math.PI);
				sweepPoly.Revert();
			}

			if (openingProps != null)
			{
				openingProps.UpdateParentDepth(depth);
			}

			Solid solid = new Solid();
			double sweepDepth;
			double offset;

			if (openingProps == null || openingProps.RabbetType == RabbetType.None)
			{
				BaseCutOut cutOut = opening as BaseCutOut;
				BaseRoofWindow roofWindow = opening as BaseRoofWindow;
				if (roofWindow != null && openingProps != null)
				{
					BaseRoofWindowProperties roofWindowProps = roofWindow.RoofWindowProps;
					double rabbetDepth = openingProps.RabbetDepth;
					if (openingProps.RabbetDepth < -contour.ElementThickness)
					{
						rabbetDepth = -contour.ElementThickness;
					}
					if (openingProps.RabbetDepth > depth + opening.solidDeeperInside + opening.solidDeeperOutside - contour.ElementThickness)
					{
						rabbetDepth = depth + opening.solidDeeperInside + opening.solidDeeperOutside - contour.ElementThickness;
					}

					double innerDepth = depth + opening.solidDeeperInside + opening.solidDeeperOutside - rabbetDepth - contour.ElementThickness;
					sweepDepth = rabbetDepth + opening.solidDeeperOutside + contour.ElementThickness;
					if (useSolidOverlap)
					{
						sweepDepth += DefaultOpeningExtrudeFaces;
					}
					if (sweepDepth > 0d)
					{
						solid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
						offset = 0.5*depth - rabbetDepth - contour.ElementThickness;
						solid.Translate(0d, offset, 0d);
					}

					Solid pitchedSolid = new Solid();
					Poly2 pitchedPoly = (Poly2) contourPoly.Clone();
					Poly2 innerPoly = (Poly2) contourPoly.Clone();
					double pitch = Math.PI/4;
					if (roofWindow.ParentRoofCrease != null)
					{
						pitch = roofWindow.ParentRoofCrease.Pitch;
					}
					roofWindowProps.UpdateEdgeSegments(pitchedPoly, innerDepth, pitch);
					if (!Util.NearZero(opening.refNormalRotation))
					{
						pitchedPoly.Rotate(opening.refNormalRotation);
						innerPoly.Rotate(opening.refNormalRotation);
					}

					Poly3 pitchedPoly3 = pitchedPoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
					Poly3 innerPoly3 = innerPoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
					sweepDepth = depth - rabbetDepth - contour.ElementThickness + opening.solidDeeperInside;
					if (useSolidOverlap)
					{
						sweepDepth += DefaultOpeningExtrudeFaces;
					}
					if (sweepDepth > 0d)
					{
						innerPoly3.Translate(Vector3.unitY*sweepDepth);
						pitchedSolid.PolyBox(pitchedPoly3, innerPoly3);
						offset = -(0.5*depth + opening.solidDeeperInside);
						if (useSolidOverlap)
						{
							offset -= DefaultOpeningExtrudeFaces;
						}
						pitchedSolid.Translate(0d, offset, 0d);
						solid.Union(pitchedSolid);
					}
				}
				else if (cutOut != null)
				{
					bool pointsInside = opening.RefNormalPointsInside;
					sweepDepth = cutOut.Depth + (pointsInside ? opening.solidDeeperInside : opening.solidDeeperOutside);
					if (useSolidOverlap)
					{
						sweepDepth += DefaultOpeningExtrudeFaces;
					}
					solid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
					offset = -0.5*depth;
					if (pointsInside)
					{
						offset -= opening.solidDeeperInside;
					}
					if (useSolidOverlap)
					{
						offset -= DefaultOpeningExtrudeFaces;
					}
					solid.Translate(0d, offset, 0d);
				}
				else
				{
					sweepDepth = depth + opening.solidDeeperInside + opening.solidDeeperOutside;
					if (useSolidOverlap)
					{
						sweepDepth += DefaultSolidOverlap;
					}

					if (openingProps != null && (openingProps.MitreInfoLeft != null || openingProps.MitreInfoRight != null))
					{
						Poly2 outsidePoly = (Poly2) contourPoly.Clone();
						Poly2 insidePoly = (Poly2) contourPoly.Clone();
						double mitreDepth = openingProps.RabbetDepth + opening.solidDeeperOutside;
						if (useSolidOverlap)
						{
							mitreDepth += DefaultOpeningExtrudeFaces;
						}
						openingProps.ApplyMitreToContour(outsidePoly, true, mitreDepth, sweepDepth);
						openingProps.ApplyMitreToContour(insidePoly, false, mitreDepth, sweepDepth);
						if (!Util.NearZero(opening.refNormalRotation))
						{
							outsidePoly.Rotate(opening.refNormalRotation);
							insidePoly.Rotate(opening.refNormalRotation);
						}
						Poly3 outsidePoly3 = outsidePoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
						Poly3 insidePoly3 = insidePoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
						insidePoly3.Translate(Vector3.unitY*sweepDepth);
						solid.PolyBox(outsidePoly3, insidePoly3);
					}
					else
					{
						solid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
					}

					offset = -(0.5*opening.parentDepth + opening.solidDeeperInside);
					if (useSolidOverlap)
					{
						offset -= DefaultOpeningExtrudeFaces;
					}
					solid.Translate(0d, offset, 0d);
				}
			}
			else if (openingProps.RabbetType == RabbetType.Inside)
			{
				sweepDepth = opening.parentDepth - openingProps.RabbetDepth + opening.solidDeeperInside;
				if (useSolidOverlap)
				{
					sweepDepth += DefaultOpeningExtrudeFaces;
				}
				solid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
				offset = -(0.5*opening.parentDepth + opening.solidDeeperInside);
				if (useSolidOverlap)
				{
					offset -= DefaultOpeningExtrudeFaces;
				}
				solid.Translate(0d, offset, 0d);

				Solid rabbetSolid = new Solid();
				rotatedPoly = (Poly2) contourPoly.Clone();
				openingProps.ApplyRabbet(rotatedPoly);
				if (!Util.NearZero(opening.refNormalRotation))
				{
					rotatedPoly.Rotate(opening.refNormalRotation);
				}
				sweepPoly = rotatedPoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
				sweepDepth = openingProps.RabbetDepth + opening.solidDeeperOutside;
				if (useSolidOverlap)
				{
					sweepDepth += DefaultOpeningExtrudeFaces;
				}
				rabbetSolid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
				offset = 0.5*opening.parentDepth - openingProps.RabbetDepth;
				rabbetSolid.Translate(0d, offset, 0d);
				solid.Union(rabbetSolid);
			}
			else if (openingProps.RabbetType == RabbetType.Outside)
			{
				sweepDepth = openingProps.RabbetDepth + opening.solidDeeperOutside;
				if (useSolidOverlap)
				{
					sweepDepth += DefaultOpeningExtrudeFaces;
				}
				solid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
				offset = 0.5*opening.parentDepth - openingProps.RabbetDepth;
				solid.Translate(0d, offset, 0d);

				Solid rabbetSolid = new Solid();
				rotatedPoly = (Poly2) contourPoly.Clone();
				openingProps.ApplyRabbet(rotatedPoly);
				if (!Util.NearZero(opening.refNormalRotation))
				{
					rotatedPoly.Rotate(opening.refNormalRotation);
				}
				sweepPoly = rotatedPoly.Raise(Util.AxisType.Y, Torvolio.CyMath.Plane.planeXZ);
				sweepDepth = opening.parentDepth - openingProps.RabbetDepth + opening.solidDeeperInside;
				if (useSolidOverlap)
				{
					sweepDepth += DefaultOpeningExtrudeFaces;
				}
				rabbetSolid.Sweep(sweepPoly, Vector3.unitY*sweepDepth);
				offset = -(0.5*opening.parentDepth + opening.solidDeeperInside);
				if (useSolidOverlap)
				{
					offset -= DefaultOpeningExtrudeFaces;
				}
				rabbetSolid.Translate(0d, offset, 0d);
				solid.Union(rabbetSolid);
			}

			Solid shutterSolid = additionalElementsProps?.CreateShutterSolid(opening, -1, true);
			if (shutterSolid != null)
			{
				solid.Union(shutterSolid);
			}

			opening.TransformOpeningSolid(solid);
			return solid;
		}

		/// <summary>
		/// Scales the element contour to the current opening size.
		/// </summary>
		private void ScaleElementContour(BaseOpeningElementContour contour)
		{
			// Scales to the full opening size unless the contour stored its parent's original
			// size. For example, original size 1.0 × 2.0, contour box 0.8 × 1.9 and opening 1.2 ×
			// 2.1 give 0.96 × 1.995.
			double width = Width;
			double height = Height;
			if (!contour.ParentOrigSize.NearEqual(Vector3.zeroVector))
			{
				BBox2 box = contour.GetPolygon().GetBBox();
				double scaleX = Width/contour.ParentOrigSize.x;
				double scaleZ = Height/contour.ParentOrigSize.z;
				width = box.Width*scaleX;
				height = box.Height*scaleZ;
			}
			contour.ScaleTo(width, height);
		}

		#endregion

		#region Additional elements

		/// <summary>
		/// Shows or hides the loaded shutter and the fold node per view. Lintels are checked as
		/// lintels and every other shutter type as support.
		/// </summary>
		protected void SetElementVisibility(ViewMan3D viewMan)
		{
			AdditionalElementsProperties additionalProps = AdditionalElementsProps;
			if (additionalProps == null)
			{
				return;
			}

			if (loadedShutter != null)
			{
				if (additionalProps.ShutterType == ShutterType.Lintel)
				{
					loadedShutter.Visible = additionalProps.IsElementVisible(viewMan, ShutterType.Lintel);
				}
				else
				{
					loadedShutter.Visible = additionalProps.IsElementVisible(viewMan, ShutterType.Support);
				}
			}

			if (foldSolid != null)
			{
				foldSolid.Visible = additionalProps.IsElementVisible(viewMan, ShutterType.None);
			}
		}

		/// <summary>
		/// Loads, scales and places the shutter model. Without reload, lintel shutters are left
		/// alone. A null file name leaves no model after the old one is disposed.
		/// </summary>
		protected void UpdateShutter(bool reload)
		{
			if (AdditionalElementsProps == null || AdditionalElementsProps.ShutterType == ShutterType.None)
			{
				return;
			}

			AdditionalElementsProperties additionalProps = AdditionalElementsProps;
			if (!reload && (additionalProps.ShutterType == ShutterType.None || additionalProps.ShutterType == ShutterType.Lintel))
			{
				return;
			}

			string shutterFile = additionalProps.ShutterType == ShutterType.Porch ? additionalProps.ShutterFilePorch : additionalProps.ShutterFile;
			if (loadedShutterMaterials == null)
			{
				loadedShutterMaterials = new MaterialList();
			}

			// Cached materials are reused for the same file. A different file unlocks and clears
			// them, and the old node is always disposed before loading.
			bool reuseMaterials = loadedShutter != null;
			if (loadedShutter != null)
			{
				if (string.IsNullOrEmpty(loadedShutterFile) || string.Compare(loadedShutterFile, shutterFile, true) != 0)
				{
					foreach (IMaterial material in loadedShutterMaterials)
					{
						material.LockDispose = false;
					}
					reuseMaterials = false;
				}

				loadedShutter.LockDispose = false;
				SceneManager.DisposeSceneNode(loadedShutter);
				loadedShutter = null;
				if (!reuseMaterials)
				{
					loadedShutterMaterials.Clear();
				}
			}
			else if (loadedShutterMaterials != null && loadedShutterMaterials.Count > 0)
			{
				reuseMaterials = true;
			}

			if (shutterFile == null)
			{
				return;
			}

			loadedShutter = SceneManager.LoadSceneNode(shutterFile);
			loadedShutter.HardCenterObject();
			loadedShutterFile = shutterFile;
			if (reuseMaterials)
			{
				loadedShutter.ReassignMaterials(loadedShutterMaterials);
			}
			else
			{
				loadedShutter.ExtractMaterials(loadedShutterMaterials);
			}

			Vector3 extends = loadedShutter.GetWorldExtends();
			// Scales the model to the opening width, the shutter depth and, when asked, the
			// shutter height. Extents 2.0 × 0.5 with width 1.0 and depth 0.25 scale by 0.5 in both
			// x and y.
			double scaleX = Width/extends.x;
			double scaleY = additionalProps.Depth/extends.y;
			double scaleZ = additionalProps.ScaleShutterObject ? additionalProps.Height/extends.z : 1d;
			loadedShutter.TransformControl.ScaleBy(scaleX, scaleY, scaleZ);

			if (additionalProps.ShutterType == ShutterType.Porch || additionalProps.ShutterType == ShutterType.Support)
			{
				loadedShutter.TransformControl.Rotate(Math.PI);
			}

			double depthOffset = 0d;
			double scaledHeight = loadedShutter.GetWorldExtends().z;
			double heightOffset = Height/2d - scaledHeight/2d;

			// Porch sits beyond the outer face by half its own depth. A lintel is centred in the
			// depth unless the offset would pass the rabbet, and then it sits at the rabbet depth.
			// A support with zero offset is moved by 0.001.
			if (additionalProps.ShutterType == ShutterType.Porch)
			{
				depthOffset += Depth/2d + loadedShutter.GetWorldExtends().y/2d;
			}
			else if (additionalProps.ShutterType == ShutterType.Lintel)
			{
				double centerOffset = Depth/2d - additionalProps.Depth/2d;
				depthOffset = additionalProps.OffsetDepth + centerOffset < OpeningProps.RabbetDepth ? centerOffset : OpeningProps.RabbetDepth;
			}
			else if (additionalProps.ShutterType == ShutterType.Support)
			{
				depthOffset += Depth/2d - additionalProps.Depth/2d;
				depthOffset += Math.Abs(additionalProps.OffsetDepth) < 1e-05 ? 0.001 : additionalProps.OffsetDepth;
			}

			// The node is made moveable only for the placement move and locked against disposal
			// until the next reload.
			loadedShutter.Selectable = true;
			loadedShutter.LockDispose = true;
			loadedShutter.Moveable = true;
			loadedShutter.TransformControl.MoveBy(0d, depthOffset, heightOffset + additionalProps.Height);
			loadedShutter.Moveable = false;
		}

		/// <summary>
		/// Assigns the inside and outside materials to the opening solid.
		/// </summary>
		private void AssignOpeningSolidMaterials()
		{
			if (openingSolid == null || openingSolid.IsEmpty)
			{
				return;
			}

			if (this is BaseCutOut)
			{
				if (RefNormalPointsInside)
				{
					openingSolid.SetMaterialID(insideMaterialID);
					return;
				}
				openingSolid.SetMaterialID(outsideMaterialID);
				return;
			}

			double rabbetDepth = 0.5*parentDepth;
			BaseOpeningProperties openingProps = OpeningProps;
			if (openingProps != null)
			{
				rabbetDepth = openingProps.RabbetDepth;
			}

			// Split at the rabbet line, which is y = 0 when there are no opening properties. A
			// line outside the parent gives the whole solid one material; for example, depth 0.3
			// and rabbet 0.1 split at y = 0.05.
			double splitY = 0.5*parentDepth - rabbetDepth;
			if (splitY < -0.5*parentDepth)
			{
				openingSolid.SetMaterialID(outsideMaterialID);
				return;
			}
			if (splitY > 0.5*parentDepth)
			{
				openingSolid.SetMaterialID(insideMaterialID);
				return;
			}

			Torvolio.CyMath.Plane splitPlane = new Torvolio.CyMath.Plane(Vector3.unitY, new Vector3(0d, splitY, 0d));
			Solid outsidePart = new Solid();
			Solid insidePart = new Solid();
			openingSolid.Split(splitPlane, outsidePart, insidePart, -1);
			outsidePart.SetMaterialID(outsideMaterialID);
			insidePart.SetMaterialID(insideMaterialID);

			// The original solid is replaced only by a non-empty union; the temporary halves are
			// disposed either way.
			Solid united = Solid.Union(outsidePart, insidePart);
			if (united != null && !united.IsEmpty)
			{
				openingSolid.Dispose();
				openingSolid = united;
			}
			outsidePart.Dispose();
			insidePart.Dispose();
		}

		/// <summary>
		/// Anchors are the top-view outline corners at the bottom (-Height/2) and top (+Height/2),
		/// in world space; a plain rectangle gives eight points.
		/// </summary>
		private bool UpdateAnchorPoints()
		{
			anchorPoints.Clear();
			Poly3 bottomPoly = GetTopViewPoly();
			Poly3 topPoly = new Poly3(bottomPoly);
			bottomPoly.Translate(0d, 0d, -0.5*Height);
			bottomPoly.Transform(transformation.Matrix);
			anchorPoints.AddRange(bottomPoly.Points);
			topPoly.Translate(0d, 0d, 0.5*Height);
			topPoly.Transform(transformation.Matrix);
			anchorPoints.AddRange(topPoly.Points);
			return true;
		}

		/// <summary>
		/// Outline edges at the bottom and top, plus vertical edges joining matching corners.
		/// </summary>
		private bool UpdateMeasureIntersectionLines()
		{
			measureIntersectionLines.Clear();
			Poly3 bottomPoly = GetTopViewPoly();
			Poly3 topPoly = new Poly3(bottomPoly);
			bottomPoly.Translate(0d, 0d, -0.5*Height);
			bottomPoly.Transform(transformation.Matrix);
			topPoly.Translate(0d, 0d, 0.5*Height);
			topPoly.Transform(transformation.Matrix);
			measureIntersectionLines.AddRange(bottomPoly.GetEdges());
			measureIntersectionLines.AddRange(topPoly.GetEdges());
			if (bottomPoly.PointCount == topPoly.PointCount)
			{
				for (int index = 0; index < bottomPoly.PointCount; index++)
				{
					measureIntersectionLines.Add(new Line3(bottomPoly.Points[index], topPoly.Points[index]));
				}
			}
			return true;
		}

		/// <summary>
		/// Flips the normal and rebuilds the transformation as a pure Z rotation from the normal at
		/// the old position, which drops any other rotation. The rebuild runs between
		/// InitializeUpdate and FinalizeUpdate.
		/// </summary>
		private void OnChangeOpeningDirection(object sender, EventArgs e)
		{
			bool update = InitializeUpdate();
			refNormal.Invert();
			Vector3 position = transformation.ExtractTranslate();
			transformation.Reset();
			transformation.RotateZ(RefNormalRotationZ);
			transformation.Move(position);
			ConstructSolidGeometry();
			FinalizeUpdate(update);
		}

		private void OnChangeOpeningHinge(object sender, EventArgs e)
		{
			bool update = InitializeUpdate();
			OpeningObjectProperties openingObjectProps = OpeningObjectProps;
			if (openingObjectProps != null && openingObjectProps.ChoosableHinge)
			{
				openingObjectProps.LeftHinge = !openingObjectProps.LeftHinge;
			}
			ConstructSolidGeometry();
			FinalizeUpdate(update);
		}

		private void OnReplaceDoorOrWindow(object sender, EventArgs e)
		{
			ReplaceDoorOrWindow(Document, Application.ActiveView, this, true);
		}

		private void InitializeSnapping()
		{
			includeSnapTypes = new List<Type>();
			includeSnapTypes.Add(typeof(BaseOpening));
			RestrictedDirs = new Vector3List();
		}

		/// <summary>
		/// Keeps the two measure texts in line with ShowMeasure: it creates or refreshes them with
		/// current height and width texts, or removes them when measuring is off.
		/// </summary>
		public void ValidateMeasureText(bool insertDoc = false)
		{
			OpeningRepresentationProperties representationProps =
				Properties.GetTypedObject(typeof(OpeningRepresentationProperties), true) as OpeningRepresentationProperties;
			if (representationProps == null)
			{
				return;
			}

			BOpeningMeasureText[] measureTexts = FindOpeningMeasureText();
			if (representationProps.ShowMeasure)
			{
				TextProperties heightTextProps = null;
				TextProperties widthTextProps = null;
				// Text style source, in order: global measure properties, which also set the
				// measure unit; then the existing texts; then the representation defaults.
				if (representationProps.MeasureFlags.HasFlag(OpeningRepresentationProperties.MeasureRepresentation.UseMeasureProps))
				{
					MeasureProperties measureProps = Application.BaseProps.FindBaseProperties(typeof(BMeasure), 0) as MeasureProperties;
					if (measureProps != null)
					{
						heightTextProps = new TextProperties(measureProps.TextProps);
						widthTextProps = new TextProperties(measureProps.TextProps);
						if (measureProps.UseGlobalUnit)
						{
							representationProps.MeasureUnit = Application.Settings.Unit.Units[1].PresentationDescription.ID;
						}
						else
						{
							representationProps.MeasureUnit = measureProps.MeasureUnit;
						}
					}
				}
				else if (measureTexts != null)
				{
					heightTextProps = measureTexts[0].TextProps;
					widthTextProps = measureTexts[1].TextProps;
				}

				if (heightTextProps == null)
				{
					heightTextProps = new TextProperties(representationProps.MeasureTextProps);
				}
				if (widthTextProps == null)
				{
					widthTextProps = new TextProperties(representationProps.MeasureTextProps);
				}

				heightTextProps.Text = GetAutoText(1);
				widthTextProps.Text = GetAutoText(2);
				heightTextProps.TextData.CopyValuesFrom(representationProps.MeasureTextProps.TextData);
				widthTextProps.TextData.CopyValuesFrom(representationProps.MeasureTextProps.TextData);

				if (measureTexts == null)
				{
					// New texts are built with this opening as parent, and the method returns
					// without any further copying.
					measureTexts = new BOpeningMeasureText[2];
					measureTexts[0] = new BOpeningMeasureText(Document, this, Application.ActiveView, heightTextProps, 1);
					measureTexts[1] = new BOpeningMeasureText(Document, this, Application.ActiveView, widthTextProps, 2);
					return;
				}

				measureTexts[0].TextProps.CopyValuesFrom(heightTextProps);
				measureTexts[1].TextProps.CopyValuesFrom(widthTextProps);
				return;
			}

			if (measureTexts != null)
			{
				objectDocument.Remove(measureTexts[0], Torvolio.CyCore.Document.UndoMode.None);
				objectDocument.Remove(measureTexts[1], Torvolio.CyCore.Document.UndoMode.None);
				// The removed texts are moved to the clone on top of the running undo entry when
				// that clone stands for this opening.
				if (Document.DocUndoManager.CurrentEntry != null)
				{
					BaseOpening clonedOpening = Document.DocUndoManager.CurrentEntry.ClonedObjStack.Peek() as BaseOpening;
					if (clonedOpening != null && clonedOpening.ObjectGuid == objectGuid)
					{
						measureTexts[0].Parent = clonedOpening;
						measureTexts[1].Parent = clonedOpening;
					}
				}
			}
		}

		#endregion

		#region Static helpers

		/// <summary>
		/// Horizontal normals give 0, up or down gives -π/2, and a tilted normal gives minus its
		/// angle to its horizontal part; 45° upward gives -π/4.
		/// </summary>
		public static double GetNormalRotationXY(Vector3 normal)
		{
			if (normal.NearEqual(Vector3.zeroVector))
			{
				return 0d;
			}
			if (normal.NearEqual(Vector3.unitZ) || normal.NearEqual(Vector3.negativeUnitZ))
			{
				return -Math.PI/2;
			}

			Vector3 horizontalNormal = new Vector3(normal.x, normal.y, 0d);
			return -normal.GetAngleTo(horizontalNormal);
		}

		/// <summary>
		/// Turn about Z that brings local -Y onto the normal's horizontal part: (0,-1,0) gives 0,
		/// (1,0,0) gives -π/2 and (0,1,0) gives -π.
		/// </summary>
		public static double GetNormalRotationZ(Vector3 normal)
		{
			if (normal.NearEqual(Vector3.zeroVector) || normal.NearEqual(Vector3.unitZ) || normal.NearEqual(Vector3.negativeUnitZ))
			{
				return 0d;
			}
			return -(new Vector2(normal.x, normal.y).Angle + Math.PI/2);
		}

		/// <summary>
		/// Scans every opening chunk and keeps the last one read successfully; failures are logged
		/// and skipped.
		/// </summary>
		public static BaseOpeningContourList ReadOpeningChunkFromSceneNode(ISceneNode sceneNode)
		{
			if (sceneNode == null)
			{
				return null;
			}

			BaseOpeningContourList contourList = null;
			foreach (FileChunk chunk in sceneNode.NonVisualChunks)
			{
				if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_OPENING)
				{
					try
					{
						contourList = ReadOpeningChunk(chunk);
					}
					catch (Exception e)
					{
						Logging.Log(null, "ReadOpeningChunkFromSceneNode", e.ToString(), LoggingType.Error);
					}
				}
			}
			return contourList;
		}

		/// <summary>
		/// Chunk layout: a type-name string (skipped on read), an Int32 length, then that many
		/// serialized bytes. Any failure is logged and gives null, and the chunk is closed in every
		/// case.
		/// </summary>
		public static BaseOpeningContourList ReadOpeningChunk(FileChunk fileChunk)
		{
			if (fileChunk == null || fileChunk.ChunkID != TorvolioChunkIDs.CYG_CHUNK_ID_OPENING)
			{
				return null;
			}

			BaseOpeningContourList contourList = null;
			try
			{
				BinaryReader reader = fileChunk.OpenRead();
				try
				{
					reader.ReadString();
					int length = reader.ReadInt32();
					using (MemoryStream stream = new MemoryStream(reader.ReadBytes(length)))
					{
						contourList = (BaseOpeningContourList) Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Deserialize(stream);
					}
				}
				finally
				{
					fileChunk.Close();
				}
			}
			catch (Exception e)
			{
				Logging.Log(null, "ReadOpeningChunk", e.ToString(), LoggingType.Error);
			}
			return contourList;
		}

		/// <summary>
		/// Empty or null lists give no chunk. GetBuffer can be longer than the data, so only Length
		/// bytes are written.
		/// </summary>
		public static FileChunk WriteOpeningChunk(BaseOpeningContourList contours)
		{
			if (contours == null || contours.Count == 0)
			{
				return null;
			}

			FileChunk chunk = null;
			try
			{
				MemoryStream chunkStream = new MemoryStream();
				BinaryWriter writer = new BinaryWriter(chunkStream);
				writer.Write(contours.GetType().AssemblyQualifiedName);
				MemoryStream dataStream = new MemoryStream();
				Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Serialize(dataStream, contours);
				writer.Write((int) dataStream.Length);
				writer.Write(dataStream.GetBuffer(), 0, (int) dataStream.Length);
				dataStream.Close();
				chunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_OPENING, chunkStream.ToArray());
				chunkStream.Close();
			}
			catch (Exception e)
			{
				Logging.Log(null, "WriteOpeningChunk", e.ToString(), LoggingType.Error);
			}
			return chunk;
		}

		/// <summary>
		/// Unlike the contour-list reader, this stops at the first chunk that reads without
		/// throwing.
		/// </summary>
		public static BaseOpeningElementContour ReadOpeningElementChunkFromSceneNode(ISceneNode sceneNode)
		{
			if (sceneNode == null)
			{
				return null;
			}

			BaseOpeningElementContour contour = null;
			foreach (FileChunk chunk in sceneNode.NonVisualChunks)
			{
				if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_OPENING_ELEMENT)
				{
					try
					{
						contour = ReadOpeningElementChunk(chunk);
						break;
					}
					catch (Exception e)
					{
						Logging.Log(null, "ReadOpeningElementChunkFromSceneNode", e.ToString(), LoggingType.Error);
					}
				}
			}
			return contour;
		}

		public static BaseOpeningElementContour ReadOpeningElementChunk(FileChunk fileChunk)
		{
			if (fileChunk == null || fileChunk.ChunkID != TorvolioChunkIDs.CYG_CHUNK_ID_OPENING_ELEMENT)
			{
				return null;
			}

			BaseOpeningElementContour contour = null;
			try
			{
				BinaryReader reader = fileChunk.OpenRead();
				try
				{
					reader.ReadString();
					int length = reader.ReadInt32();
					using (MemoryStream stream = new MemoryStream(reader.ReadBytes(length)))
					{
						contour = (BaseOpeningElementContour) Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Deserialize(stream);
					}
				}
				finally
				{
					fileChunk.Close();
				}
			}
			catch (Exception e)
			{
				Logging.Log(null, "ReadOpeningElementChunk", e.ToString(), LoggingType.Error);
			}
			return contour;
		}

		/// <summary>
		/// Same layout as WriteOpeningChunk, but for a single element contour.
		/// </summary>
		public static FileChunk WriteOpeningElementChunk(BaseOpeningElementContour contour)
		{
			if (contour == null)
			{
				return null;
			}

			FileChunk chunk = null;
			try
			{
				MemoryStream chunkStream = new MemoryStream();
				BinaryWriter writer = new BinaryWriter(chunkStream);
				writer.Write(contour.GetType().AssemblyQualifiedName);
				MemoryStream dataStream = new MemoryStream();
				Torvolio.PrilaZo.Serialization.Util.DefaultFormatter.Serialize(dataStream, contour);
				writer.Write((int) dataStream.Length);
				writer.Write(dataStream.GetBuffer(), 0, (int) dataStream.Length);
				dataStream.Close();
				chunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_OPENING_ELEMENT, chunkStream.ToArray());
				chunkStream.Close();
			}
			catch (Exception e)
			{
				Logging.Log(null, "WriteOpeningElementChunk", e.ToString(), LoggingType.Error);
			}
			return chunk;
		}

		/// <summary>
		/// Replaces one given opening, or every selected opening, with its counterpart: doors
		/// become window constructions and windows become doors. Only the single-opening call opens
		/// and closes a Replace undo entry and clears the selection.
		/// </summary>
		public static void ReplaceDoorOrWindow(Document doc, IView view, BaseOpening srcOpening, bool showDialog)
		{
			BaseObjectCollList openings = new BaseObjectCollList();
			if (srcOpening == null)
			{
				foreach (IBaseObject selectedObject in doc.SelectedObjects)
				{
					if (selectedObject is BaseOpening)
					{
						openings.Add(selectedObject);
					}
				}
			}
			else
			{
				doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Replace, "");
				doc.SelectObjects(new SelectionList(), true);
				openings.Add(srcOpening);
			}

			doc.Remove(openings, Torvolio.CyCore.Document.UndoMode.None);
			doc.DisableAllViewMans(ViewManEnableToggleFlags.Update);

			BEnvironment environment = AECManager.GetEnvironment(doc);
			BaseObjectCollList replacements = new BaseObjectCollList();

			if (srcOpening == null)
			{
				foreach (IBaseObject opening in openings)
				{
					BaseDoor door = opening as BaseDoor;
					if (door != null)
					{
						Vector3 position = door.Transformation.ExtractTranslate();
						// In the selection path the new window height is the current story's floor
						// height preset.
						replacements.Add(CreateWindowConstruction(door.Parent as BaseWall, position,
						                                          environment.CurrentBuilding.CurrentStory.Props.FloorHeightPreset, view, door.Width));
					}
					else if (opening is BaseWindowConstruction || opening is BaseWindow)
					{
						BaseOpening window = (BaseOpening) opening;
						Vector3 position = window.Transformation.ExtractTranslate();
						replacements.Add(CreateDoor(window.Parent as BaseWall, position, window.Height, window.Width));
					}
				}
			}
			else
			{
				BaseDoor door = srcOpening as BaseDoor;
				if (door != null)
				{
					Vector3 position = door.Transformation.ExtractTranslate();
					BaseWindowConstruction windowConstruction = CreateWindowConstruction(door.Parent as BaseWall, position, door.Height, view, door.Width);
					// A window is kept when no dialog is shown or the dialog ends with OK.
					if (showDialog && windowConstruction.ShowDialog() == System.Windows.Forms.DialogResult.OK || !showDialog)
					{
						replacements.Add(windowConstruction);
					}
					else
					{
						// The cancelled window leaves the wall, and the door goes back into it.
						AECElement wall = (AECElement) door.Parent;
						wall.RemoveChildElement(windowConstruction, false);
						wall.ReAttachChildElement(door);
						wall.AddChildElement(door, true);
						replacements.Add(door);
					}
				}
				else if (srcOpening is BaseWindowConstruction || srcOpening is BaseWindow)
				{
					Vector3 position = srcOpening.Transformation.ExtractTranslate();
					BaseDoor newDoor = CreateDoor(srcOpening.Parent as BaseWall, position, srcOpening.Height, srcOpening.Width);
					replacements.Add(newDoor);
				}
			}

			doc.Insert(replacements, environment.CurrentBuilding.CurrentStory.CurrentFoil, Torvolio.CyCore.Document.UndoMode.None);
			doc.EnableAllViewMans(true);
			if (srcOpening != null)
			{
				doc.DocUndoManager.CloseEntry();
			}
		}

		/// <summary>
		/// Builds a door from the default door properties and writes the given width and height
		/// into them when non-zero. Its rotation uses the direction of wall side index 3, and its
		/// normal is the left side's normal.
		/// </summary>
		private static BaseDoor CreateDoor(BaseWall wall, Vector3 position, double height, double width)
		{
			BasePropertiesCollList propsList = Application.BaseProps.FindBasePropertiesList(typeof(BaseDoor), 0);
			BaseDoorProperties doorProps = propsList.GetTypedObject(typeof(BaseDoorProperties)) as BaseDoorProperties;
			if (doorProps == null)
			{
				doorProps = new BaseDoorProperties();
				propsList.Add(doorProps);
			}

			Transform3D doorTransform = new Transform3D();
			doorTransform.Rotate(Vector3.zeroVector, Vector3.unitZ, Util.DegreesToRadians(90d) - wall.WallSides[3].Direction.Angle);
			doorTransform.MoveTo(position);
			if (width != 0d)
			{
				doorProps.Width = width;
			}
			if (height != 0d)
			{
				doorProps.Height = height;
			}

			BaseDoor door = new BaseDoor(wall.Document, wall, doorTransform, new Vector3(), propsList, false);
			door.RefNormal.CopyValuesFrom(wall.WallSides[WallSideType.Left].GetNormal());
			wall.AddChildElement(door, false);

			TextProperties sillTextProps = new TextProperties(typeof(BSillText), 0);
			sillTextProps.ReadDefaults(new CyDialogDefaultsEventArgs(sillTextProps, false));
			return door;
		}

		/// <summary>
		/// Like CreateDoor, but raised by half the window height. The normal takes the side that is
		/// not marked outside, and a sill text is added when the representation asks for one.
		/// </summary>
		private static BaseWindowConstruction CreateWindowConstruction(BaseWall wall, Vector3 position, double height, IView view, double width)
		{
			BasePropertiesCollList propsList = Application.BaseProps.FindBasePropertiesList(typeof(BaseWindowConstruction), 0);
			WindowConstructionProperties windowProps = propsList.GetTypedObject(typeof(WindowConstructionProperties)) as WindowConstructionProperties;
			if (windowProps == null)
			{
				windowProps = new WindowConstructionProperties();
				propsList.Add(windowProps);
			}

			Transform3D windowTransform = new Transform3D();
			windowTransform.Rotate(Vector3.zeroVector, Vector3.unitZ, Util.DegreesToRadians(90d) - wall.WallSides[3].Direction.Angle);
			windowTransform.MoveTo(position);
			if (width != 0d)
			{
				windowProps.Width = width;
			}
			if (height != 0d)
			{
				windowProps.Height = height;
			}
			windowTransform.Move(0d, 0d, windowProps.Height/2d);

			BaseWindowConstruction windowConstruction = new BaseWindowConstruction(wall.Document, wall, windowTransform, new Vector3(), propsList, false);
			if (wall.WallSides[WallSideType.Left].IsOutside())
			{
				windowConstruction.RefNormal.CopyValuesFrom(wall.WallSides[WallSideType.Right].GetNormal());
			}
			else
			{
				windowConstruction.RefNormal.CopyValuesFrom(wall.WallSides[WallSideType.Left].GetNormal());
			}
			wall.AddChildElement(windowConstruction, false);

			TextProperties sillTextProps = new TextProperties(typeof(BSillText), 0);
			sillTextProps.ReadDefaults(new CyDialogDefaultsEventArgs(sillTextProps, false));

			WindowRepresentationProperties representationProps = windowConstruction.WindowRepresentationProps;
			if (representationProps != null && representationProps.ShowSillText)
			{
				new BSillText(wall.Document, windowConstruction, view, sillTextProps);
			}
			return windowConstruction;
		}

		#endregion

		#region Mirroring

		/// <summary>
		/// Mirrors through the base class, then rebuilds the transformation as a pure Z rotation
		/// plus translation and turns the normal by the new Z rotation after undoing the old one. A
		/// choosable hinge is swapped.
		/// </summary>
		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
			if (openingSolid != null)
			{
				openingSolid.Transform(transformation.InverseMatrix);
			}

			// The normal is carried as a short line so it can be rotated about its own start
			// point.
			Line3 normalLine = new Line3(refNormal, refNormal, 3d);
			Vector3 scale = new Vector3();
			Vector3 translation = new Vector3();
			Vector3 rotation = new Vector3();
			Vector3 shear = new Vector3();
			Matrix4.Decompose(transformation.Matrix, scale, translation, rotation, shear);

			base.Mirror(center, axis, createUndoEntry);

			normalLine.Rotate(normalLine.p1, Vector3.unitZ, -rotation.z);

			scale = new Vector3();
			translation = new Vector3();
			rotation = new Vector3();
			shear = new Vector3();
			Matrix4.Decompose(transformation.Matrix, scale, translation, rotation, shear);

			Line3 mirrorLine = new Line3(new Vector3(center), new Vector3(new Vector2(axis).PerpendicularedRight()), 1d);
			Transform(transformation.Matrix.Inverse(), createUndoEntry);
			if (new Line2(mirrorLine).GetDirection().IsNegative())
			{
				mirrorLine.SwapPoints();
			}

			Matrix4 newMatrix = new Matrix4();
			newMatrix.InitRotated(0d, 0d, rotation.z);
			newMatrix.PostTranslate(translation);

			normalLine.Rotate(normalLine.p1, Vector3.unitZ, rotation.z);
			refNormal.CopyValuesFrom(normalLine.GetDirection());
			refNormal.Normalize();
			Transform(newMatrix, createUndoEntry);

			OpeningObjectProperties openingObjectProps = OpeningObjectProps;
			if (openingObjectProps != null && openingObjectProps.ChoosableHinge)
			{
				openingObjectProps.LeftHinge = !openingObjectProps.LeftHinge;
			}

			Document.FindBaseObjectsByType<BSillText>(false, null, true);
		}

		/// <summary>
		/// Mirrors the position across the line through center, perpendicular to axis, and reflects
		/// the normal by twice the angle between the line and the normal. A line at 0 and a normal
		/// at π/2 turn the normal by -π, from (0,1) to (0,-1).
		/// </summary>
		public void MirrorMe(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
			Vector3 scale = new Vector3();
			Vector3 translation = new Vector3();
			Vector3 rotation = new Vector3();
			Vector3 shear = new Vector3();
			Matrix4.Decompose(transformation.Matrix, scale, translation, rotation, shear);

			Line3 mirrorLine = new Line3(center, new Vector3(new Vector2(axis).PerpendicularedRight()), 1d);
			Vector3 mirroredPosition = new Vector3(translation);
			mirroredPosition.Mirror(mirrorLine, true);

			Matrix4 newMatrix = new Matrix4();
			newMatrix.InitRotated(0d, 0d, -rotation.z - Math.PI);
			newMatrix.PostTranslate(mirroredPosition);
			Transform(transformation.Matrix.Inverse(), createUndoEntry);
			Transform(newMatrix, createUndoEntry);

			Line2 normalLine = new Line2(Vector2.zeroVector, new Vector2(refNormal));
			double angle = mirrorLine.Angle - normalLine.Angle;
			refNormal.RotateZ(angle*2d);
			refNormal.Normalize();

			newMatrix.InitRotated(0d, 0d, rotation.z + Math.PI);
			refNormal.Rotate(Vector3.zeroVector, axis, rotation.z + Math.PI);
			newMatrix.PostTranslate(mirroredPosition);
			Transform(newMatrix, createUndoEntry);

			OpeningObjectProperties openingObjectProps = OpeningObjectProps;
			if (openingObjectProps != null && openingObjectProps.ChoosableHinge)
			{
				openingObjectProps.LeftHinge = !openingObjectProps.LeftHinge;
			}

			// Doors also flip their opening direction, so the swing stays on the mirrored side.
			if (this is BaseDoor)
			{
				OnChangeOpeningDirection(null, null);
			}

			refNormal.Normalize();
		}

		#endregion

		#region Snapping and pasting

		/// <summary>
		/// Snapping is allowed only between openings in different parents whose normals are equal
		/// or opposite.
		/// </summary>
		public bool CheckValid(ISnapable otherSnabObject)
		{
			BaseOpening otherOpening = otherSnabObject as BaseOpening;
			if ((object) otherOpening.Parent == Parent)
			{
				return false;
			}
			if (otherOpening.RefNormal != RefNormal && otherOpening.RefNormal != RefNormal*-1d)
			{
				return false;
			}
			return true;
		}

		public SnapOptions SnapOptions
		{
			get { return SnapOptions.All; }
		}

		public Vector3List RestrictedDirs { get; private set; }

		/// <summary>
		/// Snap geometry is the plain rectangular outline: the rabbet type is switched off while it
		/// is built and restored afterwards, and the result is flattened to the z of its first
		/// point. Movement is restricted to ±normal.
		/// </summary>
		public IGeo3D GetSnapGeo(ViewMan viewMan = null)
		{
			RestrictedDirs.Clear();
			RestrictedDirs.Add(RefNormal);
			RestrictedDirs.Add(-RefNormal);

			RabbetType rabbetType = OpeningProps.RabbetType;
			OpeningProps.RabbetType = RabbetType.None;
			Poly3 topViewPoly = GetTopViewPoly();
			OpeningProps.RabbetType = rabbetType;

			if (topViewPoly != null)
			{
				topViewPoly.Transform(Transformation.Matrix);
				topViewPoly.Translate(0d, 0d, -topViewPoly.Points[0].z);
				return topViewPoly;
			}
			return null;
		}

		public List<Type> IncludeSnapTypes
		{
			get { return includeSnapTypes; }
		}

		/// <summary>
		/// Accepts a paste of the opening alone, or of the opening followed by a sill text; more
		/// than two objects are refused.
		/// </summary>
		public virtual bool CheckChildren(BaseObjectCollList objects, out PasteObjectEventArgs args)
		{
			args = null;
			if (objects.Count > 2)
			{
				return false;
			}

			if (objects.Count == 1 || objects[1] is BSillText)
			{
				args = new PasteObjectEventArgs(objects);
				return true;
			}
			return false;
		}

		#endregion

		#region Further overrides

		public override bool VisuObjectReverted
		{
			get { return mirrorOpeningSolid; }
		}

		/// <summary>
		/// Removes the saved group transform and applies the group's current one. The normal is
		/// turned by the change in Z rotation, and the solid, measure texts and parent cut are
		/// rebuilt.
		/// </summary>
		public override void FinalizeGroupDissolving(bool move)
		{
			base.FinalizeGroupDissolving(false);

			Vector3 scale = new Vector3();
			Vector3 translation = new Vector3();
			Vector3 oldRotation = new Vector3();
			Vector3 shear = new Vector3();
			Matrix4.Decompose(transformation.Matrix, scale, translation, oldRotation, shear);

			Transform(parentGroup.SavedGroup.Transformation.Inverse(), false);
			Transform(parentGroup.Transformation.Matrix, false);

			translation = new Vector3();
			Vector3 newRotation = new Vector3();
			shear = new Vector3();
			Matrix4.Decompose(transformation.Matrix, scale, translation, newRotation, shear);

			refNormal.Rotate(Vector3.zeroVector, Vector3.unitZ, newRotation.z - oldRotation.z);
			refNormal.Normalize();
			ConstructSolidGeometry();
			ValidateMeasureText(false);
			(Parent as AECElement)?.CutOutOpening(this);
		}

		/// <summary>
		/// The shutter is reloaded before the visual node is built, so the node includes its
		/// current model.
		/// </summary>
		public override ISceneNode CreateVisualizationObject()
		{
			UpdateShutter(true);
			return GetVisualizationObject();
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
			DrawCustom = true;
			SetElementVisibility(viewMan);
			base.Insert3DRep(viewMan);
		}

		/// <summary>
		/// The top-view drawing depends on selection through GetMeasuring, so it is removed and
		/// rebuilt, but only while the opening is still on its foil.
		/// </summary>
		public override void Deselect(ViewMan viewMan)
		{
			if (viewMan is ViewManTopView)
			{
				RemoveRepresentation(viewMan, true);
				base.Deselect(viewMan);
				if (objectFoil != null && objectFoil.BaseObjectList.Contains(this))
				{
					viewMan.InsertRepresentation(this);
				}
			}
			else
			{
				base.Deselect(viewMan);
			}
		}

		public override void Select(ViewMan viewMan)
		{
			if (viewMan is ViewManTopView)
			{
				RemoveRepresentation(viewMan, true);
				base.Select(viewMan);
				if (objectFoil != null && objectFoil.BaseObjectList.Contains(this))
				{
					viewMan.InsertRepresentation(this);
				}
			}
			else
			{
				base.Select(viewMan);
			}
		}

		/// <summary>
		/// Moves the opening so the measured distance becomes the entered value. With 1.2 measured
		/// and 1.5 entered it moves 0.3 along the measure line, outward or inward as the line's
		/// info says.
		/// </summary>
		public override void ViewMapButtonPressed(ViewMapButton button)
		{
			MeasureLineInfo info = button.Data as MeasureLineInfo;
			if (info == null)
			{
				return;
			}

			double distance = Util.Round(info.Line.Length, 3);
			ChangeElementDialog dialog = new ChangeElementDialog();
			dialog.Initialize(button.DevicePos, Strings.strMoveOpening, Strings.strDistance, Util.Abs(distance), null);
			if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				double delta = dialog.Length - distance;
				Vector3 moveBy = new Vector3(info.Line.CreateCollinearPoint(info.MoveOuter ? delta : -delta) - info.Line.p1);
				Document.MoveObject(this, moveBy, true);
			}
		}

		public override bool IsActive
		{
			get { return Document.SelectedObjects.Count == 1 && Document.SelectedObjects[0].ObjectGuid == ObjectGuid; }
		}

		public override IGeo2D Hull
		{
			get { return new Poly2(GetTopViewPoly(), Util.AxisType.Z); }
		}

		/// <summary>
		/// Text sits on the side opposite the normal, 0.5 beyond half the wall thickness.
		/// </summary>
		public override Vector3 GetTextPosition()
		{
			Vector3 position = transformation.ExtractTranslate();
			BaseWall wall = Parent as BaseWall;
			if (wall != null)
			{
				position -= refNormal*(wall.Thickness/2d + 0.5);
			}
			return position;
		}

		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
			base.UpdateModified(eventArgs);
		}

		#endregion

		#region Nested types

		public enum AdditionalElementVisibleType
		{
			Shutter = 0,
			Lintel = 1,
			Folds = 2,
		}

		/// <summary>
		/// These values are the childTextIndex arguments of the GetAuto methods: 0 is the sill
		/// level, 1 the height and 2 the width.
		/// </summary>
		public enum ChildTextType
		{
			SillText = 0,
			LeftMeasureText = 1,
			RightMeasureText = 2,
		}

		/// <summary>
		/// Inside and Outside apply the rabbet in GetOpeningPoly2; Element and the rest give the
		/// unrabbeted contour there.
		/// </summary>
		public enum OpeningContourType
		{
			Inside = 0,
			Outside = 1,
			Element = 2,
			// The callers name these; each has its own value.
			ExtRec, Outer, Structural, World,
		}

		#endregion
	}
}
