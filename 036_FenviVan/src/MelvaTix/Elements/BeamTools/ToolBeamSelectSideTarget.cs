/*
 * A beam-side selection tool that draws its selection as target markers on a CursorBeamSelect
 * cursor. Picking is inherited from ToolBeamSelectSide: its TransferPoint snaps the beam and, when
 * the cursor has boxPlane set, the surface under the cursor. DrawTarget rebuilds the cursor's
 * target list from selectedObj. SetStatusbarText builds the status line from resource strings.
 */
using System.Text;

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

namespace FenviVan.MelvaTix.Elements.BeamTools
{
	/// <summary>
	/// Tool class for selecting beam sides, displaying the selected beams as targets.
	/// </summary>
	public class ToolBeamSelectSideTarget : ToolBeamSelectSide
	{
		/// <summary>
		/// 'ToolBeamSelectSideTarget'-contructor.
		/// </summary>
		/// <param name="doc"></param>
		/// <param name="foil"></param>
		/// <param name="undoText"></param>
		/// <param name="cursor"></param>
		/// <param name="selTypeList"></param>
		public ToolBeamSelectSideTarget(Document doc, BFoil foil, string undoText, Cursor cursor, TypeList selTypeList)
			: base(doc, foil, undoText, cursor, selTypeList)
		{
			this.flags = ToolFlags.Restricted;
			// A cursor is built only when the caller passes none. Its boxPlane flag makes the
			// inherited TransferPoint snap a plane as well as the beam.
			if (cursor == null)
			{
				CursorBeamSelect pointcursor = new CursorBeamSelect(this);
				pointcursor.cursorFlags = CursorBeamSelectFlags.boxed | CursorBeamSelectFlags.boxPlane;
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
			// The list is cleared before it is refilled, so a beam that has left selectedObj stops
			// being drawn.
			cur.ClearTargetBeams();
			foreach (IBaseObject obj in selectedObj)
			{
				// The direct cast needs every selected object to be an AECNcNodeElement; any other
				// type throws InvalidCastException.
				AECNcNodeElement beam = (AECNcNodeElement)obj;
				cur.AddTargetBeam(new TargetBeam(beam));
			}
		}
		
		/// <summary>
		/// Sets the current status bar text for this special tool class.
		/// </summary>
		public override void SetStatusbarText()
		{
			base.SetStatusbarText();
			
			string x = "";
			// An empty statusTodo falls back to the default beam-select text.
			if (statusTodo.Length < 1)
				x = ResourceHelper.GetString("statusToolBeamSelect");
			else
				x = statusTodo;
			
			// When exactly one object may be selected, the multi-select hint is left out. Any
			// other SelectionCount, including 0, adds it.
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
	}
}
