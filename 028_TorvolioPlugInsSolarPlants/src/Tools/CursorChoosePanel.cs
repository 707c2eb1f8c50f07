/*
 * Cursor for ToolRemovePanel that outlines, in each 2D view, the panel polygon the tool holds for
 * that view, and in 3D draws the tool's cursor solid at its stored position; with any other tool
 * it draws only the base cursor.
 */
using System.Drawing;

using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using System.Collections.Generic;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Elements.RoofPanels;

namespace Torvolio.PlugIns.SolarPlants.Tools
{
	public class CursorChoosePanel : Cursor
	{

	public CursorChoosePanel(Tool tool)
		: base(tool)
	{
		this.lineColor = Color.Green;
		this.lineWidth = 2;

		CreateDefaultCursor3D();
	}

	public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
	{
		ToolRemovePanel toolRp = tool as ToolRemovePanel;

		// Edges are cleared on each draw, so the outline disappears once the view has no polygon.
		Lines3DClear();
		if (toolRp != null && toolRp.ViewMapPolys.ContainsKey(viewMap))
		{
			Poly3 poly3 = toolRp.ViewMapPolys[viewMap];
			if (poly3 != null)
			{
				lines3D.AddRange(poly3.GetEdges());
			}
		}

		base.Draw(graphics, viewMap, Vector3.zeroVector);
	}

	public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
	{
		ClearCursor3D();

		ToolRemovePanel toolRp = tool as ToolRemovePanel;
		if (toolRp != null && toolRp.CursorSolid != null)
		{
			DrawSolid3D(toolRp.CursorSolid, null);
		}
		base.Draw3D(viewMap, toolRp != null ? toolRp.CursorSolidPos : Vector3.zeroVector);
	}
}
}
