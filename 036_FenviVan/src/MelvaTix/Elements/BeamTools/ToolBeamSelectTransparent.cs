/*
 * A beam selection tool that shows its selected beams as transparent through a CursorBeamSelect.
 * DrawTarget rebuilds the document's transparent beams from selectedObj after each change.
 * OnDeactivate removes them when the tool ends without a ResultingObject. Its cursor sets only the
 * boxed flag.
 */
using System.Text;

using Torvolio.PrilaZo;

using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.CyMath;

using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

namespace FenviVan.MelvaTix.Elements.BeamTools
{
	/// <summary>
	/// Tool class for selecting beams, which are displayed transparently while selected.
	/// </summary>
	public class ToolBeamSelectTransparent : ToolBeamSelect
	{
		/// <summary>
		/// 'ToolBeamSelectTransparent'-contructor.
		/// </summary>
		/// <param name="doc"></param>
		/// <param name="foil"></param>
		/// <param name="undoText"></param>
		/// <param name="cursor"></param>
		/// <param name="selTypeList"></param>
		public ToolBeamSelectTransparent(Document doc, BFoil foil, string undoText, Cursor cursor, TypeList selTypeList) : base(doc, foil, undoText, cursor, selTypeList)
		{
			this.flags = ToolFlags.Restricted;
			if (cursor == null)
			{
				CursorBeamSelect pointcursor = new CursorBeamSelect(this);
				pointcursor.cursorFlags = CursorBeamSelectFlags.boxed;
				this.cursor = pointcursor;
			}
		}

		/// <summary>
		/// The transparency is cleared here only when no ResultingObject was produced. Otherwise it
		/// is left in place.
		/// </summary>
		public override void OnDeactivate(Result result)
		{
			if (this.ResultingObject == null)
			{
				CursorBeamSelect cur = this.Cursor as CursorBeamSelect;
				if (cur != null)
				{
					cur.ClearTransparentBeams(this.Document);
				}
			}
			// The transparent beams are cleared before base deactivation runs.
			base.OnDeactivate(result);
		}
		
		internal override void DrawTarget()
		{
			CursorBeamSelect cur = this.Cursor as CursorBeamSelect;
			if (cur == null)
			{
				return;
			}
			// Old transparent beams are removed from the document before the current selection is
			// added again.
			cur.ClearTransparentBeams(this.Document);
			foreach (IBaseObject obj in selectedObj)
			{
				// The cast needs every selected object to be an AECNcNodeElement.
				AECNcNodeElement beam = (AECNcNodeElement)obj;
				cur.AddTransparentBeam(this.Document, new TransparentBeam(beam));
			}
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
			
			// With SelectionCount 1 there is no multi-select hint. Any other value, including 0,
			// adds it.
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
