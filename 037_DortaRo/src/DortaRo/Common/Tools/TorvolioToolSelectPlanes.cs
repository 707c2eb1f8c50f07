/*
 * Lets the user pick one plane, or several, in a 3D view as a nestable sub-tool. Each click goes
 * to TransferPoint, which snaps a plane and stores a triangle list in the plane's Point.Tag. That
 * list is built from a snapped line, from a guide's two endpoints, or from the surface under the
 * cursor for an element; the snapped object goes into the plane's Tag. AddSelectedObject then
 * toggles, adds or replaces the plane in selectedPln, fires the selection event and redraws the
 * highlighted planes on the cursor. Holding Shift switches to adding when multiple selection is
 * allowed.
 */
using System;
using ResourceHelper = Torvolio.PlugIns.RoofConsEx.ResourceHelper;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.RoofConsEx;
using DortaRo.Common;
using DortaRo.Elements.BarTools;
using PlanePN = Torvolio.CyMath.PlanePN;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Application = Torvolio.CyCore.Application;

namespace DortaRo.Common.Tools;

public class TorvolioToolSelectPlanes : TorvolioToolNestable
{
	private bool singleSelection;

	/// <summary>
	/// Ordered selection. UpdateCursorPlanes reads each entry's Point.Tag triangle list and its
	/// Tag.
	/// </summary>
	public List<PlanePN> selectedPln = new List<PlanePN>();

	public string statusText = "";

	/// <summary>
	/// When non-empty, this replaces the default singular or plural prompt in the status bar.
	/// </summary>
	public string statusTodo = "";

	public bool SingleSelection
	{
		get
		{
			return singleSelection;
		}
		set
		{
			singleSelection = value;
		}
	}

	public TorvolioToolSelectPlanes(Document doc, BFoil foil, Tool calledTool, string undoText, Cursor cursor)
		: base(doc, foil, undoText, calledTool, cursor, (TypeList)null)
	{
		flags = Tool.ToolFlags.ReceivesMouseMove;
		// Without a supplied cursor, a select-bar cursor is used. UpdateCursorPlanes only
		// highlights planes on that cursor type.
		if (cursor == null)
		{
			Cursor3dSelectBar cursor3dSelectBar = new Cursor3dSelectBar(this);
			cursor3dSelectBar.cursorFlags = Cursor3dSelectBarFlags.boxed | Cursor3dSelectBarFlags.boxArrow | Cursor3dSelectBarFlags.plane;
			this.cursor = cursor3dSelectBar;
		}
	}

	public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
	{
		if (e.KeyCode == Keys.Return)
		{
			return LeaveObject();
		}
		// Shift only enables adding when multiple selection is allowed. Releasing Shift clears it
		// again.
		if (e.KeyCode == Keys.ShiftKey && !singleSelection)
		{
			ShiftSelectionActive = true;
			return Result.OK;
		}
		// Escape cancels the calling tool, and the key still goes on to the base handler.
		if (e.KeyCode == Keys.Escape && CalledTool != null)
		{
			CalledTool.OnDeactivate(Result.Cancel);
		}
		return base.OnKeyDown(sender, e, viewMap);
	}

	public override Result OnKeyUp(object sender, KeyEventArgs e, IViewMapGeo viewMap)
	{
		if (e.KeyCode == Keys.ShiftKey)
		{
			ShiftSelectionActive = false;
		}
		return base.OnKeyUp(sender, e, viewMap);
	}

