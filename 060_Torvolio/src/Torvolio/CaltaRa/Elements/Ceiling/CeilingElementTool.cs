/*
 * Base for tools that place an element onto a ceiling. On each mouse move it finds the ceiling
 * under the cursor, makes it the insertion parent of the element being placed, and sets the cursor
 * point's height within that ceiling. Entering, leaving and switching ceilings toggle the
 * ceiling's transparent drawing. OnChangingPosition then calls ValidatePosition, which for
 * openings clamps the point into the ceiling's bounds and clears validPosition when a corner falls
 * outside the contour. Subclasses supply the cursoring object and may override the cursor and
 * validation hooks.
 */
using System;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTree;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Windows.Forms;

using Torvolio.CyMath;
using static Torvolio.CyMath.Util;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Controls;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;


using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Controls;

using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Layer;

namespace Torvolio.CaltaRa.Elements.Ceiling
{
	public abstract class CeilingElementTool : ToolNPoints
	{
		/// <summary>
		/// Element shown under the cursor while placing; disposed on deactivation.
		/// </summary>
		protected BConstructionalElement cursoringObject;
		protected BaseCeiling insertionCeiling;
		/// <summary>
		/// Set to true before each ValidatePosition call, which may clear it.
		/// </summary>
		protected bool validPosition;

		public CeilingElementTool(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor,
			ExclusiveMode exclusiveMode, int numberOfPoints)
			: base(doc, foil, undoText, cursor, exclusiveMode, numberOfPoints)
		{
			cursoringObject = null;
			insertionCeiling = null;
		}

		public BConstructionalElement CursoringObject
		{
			get { return cursoringObject; }
		}

		public BaseCeiling InsertionCeiling
		{
			get { return insertionCeiling; }
		}

		#region interface BDocumentEntity

		public override BasePropertiesCollList Properties
		{
			get
			{
				// Null until a cursoring object exists; OnPropertiesChanged applies these
				// properties back to it.
				return (cursoringObject != null) ? cursoringObject.Properties : null;
			}
		}

		#endregion

		public override void ToggleInputMode()
		{
			base.ToggleInputMode();

			// Invalidate, refresh the cursor, then redraw the current insertion, the same order
			// OnMouseMove uses after a ceiling change.
			UpdateAllViews(ViewUpdateReason.INVALIDATE_ALL);
			UpdateCursor();
			UpdateAllViews(ViewUpdateReason.INSERT_CURRENT);
		}

		#region interface ITool

		public override void OnDeactivate(Result result)
		{
			base.OnDeactivate(result);

			// Restores normal drawing of the last ceiling under the cursor before the cursoring
			// object is disposed.
			if (insertionCeiling != null)
			{
				insertionCeiling.TransparentVisualization = false;
			}

			if (cursoringObject != null)
			{
				cursoringObject.Dispose();
				cursoringObject = null;
			}
		}

		public override Result OnMouseMove(Object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			base.OnMouseMove(sender, e, viewMap);

			// The previous ceiling tells entering, leaving, switching and moving within one
			// ceiling apart.
			BaseCeiling prevInsertionCeiling = insertionCeiling;

			ObjectDetectionArgs args = new ObjectDetectionArgs();
			args.IncludeTypes.Add(typeof(BaseCeiling));
			args.ActiveFoil = foil;
			insertionCeiling = viewMap.ObjectUnderCursor(e.Location, args) as BaseCeiling;

			bool viewValid = false;
			if (prevInsertionCeiling == null && insertionCeiling != null)
			{
				// enter ceiling
				OnEnteringCeiling();
				OnChangingPosition(false);
				viewValid = true;
			}
			else if (prevInsertionCeiling != null && insertionCeiling == null)
			{
				// exit ceiling
				OnLeavingCeiling(prevInsertionCeiling);
				viewValid = true;
			}
			else if (prevInsertionCeiling != null && insertionCeiling != null && 
				prevInsertionCeiling != insertionCeiling)
			{
				// switch ceiling
				OnLeavingCeiling(prevInsertionCeiling);
				OnEnteringCeiling();
				OnChangingPosition(false);
				viewValid = true;
			}
			else if (insertionCeiling != null)
			{
				// Movement inside the same ceiling redraws within OnChangingPosition; the other
				// cases pass false and redraw once below.
				OnChangingPosition(true);
			}

			if (viewValid)
			{
				UpdateAllViews(ViewUpdateReason.INVALIDATE_ALL);
				UpdateCursor();
				UpdateAllViews(ViewUpdateReason.INSERT_CURRENT);
			}

			return Result.CONTINUE;
		}

		public override void OnPropertiesChanged(int caseID, DialogEventArgs e)
		{
			// Only an OK result applies the dialog data, then refreshes the 3D cursor and toggle
			// offsets from the changed element.
			if (e.DialogResult == DialogResult.OK)
			{
				cursoringObject.ApplyDataToObject(Properties, null);
				UpdateCursor3D();
				UpdateToggleOffsets();
			}
		}

