/*
 * Places copies of a polygon loaded from a profile file at points the user picks. Initialize must
 * run first. It loads the file through the profile loader registered for the custom profile type,
 * builds a BasePoly template, and sets up the move constraint, toggle offsets and cursor.
 * TransferPoint then clones that template for each placement, moves the clone and inserts it under
 * one undo entry. Without a 2D view or a loaded profile, the template stays null.
 */
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.PrilaZo.IO;
using Torvolio.CyMath.Geo2D;
using ZenlaFen = Torvolio.CyCore.Application;

namespace Torvolio.CaltaRa.Elements.Profile;

public class ToolPlaceProfile : ToolOnePoint, IFileBasedTool
{
	private BasePoly basePoly;

	public ToolPlaceProfile(Document doc, BFoil foil)
		: base(doc, foil, Torvolio.CyCore.ResourceHelper.GetString("strPolySingular"), null, ExclusiveMode.Exclusive)
	{
	}

	public void Initialize(string fileName)
	{
		if (!(currentViewMap.ViewMan is ViewMan2D viewMan2D))
		{
			return;
		}
		// Existing filled-polygon base properties are reused; new polygon properties are created
		// only when none are found.
		Filled2DProperties filled2DProperties = ZenlaFen.BaseProps.FindBaseProperties(typeof(BasePoly), 0) as Filled2DProperties;
		if (filled2DProperties == null)
		{
			filled2DProperties = new Filled2DProperties(typeof(BasePoly), 0, Filled2DType.Polygon);
		}
		Profile2 profile = null;
		if (!string.IsNullOrEmpty(fileName))
		{
			IORegister iORegister = IOManager.IORegistry[AECManager.CustomProfileFileTypeID];
			if (iORegister != null && iORegister.FindLoaderByExtension(fileName) is ProfileLoader profileLoader)
			{
				profile = profileLoader.Load(fileName) as Profile2;
			}
		}
		if (profile == null)
		{
			return;
		}
		basePoly = new BasePoly(document, viewMan2D.PrefersViewSpecific, profile.GetPoly3(true), filled2DProperties);
		if (basePoly.GetMutationConstraint(this, Modifications.Move) is ToolConstraint item)
		{
			ToolConstraintStack.Push(item);
		}
		if (basePoly is IToggleOffsetProvider toggleOffsetProvider)
		{
			toggleOffsetProvider.AddToggleOffsets(toggleOffsets, Modifications.Move);
		}
		cursor = new CursorBaseObject(this, basePoly, basePoly.GetMutationOrigin(Modifications.Move));
	}

	protected override Tool.Result TransferPoint(Vector3 point)
	{
		// Cloning keeps the template at its origin, so every click inserts a separate object.
		BaseObject obj = (BaseObject)basePoly.Clone();
		// View updates are paused during the move and insert, and are re-enabled only if this call
		// paused them.
		bool flag = document.DisableAllViewMans(obj.ViewManUpdateFlags);
		try
		{
			Vector3 vector = point + ToggleOffset;
			// The threshold is a squared length, so offsets shorter than about 1e-5 skip Move
			// entirely.
			if (vector.LengthSquared > 1.0000000000000002E-10)
			{
				obj.Move(vector, false);
			}
			document.DocUndoManager.OpenEntry(UndoManager.UndoType.SingleCommand, undoText);
			// View-specific views insert the object exclusively into the current view map;
			// otherwise it goes onto the tool's foil.
			if (currentViewMap.ViewMan.PrefersViewSpecific)
			{
				document.InsertExclusively(obj, currentViewMap, Document.UndoMode.CreateItem);
			}
			else
			{
				document.Insert(obj, foil);
			}
			document.DocUndoManager.CloseEntry();
		}
		finally
		{
			if (flag)
			{
				document.EnableAllViewMans();
			}
		}
		return Tool.Result.Success;
	}
}
