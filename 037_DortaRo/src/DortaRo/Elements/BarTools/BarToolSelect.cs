namespace DortaRo.Elements.BarTools {
	using System;
	using System.Windows.Forms;
	using System.Drawing;
	using CyCore	= Torvolio.CyCore;
	using CyMath	= Torvolio.CyMath;
	using CyNcStruct = Torvolio.CyNcStruct;
	using RoofConsEx = Torvolio.PlugIns.RoofConsEx;
	using Torvolio.CyNcStruct.CAM;
	using Torvolio.CyNcStruct.Lib3D;
	using Torvolio.CyCore;
	using Torvolio.CyMath;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CyCore.Tools;
	using global::DortaRo.Common.Tools;

	/// <summary>
	/// A tool - A base version for the timber tools.
	/// </summary>
	public class BarToolSelect : TorvolioToolNestable {
		/// <summary>
		/// Ordered selection; AddSelectedObject keeps it within SelectionCount when that is
		/// non-zero.
		/// </summary>
		public CyCore.Collections.BaseObjectCollList selectedObj	= new CyCore.Collections.BaseObjectCollList();
		public String statusText	= "";
		public String statusTodo	= "";

		/// <summary>
		/// Construction
		/// </summary>
		/// <param name="doc">Current document</param>
		/// <param name="foil">Current foil</param>
		/// <param name="calledTool"></param>
		/// <param name="undoText">Undo text</param>
		/// <param name="cursor">maybe used cursor</param>
		/// <param name="selTypeList">Liste der zusuläassigen Typen, die selectiert werden dürfen.</param>
		public BarToolSelect(CyCore.Document doc,CyCore.BFoil foil,CyCore.Tools.Tool calledTool,string undoText,CyCore.Cursors.Cursor cursor, CyCore.Collections.TypeList selTypeList)
			: base( doc, foil, undoText, calledTool, cursor, selTypeList ) {
			// The tool is switched off for recurring use.
			this.flags	= CyCore.Tools.Tool.ToolFlags.RecurringToolOff;

			// With no cursor passed, a boxed bar-selection cursor is created so that picked bars
			// can be highlighted.
			if(Object.ReferenceEquals(cursor, null) == true) {
				Cursor3dSelectBar cursor3dSelectBar1	= new Cursor3dSelectBar(this);
				cursor3dSelectBar1.cursorFlags			= Cursor3dSelectBarFlags.boxed | Cursor3dSelectBarFlags.boxArrow;
				this.cursor								= cursor3dSelectBar1;
			}
		}

		/// <summary>
		/// Keyboard events.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// <param name="viewMap"></param>
		/// <returns></returns>
		public override Tool.Result OnKeyDown(object sender, KeyEventArgs e,CyCore.IViewMapGeo viewMap) {
			// Enter-Taste verlaesst das Objekt.
			if(e.KeyCode == Keys.Return) {
					// Enter ends the selection and returns whatever LeaveObject returns.
					return LeaveObject();
				}
			else if(e.KeyCode == Keys.ShiftKey && this.MultiSelect == true) {
					// ShiftTaste(Mehrfachselektion)
					this.ShiftSelectionActive	= true;
					return Tool.Result.GoOn;
				}
			return base.OnKeyDown(sender,e,viewMap);
		}
		
		/// <summary>
		/// Keyboard events.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// <param name="viewMap"></param>
		/// <returns></returns>
		public override Tool.Result OnKeyUp(object sender, KeyEventArgs e,CyCore.IViewMapGeo viewMap) {
			// ShiftTaste(Mehrfachselektion)
			if(e.KeyCode == Keys.ShiftKey) {
				this.ShiftSelectionActive	= false;
			}
			return base.OnKeyUp( sender, e, viewMap );
		}

		/// <summary>
		/// Mouse events - right-click!
		/// </summary>
		public override CyCore.Tools.Tool.Result OnMouseUp(object sender, MouseEventArgs e,CyCore.IViewMapGeo viewMap,ContextMenu contextMenu) {
			base.OnMouseUp(sender,e,viewMap,contextMenu);
			if(e.Button == MouseButtons.Right && contextMenu != null) {
				menu	= contextMenu;
				FillMenu();
			}
			return CyCore.Tools.Tool.Result.Success;
		}

		/// <summary>
		/// Add a selected object to <code>selectedObj</code>
		/// </summary>
		protected void AddSelectedObject(bool multiSelect, CyCore.BaseObject obj) {
			// Picking an object that is already selected removes it again.
			if(selectedObj.IndexOf( obj ) >= 0) {
					selectedObj.Remove( obj );
			}
			else if ((this.SelectionCount != 0) && (selectedObj.Count >= this.SelectionCount) && (multiSelect != false))	{
				selectedObj.RemoveAt(selectedObj.Count - 1);
				selectedObj.Add(obj);
			}
			else if ((this.SelectionCount == 0) && (multiSelect != false)) {
				selectedObj.Add(obj);
			}
			else if (multiSelect) {
				selectedObj.Add(obj);
			}
			else {
				// Without multi-select, the new pick replaces the whole selection.
				selectedObj.Clear();
				selectedObj.Add(obj);
			}

			FireOnSelectedObject(this, new ToolEventSenderArgs(obj));
			RefreshCursor();

		}

		/// <summary>
		/// Refresh Cursor.
		/// </summary>
		protected virtual void RefreshCursor() {
			Cursor3dSelectBar cursor = Cursor as Cursor3dSelectBar;
			if(cursor == null) return;

			// Remove all bars on the cursor.
			cursor.ClearBars();
			// Then fill the bar elemens in the cursor.
			foreach(IBaseObject o in selectedObj) {
        // The cast throws if the list holds anything other than an AECElement.
        AECElement baseEle = (AECElement)o;
				if(baseEle is FenviVan.MelvaTix.Elements.IBarNcBaseElement) {
					cursor.AddBar(baseEle as FenviVan.MelvaTix.Elements.IBarNcBaseElement);
				}
			}
		}

		/// <summary>
		/// A click does not finish the tool: the selection goes on (with the shift key, several bars) until Exit.
		/// </summary>
		public override CyCore.Tools.Tool.Result MouseDownResult() {
			return CyCore.Tools.Tool.Result.GoOn;
		}

		/// <summary>
		/// Fire events for the selection.
		/// </summary>
		protected override CyCore.Tools.Tool.Result TransferPoint(CyMath.Vector3 point) {
			CyNcStruct.NcNode node = null;

			// this snaps a compontent - might be invisible for some reason
			FenviVan.MelvaTix.Elements.IBarNcBaseElement elm = SnapBarComponents(point);
			if(elm != null) {
				// Node is this is a valid snap..
				node = elm.Bough;

				// select the element as warranted..
				this.AddSelectedObject(this.ShiftSelectionActive, (elm as CyCore.BaseObject));
			}

			if(node != null) {
				// The node keeps the world pick point; in 2D views it is replaced below by the
				// point where the view ray meets the bar's left reference-face ray.
				node.Tag = point.Clone() as CyMath.Vector3;
				// povides some history.. point of intersection
				if(CurrentViewMap.ViewMan is CyCore.ViewMan2D) {
					NcPage page = new NcPage(elm.Bough, CyNcStruct.eRefPageTyp.left, false);
					RayXYZ ray = page.GetRay(0.0, 0.0);
					// Calculate the intersection point using a viewining ray.
					Point pointDC = this.CurrentViewMap.WCtoDC(point);
					Ray ray2 = (this.CurrentViewMap as CyCore.ViewMapGeo).GetViewRay(pointDC);
					RayXYZ vRay = new RayXYZ(false, ray2.origin, ray2.direction);
					Vector3 interSecPoint = RayXYZ.InterSectionTwoRays(ray, vRay);
					if(Object.ReferenceEquals(interSecPoint, null) == false) {
						node.Tag = interSecPoint;
					}

				}
			} // if(node != null)
			return CyCore.Tools.Tool.Result.Success;
		}

		/// <summary>
		/// Set the statusbar text.
		/// </summary> 
		public override void SetStatusbarText() {
			base.SetStatusbarText();
			String strLast	= "";
			if(this.statusTodo.Length < 1) {
				strLast	= RoofConsEx.ResourceHelper.GetString("strStatusBarToolSelect");
			}
			else {
				strLast	= this.statusTodo;
			}
			// The multi-select hint is left out only when exactly one object may be selected.
			if(this.SelectionCount == 1) {
				// default text 
				CyCore.Application.StatusbarText	= this.statusText + RoofConsEx.ResourceHelper.GetString("strStatusSeparator") + strLast + RoofConsEx.ResourceHelper.GetString("strStatusSpace") + RoofConsEx.ResourceHelper.GetString("strStatusToolNextStep");
			} else {
				CyCore.Application.StatusbarText	= this.statusText + RoofConsEx.ResourceHelper.GetString("strStatusSeparator") + strLast + RoofConsEx.ResourceHelper.GetString("strStatusSpace") + RoofConsEx.ResourceHelper.GetString("strStatusToolSelectMulti") + RoofConsEx.ResourceHelper.GetString("strStatusSpace") + RoofConsEx.ResourceHelper.GetString("strStatusToolNextStep");
			}
		}

		/// <summary>
		/// Exit the menu selection
		/// </summary>
		public override void Menu_ExitClick(object sender, EventArgs e) {
			base.Menu_ExitClick(sender,e);
			Document.ToolStack.Pop(CyCore.Tools.Tool.Result.Exit);
		}

		public virtual void  FillMenu() {
		}

		public void  Menu_BarSelectionEnd(object sender, EventArgs e) {
			// Has no effect while nothing is selected.
			if(selectedObj.Count <= 0) return;
			ToolStack ts = this.document.ToolStack;
			if(ts != null) {
				// The tool finishes before it is popped, and the pop receives the result of
				// LeaveObject.
				this.Finish(true);
				ts.Pop(this.LeaveObject());
			}		
		}
	}

}
namespace BarElementHolders {
	internal class BarElementHolder {
		internal FenviVan.MelvaTix.Elements.IBarNcBaseElement Element;

		public BarElementHolder( FenviVan.MelvaTix.Elements.IBarNcBaseElement element ) {
			Element	= element;
		}
	}
	internal class BarElementRefHolder {
		internal FenviVan.MelvaTix.Elements.IBarNcBaseElement Element;

		public BarElementRefHolder( FenviVan.MelvaTix.Elements.IBarNcBaseElement element ) {
			Element	= element;
		}
	}
}