		#endregion

		#region protected members
		protected virtual void OnEnteringCeiling()
		{
			AECElement elem = cursoringObject as AECElement;
			if (elem != null)
			{
				elem.SetInsertionParent(insertionCeiling);
			}
			insertionCeiling.TransparentVisualization = true;
		}

		protected virtual void OnLeavingCeiling(BaseCeiling lastInsertionCeiling)
		{
			AECElement elem = cursoringObject as AECElement;
			if (elem != null)
			{
				elem.SetInsertionParent(null);
			}
			lastInsertionCeiling.TransparentVisualization = false;
		}

		protected virtual void OnChangingPosition(bool updateViews)
		{
			if (updateViews)
			{
				UpdateAllViews(ViewUpdateReason.INVALIDATE_ALL);
			}

			// Height is working plane z plus ceiling Level plus half its thickness: plane z 0,
			// Level -0.2 and thickness 0.2 give -0.1.
			currentPoint.z = foil.WorkingPlane.PlanePoint.z +
				insertionCeiling.CeilingProps.Level + 0.5 * insertionCeiling.Thickness;

			validPosition = true;
			ValidatePosition();

			if (updateViews)
			{
				UpdateAllViews(ViewUpdateReason.INSERT_CURRENT);
			}
		}

		protected virtual void UpdateCursor()
		{
		}

		protected virtual void UpdateCursor3D()
		{
		}

		protected internal void UpdateToggleOffsets()
		{
			// Reset first so the list holds only the cursoring object's current offsets.
			ResetToggleOffsets();
			cursoringObject.AddToggleOffsets(toggleOffsets, Modifications.NON_GEOMETRIC);
		}

		protected virtual void ValidatePosition()
		{
			// Only openings are checked; other elements keep validPosition true.
			BaseOpening opening = CursoringObject as BaseOpening;
			if (opening == null)
				return;

			Poly2 poly2d = new Poly2(opening.GetTopViewPoly(), AxisType.XY);
			poly2d.Translate(currentPoint.x, currentPoint.y);

			// check if the opening fits inside ceiling;
			BBox2 bboxOpening = poly2d.GetBBox();
			BBox2 bboxCeiling = insertionCeiling.Contour.GetBBox();
			// The ceiling box is moved by its transformation's translation so it shares
			// coordinates with currentPoint.
			bboxCeiling.Translate(new Vector2(
				insertionCeiling.Transformation.ExtractTranslate()));

			// Each side is clamped separately, shifting both currentPoint and the opening box:
			// with a ceiling box x from 0 to 5 and an opening box x from 4 to 6, max.x is over by
			// 1, so the point moves by -1 and the box becomes 3 to 5.
			if (bboxOpening.max.y > bboxCeiling.max.y)
			{
				currentPoint.y += bboxCeiling.max.y - bboxOpening.max.y;
				bboxOpening.Translate(0, bboxCeiling.max.y - bboxOpening.max.y);
			}
			if (bboxOpening.min.y < bboxCeiling.min.y)
			{
				currentPoint.y += bboxCeiling.min.y - bboxOpening.min.y;
				bboxOpening.Translate(0, bboxCeiling.min.y - bboxOpening.min.y);
			}
			if (bboxOpening.max.x > bboxCeiling.max.x)
			{
				currentPoint.x += bboxCeiling.max.x - bboxOpening.max.x;
				bboxOpening.Translate(bboxCeiling.max.x - bboxOpening.max.x, 0);
			}
			if (bboxOpening.min.x < bboxCeiling.min.x)
			{
				currentPoint.x += bboxCeiling.min.x - bboxOpening.min.x;
				bboxOpening.Translate(bboxCeiling.min.x - bboxOpening.min.x, 0);
			}

			Vector2 ceilingOffset = new Vector2(insertionCeiling.Transformation.ExtractTranslate());
			// Moved back by the ceiling translation so its corners can be tested against the
			// contour in the ceiling's own coordinates.
			bboxOpening.Translate(-ceilingOffset.x, -ceilingOffset.y);

			Vector2 p0 = new Vector2(bboxOpening.min.x, bboxOpening.max.y);
			Vector2 p1 = new Vector2(bboxOpening.max.x, bboxOpening.max.y);
			Vector2 p2 = new Vector2(bboxOpening.min.x, bboxOpening.min.y);
			Vector2 p3 = new Vector2(bboxOpening.max.x, bboxOpening.min.y);

			// Clamping fits only the bounding box; a non-rectangular contour can still leave a
			// corner outside, which marks the position invalid.
			if (!insertionCeiling.Contour.IsPointInside(p0, true, true) ||
				!insertionCeiling.Contour.IsPointInside(p1, true, true) ||
				!insertionCeiling.Contour.IsPointInside(p2, true, true) ||
				!insertionCeiling.Contour.IsPointInside(p3, true, true))
			{
				validPosition = false;
			}
		}
		#endregion
	}
}
