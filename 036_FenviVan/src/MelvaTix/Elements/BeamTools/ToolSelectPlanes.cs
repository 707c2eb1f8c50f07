/*
 * Collects planes picked in the 3D view for a parent nestable tool. TransferPoint snaps a plane,
 * hangs triangles on its point's Tag taken from a snapped line, guide or element surface, and
 * hands it to AddSelectedObject, which toggles it in selectedPln and rebuilds the beam-select
 * cursor. Holding Shift switches to multi-selection unless SingleSelection is set. A three-point
 * plane sub-tool can be pushed from the context menu, and its plane arrives through
 * OnDataReceived.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore;


using Torvolio.CaltaRa.Elements;

using Torvolio.CyGUI;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.PrilaZo;

using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Tools;
using FenviVan.MelvaTix.Resources;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;

namespace FenviVan.MelvaTix.Elements.BeamTools
{
	public class ToolSelectPlanes : ToolNestable
	{
		protected bool _singleSelection = false;
		public bool SingleSelection
		{
			get { return _singleSelection; }
			set { _singleSelection = value; }
		}

		/// <summary>
		/// Current selection; AddSelectedObject removes a plane that matches an existing entry
		/// instead of adding a duplicate.
		/// </summary>
		public List<PlanePN> selectedPln = new List<PlanePN>();
		/// <summary>
		/// statusText prefixes the status bar, and a non-empty statusTodo replaces the default
		/// prompt.
		/// </summary>
		public string statusText = "";
		public string statusTodo = "";

		public ToolSelectPlanes(Torvolio.CyCore.Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor)
			: base(doc, foil, undoText, cursor, (TypeList)null)
		{
			flags = Tool.ToolFlags.enableUndoRedo;
		}

		public override Tool.Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			// Return leaves through LeaveObject directly, without the non-empty check that the end
			// menu entry makes.
			if (e.KeyCode == Keys.Return)
			{
				return LeaveObject();
			}
			else if (e.KeyCode == Keys.ShiftKey && !_singleSelection)
			{
				// Multi-selection lasts only while Shift is held; OnKeyUp clears it on any Shift
				// release.
				ShiftSelectionActive = true;
				return Tool.Result.success;
			}

			return base.OnKeyDown(sender, e, viewMap);
		}

		public override Tool.Result OnKeyUp(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			if (e.KeyCode == Keys.ShiftKey)
			{
				ShiftSelectionActive = false;
			}
			return base.OnKeyUp(sender, e, viewMap);
		}

		public override Tool.Result OnMouseUp(object sender, System.Windows.Forms.MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
		{
			base.OnMouseUp(sender, e, viewMap, contextMenu);

			// Ha jobb egérgombbal kattintottak, akkor a követező menüt kell megjelenítenünk.
			if (e.Button == MouseButtons.Right && contextMenu != null)
			{
				menu = contextMenu;
				InitContextMenu();
			}

			return Tool.Result.success;
		}

		public override void Menu_ExitClick(object sender, System.EventArgs e)
		{
			base.Menu_ExitClick(sender, e);
			document.ToolStack.Pop(Tool.Result.canceled);
		}

		protected Tool.Result AddSelectedObject(bool multiSelect, PlanePN pln)
		{
			// Amennyiben ez a felület már a kiválasztott felületeink között található akkor azt töröljük.
			int i = -1;

			// A túlzott mértékű lebegőpontos hibák kiküszöbölése miatt a felügleteket nem referenciákkal hasonlítjuk össze.
			// Kényszerítő határtávolságot alkalmazunk.
			for (i = 0; i < selectedPln.Count; i++)
			{
				// Two planes match when the new point lies within 0.0001 of the stored plane and
				// the dot product of the normals is within 0.0001 of 1, so planes with opposite
				// normals count as different: a dot of 0.99995 matches, -1 does not.
				if (
						selectedPln[i].DistanceToPointAbs(pln.Point) < 0.0001
						&&
						Util.Abs(Vector3.DotProduct(selectedPln[i].Normal, pln.Normal) - 1.0) < 0.0001
					)
				{
					break;
				}
			}

			// Amennyiben talált ilyen felület akkor azt eltávolítjuk, ahelyett hogy hozzáadnánk.
			if (i < selectedPln.Count && i >= 0)
			{
				selectedPln.RemoveAt(i);
			}

			// Amennyiben ez a felület még nem került kiválasztásra, akkor azt hozzáadjuk.
			else
			{
				// Once SelectionCount is reached, the last entry is swapped for the new plane:
				// with SelectionCount 2 and [A, B], a Shift-click on C gives [A, C]. Without Shift
				// the list shrinks to the single new plane.
				if (selectedPln.Count >= this.SelectionCount && multiSelect == true)
				{
					selectedPln.RemoveAt(selectedPln.Count - 1);
					selectedPln.Add(pln);
				}
				else if (multiSelect == true)
				{
					selectedPln.Add(pln);
				}
				else
				{
					selectedPln.Clear();
					selectedPln.Add(pln);
				}
			}
			FireOnSelectedObject(this, new ToolEventSenderArgs(pln));

			AdaptToCursorBeamSelect();
			return Tool.Result.success;
		}

		private void AdaptToCursorBeamSelect()
		{
			CursorBeamSelect cbs = Cursor as CursorBeamSelect;
			if (cbs == null)
			{
				return;
			}

			// Nyalábkivágás felületek
			cbs.ClearPlanes();
			// The cursor's planes are rebuilt from the whole selection; each triangle is tagged
			// with its plane's snapped object, and planes whose point tag holds no triangle list
			// are not drawn.
			foreach (PlanePN pln in selectedPln)
			{
				Triangle3List tList = pln.Point.Tag as Triangle3List;
				if (tList != null)
				{
					foreach (Triangle3 tmpTri in tList)
					{
						tmpTri.Tag = pln.Tag;
					}
					cbs.AddPlane(tList);
				}
			}
		}

		protected override Tool.Result TransferPoint(Vector3 point)
		{
			try
			{
				Object snappedObject;
				PlanePN plPN = SnapPlanePN(out snappedObject);
				if (plPN == null)
				{
					return Tool.Result.success;
				}

				// Line and guide snaps build triangles from a line, element snaps use the surface
				// under the cursor, and any other snap or a missing surface ends the click without
				// selecting.
				if (snappedObject is Line3)
				{
					Line3 ln = snappedObject as Line3;
					plPN.Point.Tag = CreateTrianglesFromLine(ln, plPN, point);
				}
				else if (snappedObject is BGuide3D)
				{
					BGuide3D guide = snappedObject as BGuide3D;
					Line3 ln = new Line3(guide.P1, guide.P2);
					plPN.Point.Tag = CreateTrianglesFromLine(ln, plPN, point);
				}
				else if (snappedObject is AECElement)
				{
					Triangle3List thisSurface = (CursorMulti3D.SurfaceUnderCursor(this, point));
					if (thisSurface == null) 
						return Tool.Result.success;
					plPN.Point.Tag = thisSurface;
				}
				else
                {
					return Tool.Result.success;
                }

				// The snapped object becomes the plane's Tag, which AdaptToCursorBeamSelect later
				// copies onto every triangle.
				plPN.Tag = snappedObject;
				return AddSelectedObject(ShiftSelectionActive, plPN);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}

			return Tool.Result.success;
		}
		
		public override void OnDeactivate(Tool.Result result)
		{
			// return back to the parent
			ToolNestable parent = Parent;
			// The parent is told the sub-tool was canceled for every result, including a
			// successful exit.
			if (parent != null)
			{
				parent.SubToolCanceled();
			}

			base.OnDeactivate(result);
		}

		public override void OnDataReceived(Tool.Result result)
		{
			base.OnDataReceived(result);
			if (this.resultingObject is ToolSelectPlane3P)
			{
				ToolSelectPlane3P plane3p = this.resultingObject as ToolSelectPlane3P;
				if (plane3p != null)
				{
					// A plane from the three-point sub-tool is always passed as multi-selection,
					// so it is added or toggled off whether or not Shift is held.
					this.AddSelectedObject(true, plane3p.inputPlane);
				}
			}
		}

		public override void SetStatusbarText()
		{
			base.SetStatusbarText();
			string msg = "";
			if (statusTodo == null || statusTodo.Length < 1)
			{
				if (SingleSelection == false)
					msg = ResourceHelper.GetString("statusToolSelectPlanes");
				else
					msg = ResourceHelper.GetString("statusToolSelectPlane");
			}
			else
			{
				msg = statusTodo;
			}

			// In multi-selection mode a hint about selecting several planes goes before the
			// last-step hint.
			if(SingleSelection == true)
			{ 
				Torvolio.CyCore.Application.StatusbarText = this.statusText + ResourceHelper.GetString("statusSeparator") +
				msg + ResourceHelper.GetString("statusSpace") + ResourceHelper.GetString("statusToolLastStep");
			}
			else
			{
				Torvolio.CyCore.Application.StatusbarText = this.statusText + ResourceHelper.GetString("statusSeparator") +
					msg + ResourceHelper.GetString("statusSpace") + ResourceHelper.GetString("statusToolSelectMulti") + ResourceHelper.GetString("statusSpace") + ResourceHelper.GetString("statusToolLastStep");
			}
		}

		private void InitContextMenu()
		{
			ViewMapGeo.ContextMenuAddItem(this.menu, Strings.mnuToolBeamSelectionEnd,
				new EventHandler(this.Menu_BeamSelectionEnd), null, null, Shortcut.None, true, 0);

			ViewMapGeo.ContextMenuAddItem(this.menu, "-", null, null, null, Shortcut.None, true,
				1);

			// The three-point plane entry and its separator are offered only when several planes
			// may be chosen.
			if (SingleSelection == false)
			{
				ViewMapGeo.ContextMenuAddItem(this.menu, Strings.mnuToolBeamSelectionPlane3P,
					new EventHandler(this.Menu_BeamSelectionPlane3P), null, null, Shortcut.None, true, 2);

				ViewMapGeo.ContextMenuAddItem(this.menu, "-", null, null, null, Shortcut.None, true,
					3);

			}
		}

		public void Menu_BeamSelectionPlane3P(object sender, EventArgs e)
		{
			// The sub-tool shares this tool's document, foil, undo text, cursor and status prefix;
			// OnDataReceived picks up its plane when it comes back as resultingObject.
			ToolSelectPlane3P tool = new ToolSelectPlane3P(this.document, this.foil, this.undoText, this.cursor);
			tool.statusText = statusText;
			ToolStack stack = this.document.ToolStack;
			if (stack != null)
			{
				stack.Push(tool, true);
			}
		}

		public void Menu_BeamSelectionEnd(object sender, EventArgs e)
		{
			// With an empty selection the entry does nothing; otherwise the tool finishes before
			// it is popped with the result of LeaveObject.
			if(selectedPln.Count > 0)
{
				ToolStack stack = document.ToolStack;
				if (stack != null)
				{
					Finish(true);
					stack.Pop(this.LeaveObject());
				}
			}
		}
	}
}
