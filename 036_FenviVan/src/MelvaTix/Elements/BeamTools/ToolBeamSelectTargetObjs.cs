/*
 * A selection tool that picks either the beam under the point or, when no beam is hit, a plane
 * snapped through a Line3 or a BGuide3D. A snapped plane is stored as a new BGuide3D whose Tag is
 * the PlanePN. That PlanePN's Point.Tag holds the triangles from CreateTrianglesFromLine, and its
 * Tag holds the snapped object. DrawTarget walks back along this tag chain to draw beams as
 * targets and the triangles as planes. AddSelectedPlane toggles, replaces or appends the guide in
 * selectedObj, fires the selection event and redraws.
 */
using System;
using System.Text;
using System.Drawing;

using Torvolio.PrilaZo;

using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.CyMath;

using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore.Guides;
using FenviVan.MelvaTix.Tools;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyNcStruct.Lib3D;

namespace FenviVan.MelvaTix.Elements.BeamTools
{
	/// <summary>
	/// Tool class for selecting target objects: beams, or planes through lines and guides.
	/// </summary>
	public class ToolBeamSelectTargetObjs : ToolBeamSelect
	{
		/// <summary>
		/// 'ToolBeamSelectTargetObjs'-contructor.
		/// </summary>
		/// <param name="doc"></param>
		/// <param name="foil"></param>
		/// <param name="undoText"></param>
		/// <param name="cursor"></param>
		/// <param name="selTypeList"></param>
		public ToolBeamSelectTargetObjs(Document doc, BFoil foil, string undoText, Cursor cursor, TypeList selTypeList)
			: base(doc, foil, undoText, cursor, selTypeList)
		{
			this.flags = ToolFlags.Restricted;
			if (cursor == null)
			{
				CursorBeamSelect pointcursor = new CursorBeamSelect(this);
				// Unlike the side tools, this cursor uses boxArrow and plane rather than boxPlane.
				pointcursor.cursorFlags = CursorBeamSelectFlags.boxed | CursorBeamSelectFlags.boxArrow |CursorBeamSelectFlags.plane;
				this.cursor = pointcursor;
			}
		}

		internal override void DrawTarget()
		{
			CursorBeamSelect cur = this.Cursor as CursorBeamSelect;
			if (cur == null)
			{
				return;
			}
			cur.ClearTargetBeams();
			// Both lists are cleared so the cursor shows only what selectedObj now holds.
			cur.ClearPlanes();
			
			foreach (IBaseObject i1 in selectedObj)
			{
				// Every selected object must be a BaseObject or the cast throws.
				BaseObject tmpBaseObj = (BaseObject)i1;
				
				AECNcNodeElement beam = tmpBaseObj as AECNcNodeElement;
				if (beam != null)
				{
					cur.AddTargetBeam(new TargetBeam(beam));
				}
				else
				{
					// Guides in the selection are the ones AddSelectedPlane creates, so their Tag
					// is expected to be a PlanePN.
					BGuide3D g = tmpBaseObj as BGuide3D;
					if (g != null)
					{
						PlanePN pn = g.Tag as PlanePN;
						if(pn != null)
						{
							Triangle3List tri = pn.Point.Tag as Triangle3List;
							if(tri != null)
							{
								// Each triangle gets the plane's Tag, which is the snapped Line3
								// or BGuide3D.
								foreach(Triangle3 t in tri)
								{
									t.Tag = pn.Tag;
								}
								cur.AddPlane(tri);
							}
						}
					}
				}
			}
		}
		
		/// <summary>
		/// Sets the current status bar text for this special tool class.
		/// </summary>
		public override void SetStatusbarText()
		{
			base.SetStatusbarText();
			
			string x = "";
			if (statusTodo.Length < 1)
				x = ResourceHelper.GetString("statusToolBeamSelectTargetObjs");
			else
				x = statusTodo;
			
			if (this.SelectionCount == 1) {
				Torvolio.CyCore.Application.StatusbarText = statusText + ResourceHelper.GetString("statusSeparator")
					+ x + ResourceHelper.GetString("statusSpace") + ResourceHelper.GetString("statusToolNextStep");
			}
			else {
				Torvolio.CyCore.Application.StatusbarText = statusText + ResourceHelper.GetString("statusSeparator")
					+ x + ResourceHelper.GetString("statusSpace") + ResourceHelper.GetString("statusToolSelectMulti")
					+ ResourceHelper.GetString("statusSpace") + ResourceHelper.GetString("statusToolNextStep");
			}
		}
		
