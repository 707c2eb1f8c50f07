/*
 * Turns picked points into a filled rectangle object and inserts it into the document. When the
 * base rectangle tool reports completion, InsertRect derives four corners according to the
 * rectangle type. CreateBaseRect then rejects degenerate shapes and assembles the fill and
 * rounding properties, and the points are cleared for the next rectangle. The tool returns Wait
 * after every point, so it stays active.
 */
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.PlugIns.Graphics2D
{
	public class RectTool : ToolRectangle
	{
		private readonly Filled2DProperties filledProps;

		public RectTool(Document doc, BFoil foil, string undoText, int nPoints, RectType rectType)
			: base(doc, foil, undoText, null, ExclusiveMode.None, nPoints, rectType)
		{
			restrictToWorkingPlane = false;
			adjustAtObjectFlags = SnapOnObjectFlags.VertPoints | SnapOnObjectFlags.SegmentOrEdgePoints;
			filledProps = (Filled2DProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseRect), 0);
			if (filledProps == null) filledProps = new Filled2DProperties(typeof(BaseRect), 0, Filled2DType.Filled);
			CreateDefaultCursor(false);
		}

		public override BasePropertiesCollList Properties
		{
			get
			{
				BasePropertiesCollList props = new BasePropertiesCollList();
				props.Add(filledProps);
				return props;
			}
		}

		protected override Result TransferPoint(Vector3 point)
		{
			// The base result only serves to detect completion; Wait is returned in every case,
			// including when the rectangle was rejected or not inserted.
			if (ToolStack.Kind(base.TransferPoint(point)) == ToolStack.Kind(Result.Completed))
			{
				InsertRect();
				Points.Clear();
			}
			return Result.Wait;
		}

		/// <summary>
		/// Width and height are the lengths of sides p1–p2 and p1–p4, so the corners must be passed
		/// in order around the rectangle. Returns null, optionally after an error box, if either
		/// side is near zero. Otherwise the rectangle gets filledProps plus the stored
		/// rounded-corner properties, or a default set when none are stored. Being virtual, derived
		/// tools can build a different rectangle from the same corners.
		/// </summary>
		protected virtual BaseRect CreateBaseRect(bool viewSpecific, Vector3 p1, Vector3 p2, Vector3 p3, Vector3 p4, bool showUserMessage)
		{
			// make sure we're not dragging a zero area
			double w = p1.GetDistanceTo(p2), h = p1.GetDistanceTo(p4);
			if (Util.NearZero(w) || Util.NearZero(h))
			{
				if (showUserMessage)
					MessageBox.Show(null, ResourceHelper.GetString("msgBoxZeroSize"), ResourceHelper.GetString("strUserValidationTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return null;
			}
			BasePropertiesCollList propColl = new BasePropertiesCollList();
			propColl.Add(filledProps);
			BasePropertiesCollList rectProps = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseRect), 0);
			object obj = rectProps != null ? rectProps.GetTypedObject(typeof(BaseRectRoundedProperties)) : null;
			BaseRectRoundedProperties rrProps = obj as BaseRectRoundedProperties;
			if (rrProps != null)
			{
				propColl.Add(rrProps);
			}
			else
			{
				propColl.Add(new BaseRectRoundedProperties(typeof(BaseRect), 0));
			}
			return new BaseRect(document, viewSpecific, p1, p2, p3, p4, propColl, true);
		}

		private void InsertRect()
		{
			// create a rectangle and store it in the current document
			ViewMan2D vMap2 = currentViewMap.ViewMan as ViewMan2D;
			// Without a 2D view manager under the current view nothing is inserted, whatever the
			// rectangle type.
			if (vMap2 == null) return;
			bool viewSpecific = vMap2.PrefersViewSpecific;

			switch (Type)
			{
				case RectType.Corners:
				case RectType.MIDDLE:
				{
						// The two picked points are opposite corners, and in view-manager
						// coordinates the other two corners swap their x and y, keeping the
						// rectangle aligned with the view. E.g. (0,0) and (4,2) give p1 (0,0), p2
						// (0,2), p3 (4,2), p4 (4,0): side p1–p2 is 2 and side p1–p4 is 4 before
						// mapping back to world coordinates.
						Vector2 point0 = new Vector2(vMap2.WCtoViewManC(Points[0]));
						Vector2 point1 = new Vector2(vMap2.WCtoViewManC(Points[1]));
						Vector2 point2 = new Vector2(point0.x, point1.y);
						Vector2 point3 = new Vector2(point1.x, point0.y);
						Vector3 p1 = vMap2.ViewManCtoWC(new Vector3(point0));
						Vector3 p2 = vMap2.ViewManCtoWC(new Vector3(point2));
						Vector3 p3 = vMap2.ViewManCtoWC(new Vector3(point1));
						Vector3 p4 = vMap2.ViewManCtoWC(new Vector3(point3));
						BaseRect rect;
						if ((rect = CreateBaseRect(viewSpecific, p1, p2, p3, p4, true)) == null) return;
						// View-specific rectangles from this case go into the current view; the
						// diagonal case uses the start view instead.
						if (rect.IsViewSpecific) document.InsertExclusively(rect, currentViewMap, undoText);
						else document.Insert(rect, foil, undoText);
					}
					break;
				case RectType.Diagonal:
				case RectType.LOWERRIGHTUPPERLEFT:
					{
						// Points[0] and Points[1] form one side and Points[2] sets the opposite
						// side: its offset from the nearest point on that line is added to both
						// ends. E.g. (0,0,0), (4,0,0) and (1,3,0) give foot (1,0,0), offset
						// (0,3,0) and corners (0,0,0), (0,3,0), (4,3,0), (4,0,0). This relies on
						// three points being present.
						Vector3 pos = new Line3(Points[0], Points[1]).PerpendicularPoint(Points[2]);
						Vector3 delta = Points[2] - pos;
						Vector3 p1 = Points[0];
						Vector3 p2 = Points[0] + delta;
						Vector3 p3 = Points[1] + delta;
						Vector3 p4 = Points[1];
						BaseRect rect;
						if ((rect = CreateBaseRect(viewSpecific, p1, p2, p3, p4, true)) == null) return;
						if (rect.IsViewSpecific) document.InsertExclusively(rect, startViewMap, undoText);
						else document.Insert(rect, foil, undoText);
					}
					break;
			}
		}
	}
}
