/*
 * Drawing tool that collects two points and inserts a straight BaseLine between them, using line
 * properties found in the application or newly made.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.Graphics2D;

public class LineTool : ToolTwoPoints
{
	/// <summary>
	/// Shared with the property page through Properties.
	/// </summary>
	private readonly Line2DProperties lineProperties;

	/// <summary>
	/// Builds a new single-entry list on each call.
	/// </summary>
	public override BasePropertiesCollList Properties
	{
		get
		{
			BasePropertiesCollList basePropertiesCollList = new BasePropertiesCollList();
			basePropertiesCollList.Add(lineProperties);
			return basePropertiesCollList;
		}
	}

	public LineTool(Document doc, BFoil foil)
		: base(doc, foil, ResourceHelper.GetString("strLine"), null, ExclusiveMode.Exclusive)
	{
		restrictToWorkingPlane = false;
		lineProperties = (Line2DProperties)(object)Application.BaseProps.FindBaseProperties(typeof(BaseLine), 0);
		if (lineProperties == null)
		{
			lineProperties = new Line2DProperties(typeof(BaseLine));
		}
		cursor = new CursorStandard(this, CursorStandard.CursorType.Pencil);
	}

	/// <summary>
	/// After the second point a line is created and the count reset, so the next click starts a new
	/// line.
	/// </summary>
	protected override Result TransferPoint(Vector3 point)
	{
		base.TransferPoint(point);
		if (Count >= 2)
		{
			CreateLine();
			count = 0;
		}
		return Result.OK;
	}

	/// <summary>
	/// The line is view-specific only when the start view's manager is a ViewMan2D that prefers it;
	/// such lines go into that view, others into the foil.
	/// </summary>
	private void CreateLine()
	{
		UpdateAllViews(ViewUpdateReason.ChangeInView);
		bool viewSpecific = false;
		ViewMan2D viewMan = startViewMap.ViewMan as ViewMan2D;
		if (viewMan != null)
		{
			viewSpecific = viewMan.PrefersViewSpecific;
		}
		BaseLine baseLine = new BaseLine(document, viewSpecific, StartPoint, CurrentPoint, lineProperties);
		if (((BaseObject)baseLine).IsViewSpecific)
		{
			document.InsertExclusively(baseLine, startViewMap, undoText);
		}
		else
		{
			document.Insert(baseLine, foil, undoText);
		}
	}
}
