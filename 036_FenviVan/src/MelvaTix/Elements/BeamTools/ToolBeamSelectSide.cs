using System;
using System.Collections.Generic;
using System.Text;
using Torvolio.CyCore;
using FenviVan.MelvaTix.Tools;
using System.Drawing;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements;

namespace FenviVan.MelvaTix.Elements.BeamTools
{
	/// <summary>
	/// Tool class for selecting beams together with the side under the cursor.
	/// </summary>
	public class ToolBeamSelectSide : ToolBeamSelect
	{
		/// <summary>
		/// Public list of picked planes.
		/// </summary>
		public List<PlanePN> selectedPln = new List<PlanePN>();

		/// <summary>
		/// 'ToolBeamSelectSide'-contructor.
		/// </summary>
		/// <param name="doc"></param>
		/// <param name="foil"></param>
		/// <param name="undoText"></param>
		/// <param name="cursor"></param>
		/// <param name="selTypeList"></param>
		public ToolBeamSelectSide(Document doc, BFoil foil, string undoText, Cursor cursor, TypeList selTypeList)
			: base(doc, foil, undoText, cursor, selTypeList)
		{
			this.flags = ToolFlags.Restricted;
			if (cursor == null)
			{
				CursorBeamSelect pointcursor = new CursorBeamSelect(this);
				pointcursor.cursorFlags = CursorBeamSelectFlags.boxed | CursorBeamSelectFlags.boxPlane;
				this.cursor = pointcursor;
			}
		}
		
		/// <summary>
		/// TransferPoint selects the beam under the point, together with the side under the cursor.
		/// </summary>
		/// <param name="point">The point that is passed by the tool.</param>
		protected override Result TransferPoint(Vector3 point)
		{
			AECNcNodeElement beam = this.SnapBeamComponents(point);
			
			if (beam != null) {
				beam.Bough.Tag = point.Clone() as Vector3;
				CursorBeamSelect cur = this.Cursor as CursorBeamSelect;
				
				// Side picking only runs for cursors with boxPlane; otherwise the beam is added
				// alone.
				if (cur != null && FlagSet.AnyFlagsSet(cur.cursorFlags, CursorBeamSelectFlags.boxPlane)) {
					
					Object obj;
					PlanePN rayPN = SnapPlanePN(out obj);
					
					// A face of an element: its triangles under the cursor are attached to the
					// plane and the plane to the picked point.
					if (obj is AECElement) {
						Triangle3List tri =  CursorMulti3D.SurfaceUnderCursor(this, point);
						// No surface under the cursor means the click selects nothing.
						if (tri == null) return Result.Running;
						rayPN.Point.Tag = tri;
						rayPN.Tag = obj;
						(beam.Bough.Tag as Vector3).Tag = rayPN;
					}
					else if (!(obj is Line3)) {
						return Result.Running;
					}
				}
				AddSelectedObject(ShiftSelectionActive, beam);
			}
			return Result.Running;
		}
		
		/// <summary>
		/// Method sets the statusbar texts. 
		/// </summary>
		public override void SetStatusbarText()
		{
			base.SetStatusbarText();
			
			string x = "";
			if (statusTodo.Length < 1)
				x = ResourceHelper.GetString("statusToolBeamSelect");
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
		/// Creates the contextmenu.
		/// </summary>
		public override void FillMenu()
		{
			// Removes the item at index 2 twice, so the items at indices 2 and 3 go; the menu must
			// have at least four items.
			menu.MenuItems.RemoveAt(2);
			menu.MenuItems.RemoveAt(2);
		}	
	}
}
