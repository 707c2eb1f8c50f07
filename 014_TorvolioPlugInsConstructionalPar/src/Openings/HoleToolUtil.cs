/*
 * Shared insertion step for the polygon and rectangle hole tools. RefNormal picks the direction a
 * hole faces. CreateAndInsertHole uses that normal to rotate a new BaseHole, places the hole at
 * the given position and makes it a child of the wall or ceiling. It then inserts the hole into
 * the document with view managers disabled for the whole change.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements.Openings;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// Utility, common context for Tools of holes
	/// </summary>
	public sealed class HoleToolUtil
	{
		private HoleToolUtil() { } //Not instanciable

		/// <summary>
		/// Ceilings face +Z. For a wall, the inner side's normal is inverted when stepping one
		/// normal length from a point of the view plane lands above that plane. A non-wall element
		/// gives -Y, and any other hole type gives null.
		/// </summary>
		public static Vector3 RefNormal(HoleType holeType, BConstructionalElement insertionObject, Plane viewPlane)
		{
			switch (holeType)
			{
				case HoleType.Ceiling:
					return Vector3.unitZ;
				case HoleType.Wall:
					BaseWall insertionWall = insertionObject as BaseWall;
					if (insertionWall != null)
					{
						Vector3 normal = insertionWall.GetInnerWallSide().GetNormal();
						if (viewPlane != null)
						{
							Vector3 p = viewPlane.GetPointInPlane();
							p += normal;
							if (viewPlane.GetPlaneSide(p) == Util.PlaneSide.Above)
							{
								normal.Invert();
							}
						}
						return normal;
					}
					else
					{
						return Vector3.negativeUnitY;
					}
			}
			return null;
		}

		public static void CreateAndInsertHole(Document doc, BFoil foil, string undoText,
			AECElement insertionParent, BaseOpeningElementContour contour, Vector3 position,
			System.Collections.IList propsList, HoleType holeType, Plane viewPlane)
		{
			// Re-enabled in finally only when this call did the disabling, as the returned flag
			// reports.
			bool viewManich = doc.DisableAllViewMans(ViewManEnableToggleFlags.None | ViewManEnableToggleFlags.KeepViewManFromErasing);
			try
			{
				Vector3 normal = RefNormal(holeType, insertionParent, viewPlane);
				if (holeType == HoleType.Wall)
				{
					Torvolio.CyMath.Geo2D.BBox2 contourBBox = contour.GetBBox();
					BasePropertiesCollList bpc = propsList as BasePropertiesCollList;
					if (bpc != null)
					{
						BaseHoleProperties holeProps = bpc.GetTypedObject(typeof(BaseHoleProperties)) as BaseHoleProperties;
						if (holeProps != null)
						{
							// Parapet height is the hole's lower edge above the working plane:
							// center z 1.50, plane z 0 and contour height 1.00 give 1.00.
							holeProps.ParapetHeight = position.z - foil.WorkingPlane.PlanePoint.z - 0.5 * contourBBox.Height;
						}
					}
				}
				Transform3D tr = new Transform3D();//initial transformation
				// Rotates about Z first and then moves, so the turn happens around the origin,
				// where the contour is centered.
				tr.RotateZ(BaseOpening.GetNormalRotationZ(normal));
				tr.Move(position);
				BaseHole hole = new BaseHole(doc, insertionParent, contour, tr, normal, propsList, holeType, false);
				// erase insertion parent from screen and enter it to file
				doc.ViewManRemove(insertionParent, true);
				insertionParent.AddChildElement(hole, false);
				doc.Insert(hole, foil, undoText); // insert base attribute to parent as child
				// show wall on the screen again
				doc.ViewManInsert(insertionParent, true);

				// Runs after the hole is in the document and attached to its parent.
				hole.AddOpeningToFloorAbove();
			}
			catch (Exception ex)
			{
				// Failures are only logged and not rethrown, so callers cannot tell whether a hole
				// was inserted.
				Logging.Log(null, ex);
			}
			finally
			{
				if (viewManich)
				{
					doc.EnableAllViewMans(true);
				}
			}
		}
	}
}
