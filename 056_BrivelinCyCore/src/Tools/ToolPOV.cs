using System;
using Torvolio.CyCore.Graphics3D;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Places a point of view: the first point is where the viewer stands, the second where the
	/// viewer looks. Both are raised by the eye height of a new view point; the view point's
	/// dialog then opens, and a confirmed view point joins the document's view points.
	/// </summary>
	public class ToolPOV : ToolTwoPoints
	{
		public ToolPOV(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			if (result == Result.Done && this.points.Count >= 2)
			{
				PlaceViewPoint(this.points[0], this.points[1]);
			}
			return result;
		}

		private void PlaceViewPoint(Vector3 standPoint, Vector3 lookPoint)
		{
			// standing and looking at the same spot gives no direction
			if (Util.NearZero(standPoint.GetDistanceTo(lookPoint)))
			{
				return;
			}

			BViewPoint viewPoint = new BViewPoint(this.document);
			// the eye height of a new view point over the picked points
			Vector3 eyeHeight = new Vector3(0.0, 0.0, viewPoint.Position.z);
			viewPoint.Position = standPoint + eyeHeight;
			viewPoint.Target = lookPoint + eyeHeight;
			viewPoint.ShowDialog();
		}
	}
}