	public override Result OnMouseUp(object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
	{
		base.OnMouseUp(sender, e, viewMap, contextMenu);
		if (e.Button == MouseButtons.Right && contextMenu != null)
		{
			menu = contextMenu;
		}
		return Result.OK;
	}

	public override void Menu_ExitClick(object sender, EventArgs e)
	{
		base.Menu_ExitClick(sender, e);
		// The tool is force-popped off the document's tool stack after the base exit handling.
		base.Document.ToolStack.Pop(Result.ForcePop);
	}

	protected Result AddSelectedObject(bool multiSelect, PlanePN pln)
	{
		int existingIndex = -1;
		for (int i = 0; i < selectedPln.Count; i++)
		{
			// A plane counts as a duplicate when its point lies within 0.0001 of an existing plane
			// and the normals point the same way. Opposite normals give a dot product of -1, which
			// is 2 away from 1, so a flipped plane is added as new.
			if (selectedPln[i].DistanceToPointAbs(pln.Point) < 0.0001 && Util.Abs(Vector3.DotProduct(selectedPln[i].Normal, pln.Normal) - 1.0) < 0.0001)
			{
				existingIndex = i;
				break;
			}
		}
		if (existingIndex >= 0)
		{
			// Clicking a plane that is already selected removes it, whether or not Shift is held.
			selectedPln.RemoveAt(existingIndex);
		}
		else if (selectedPln.Count >= SelectionCount && multiSelect)
		{
			// When the list is full, the last entry is replaced. With SelectionCount 2 and [A,B],
			// a Shift-click on C gives [A,C].
			selectedPln.RemoveAt(selectedPln.Count - 1);
			selectedPln.Add(pln);
		}
		else if (multiSelect)
		{
			selectedPln.Add(pln);
		}
		else
		{
			// Without Shift, the whole selection is replaced by the clicked plane.
			selectedPln.Clear();
			selectedPln.Add(pln);
		}
		// The event also fires on removal and carries the clicked plane.
		FireOnSelectedObject(this, new ToolEventSenderArgs(pln));
		UpdateCursorPlanes();
		return Result.OK;
	}

	private void UpdateCursorPlanes()
	{
		if (base.Cursor is Cursor3dSelectBar cursor3dSelectBar)
		{
			cursor3dSelectBar.ClearPlanes();
			foreach (PlanePN item in selectedPln)
			{
				// Planes with no triangle list are not highlighted. Their triangles get the
				// plane's snap object as Tag.
				Triangle3List triangle3List = item.Point.Tag as Triangle3List;
				if (triangle3List == null)
				{
					continue;
				}
				foreach (Triangle3 item2 in triangle3List)
				{
					item2.Tag = item.Tag;
				}
				cursor3dSelectBar.AddPlane(triangle3List);
			}
		}
	}

	protected override Result TransferPoint(Vector3 point)
	{
		try
		{
			object snapObject;
			PlanePN planePN = SnapPlanePN(out snapObject);
			if (planePN == null)
			{
				return Result.OK;
			}
			// Lines and guides both build triangles from a line through the click point.
			if (snapObject is Line3)
			{
				Line3 line = snapObject as Line3;
				planePN.Point.Tag = CreateTrianglesFromLine(line, planePN, point);
			}
			else if (snapObject is BGuide3D)
			{
				BGuide3D bGuide3D = snapObject as BGuide3D;
				Line3 line2 = new Line3(bGuide3D.P1, bGuide3D.P2);
				planePN.Point.Tag = CreateTrianglesFromLine(line2, planePN, point);
			}
			else if (snapObject is AECElement)
			{
				Triangle3List triangle3List = Cursor3dUniversal.SurfaceUnderCursor(this, point);
				if (triangle3List == null)
				{
					return Result.OK;
				}
				planePN.Point.Tag = triangle3List;
			}
			else
			{
				// Any other snap type is ignored, and nothing changes.
				return Result.OK;
			}
			planePN.Tag = snapObject;
			return AddSelectedObject(ShiftSelectionActive, planePN);
		}
		catch (Exception ex)
		{
			// Only the stack trace is logged, and the click is treated as OK.
			Logging.Log(this, ex.StackTrace, LoggingType.Error);
			return Result.OK;
		}
	}

	public override void OnDeactivate(Result result)
	{
		TorvolioToolNestable parent = Parent;
		if (parent != null)
		{
			// The parent is told the sub-tool ended before the base deactivation runs.
			parent.SubToolCanceled();
		}
		base.OnDeactivate(result);
	}

	public override void SetStatusbarText()
	{
		base.SetStatusbarText();
		string text = "";
		text = ((statusTodo == null || statusTodo.Length < 1) ? (singleSelection ? ResourceHelper.GetString("strStatusToolSelectPlane") : ResourceHelper.GetString("strStatusToolSelectPlanes")) : statusTodo);
		if (singleSelection)
		{
			Application.StatusbarText = statusText + ResourceHelper.GetString("strStatusSeparator") + text + ResourceHelper.GetString("strStatusSpace") + ResourceHelper.GetString("strStatusToolLastStep");
		}
		else
		{
			// Multi mode adds the multi-select hint before the last-step text.
			Application.StatusbarText = statusText + ResourceHelper.GetString("strStatusSeparator") + text + ResourceHelper.GetString("strStatusSpace") + ResourceHelper.GetString("strStatusToolSelectMulti") + ResourceHelper.GetString("strStatusSpace") + ResourceHelper.GetString("strStatusToolLastStep");
		}
	}
}