		/// <summary>
		/// TransferPoint selects the beam under the point, or else a plane through the line or guide under the cursor.
		/// </summary>
		/// <param name="point">The point that is passed by the tool.</param>
		protected override Result TransferPoint(Vector3 point)
		{
			AECNcNodeElement beam = this.SnapBeamComponents(point);
			
			if (beam != null) {
				// The beam's Bough.Tag receives a clone of the picked point.
				beam.Bough.Tag = point.Clone() as Vector3;
				AddSelectedObject(ShiftSelectionActive, beam);
			}
			else {
				object obj;
				PlanePN rayPN = SnapPlanePN(out obj);
				
				// Without a snapped plane the click selects nothing and the tool keeps running.
				if (rayPN == null) return Result.Running;
					
				if (obj is Line3) {
					Line3 l = obj as Line3;
					// The screen position comes from currentPoint, not from point, and is turned
					// into a view ray to intersect with the line.
					System.Drawing.Point clicked = CurrentViewMap.WCtoDC(currentPoint);
					Ray ray = (CurrentViewMap as ViewMapGeo ).GetViewRay(clicked);
					RayXYZ ra = new RayXYZ(false, ray.origin, ray.direction);
					RayXYZ rb = new RayXYZ(true, l.p1, l.p2);
					Vector3 v = RayXYZ.InterSectionTwoRays(rb, ra);
					// If the rays meet, the snapped line itself is changed in place to a segment
					// of length 10 centred on the intersection. The offset is the unit direction ×
					// 0.5 × 10 = 5, so an intersection at (0,0,0) on an x-aligned line gives p1 =
					// (5,0,0) and p2 = (-5,0,0). If they do not meet, the line is left unchanged.
					if (v != null) {
						double dist = 10;
						Vector3 dir = Vector3.Normalize(rb.Dir) * 0.5 * dist;
						l.p1.CopyValuesFrom(v + dir);
						l.p2.CopyValuesFrom(v - dir);
					}
					
					// DrawTarget later reads these triangles from rayPN.Point.Tag.
					rayPN.Point.Tag = this.CreateTrianglesFromLine(l, rayPN, point);
					rayPN.Tag = obj;
					AddSelectedPlane(ShiftSelectionActive, rayPN, l);
				}
				else if (obj is BGuide3D) {
					BGuide3D g = obj as BGuide3D;
					// A guide is used over its full P1–P2 length, without the shortening applied
					// to lines.
					Line3 l = new Line3(g.P1, g.P2);
					rayPN.Point.Tag = this.CreateTrianglesFromLine(l, rayPN, point);
					rayPN.Tag = obj;
					AddSelectedPlane(ShiftSelectionActive, rayPN, l);
				}
			}
			return Result.Running;
		}
		
		/// <summary>
		/// Wraps the plane as a BGuide3D on l3, using a Plane with pln.Normal through l3.p1. If a
		/// selected guide matches it, that guide is removed. Otherwise the new guide is added under
		/// the rules below.
		/// </summary>
		protected Result AddSelectedPlane(bool multiSelect, PlanePN pln, Line3 l3)
		{
			Plane fp = new Plane(pln.Normal, l3.p1);
			BGuide3D objG = new BGuide3D(document, Torvolio.CyCore.Guides.GuideLineExtensionType.SraightLineTwoPoint, null, l3.p1, l3.p2, fp);
			objG.Tag = pln;
			
			int count = -1;
			for (int i = 0; i < selectedObj.Count; i++) {
				BGuide3D curr = selectedObj[i] as BGuide3D;
				if (curr != null) {
					// A match needs P1 within 0.0001 of P1 and P2 within 0.0001 of P2. The same
					// segment with reversed endpoints is not a match.
					if (curr.P1.GetDistanceTo(objG.P1) < 0.0001 && curr.P2.GetDistanceTo(objG.P2) < 0.0001) {
						count = i;
						break;
					}
				}
			}
			
			// Picking an already selected plane again deselects it, and the new guide is
			// discarded.
			if (count >= 0) {
				selectedObj.RemoveAt(count);
			}
			else if (SelectionCount != 0 && selectedObj.Count >= SelectionCount && multiSelect != false) {
				selectedObj.RemoveAt(selectedObj.Count - 1);
				selectedObj.Add(objG as IBaseObject);
			}
			else if (SelectionCount == 0 && multiSelect != false) {
				selectedObj.Add(objG);
			}
			else if (multiSelect) {
				selectedObj.Add(objG);
			}
			else {
				selectedObj.Clear();
				selectedObj.Add(objG);
			}
			// The event fires for removals as well as additions, and carries the PlanePN.
			FireOnSelectedObject(this, new ToolEventSenderArgs(pln));
			
			this.DrawTarget();
			return Result.Running;
		}
	}
}
