/*
 * Places copies of a polygon loaded from a profile file, one copy per picked point. Initialize
 * loads the file with the profile loader registered for its extension and builds a filled BasePoly
 * template from it. It also sets up the transform constraint, the toggle offsets and the cursor.
 * TransferPoint then clones that template for each click, moves the clone and inserts it.
 * Initialize therefore has to produce a poly before any point is transferred.
 */
using System.Text;
using Brivelin.PrilaZo;
using Brivelin.CyGUI.Base;
using Brivelin.CyCore;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Graphics2D;
using Brivelin.CyCore.Cursors;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.PrilaZo.IO;

namespace Brivelin.CyAEC.Elements.Profile
{
	public class ToolPlaceProfile : ToolOnePoint, IFileBasedTool
	{
		private BasePoly poly;

		public ToolPlaceProfile(Document doc, BFoil foil)
			: base(doc, foil, Brivelin.CyCore.ResourceHelper.GetString("strPolySingular"), null, ExclusiveMode.Multiple)
		{ }

		public void Initialize(string fileName)
		{
			// CyAEC tools work only in a 2D layout
			ViewMan2D viewMan = currentViewMap.ViewMan as ViewMan2D;
			// Outside a 2D view manager the tool returns before loading anything, so poly stays
			// unset.
			if (viewMan == null)
			{
				return;
			}

			// Get default filled 2D properties
			Filled2DProperties fillDefaults = (Filled2DProperties)Application.BaseProps.FindBaseProperties(typeof(BasePoly), 0);
			// If no base properties are registered for BasePoly, a solid-and-border default is
			// built so the polygon still gets a fill.
			if (fillDefaults == null)
			{
				fillDefaults = new Filled2DProperties(typeof(BasePoly), 0, Filled2DType.SolidAndBorder);
			}

			// Do we have a filename?
			Profile2 userProfile = null;
			if (string.IsNullOrEmpty(fileName) == false)
			{
				// Try to load the profile using the IO Manager's Profile loader
				IORegister profileRegister = IOManager.IORegistry[AECManager.CustomProfileFileTypeID];
				if (profileRegister != null)
				{
					ProfileLoader profileLoader = profileRegister.FindLoaderByExtension(fileName) as ProfileLoader;
					if (profileLoader != null)
					{
						userProfile = profileLoader.Load(fileName) as Profile2;
					}
				}
			}

			// Profile null?
			if (userProfile == null)
			{
				// Each of these cases ends here with no poly: a missing file name, an unregistered
				// file type, no matching loader, or a load that does not yield a Profile2.
				return;
			}

			poly = new BasePoly(
				document,
				viewMan.PrefersViewSpecific,
				userProfile.GetPoly3(true),
				fillDefaults,
				false, true);

			ToolConstraint toolConstraint = poly.GetMutationConstraint(this, Modifications.TransformMask);
			if (toolConstraint != null)
			{
				ToolConstraintStack.Push(toolConstraint);
			}

			IToggleOffsetProvider offset = poly;
			if (offset != null)
			{
				offset.AddToggleOffsets(toggleOffsets, Modifications.TransformMask);
			}

			cursor = new CursorBaseObject(this, poly, poly.GetMutationOrigin(Modifications.TransformMask));
		}

		protected override Result TransferPoint(Vector3 point)
		{
			// Only the clone is inserted, so the template stays intact for later clicks.
			BaseObject obj = (BasePoly)poly.Clone();
			bool viewmansEnabled = document.DisableAllViewMans(obj.ViewManUpdateFlags);
			try
			{
				Vector3 pt = point + ToggleOffset;
				// The move is skipped when the target lies within 1e-5 of the origin (a squared
				// length of 1e-10). For example, a length of 1e-6 gives 1e-12, so the clone stays
				// where it is.
				if (pt.LengthSquared > 1.0000000000000002e-10)
				{
					obj.Move(pt, false);
				}

				// Insert poly into document.
				document.DocUndoManager.OpenEntry(Brivelin.CyCore.UndoRedo.UndoManager.UndoType.Undo, undoText);

				if (currentViewMap.ViewMan.PrefersViewSpecific)
				{
					document.InsertExclusively(obj, currentViewMap, Document.UndoMode.OpenAndClose);
				}
				else
				{
					document.Insert(obj, foil, Document.UndoMode.OpenAndClose);
				}

				document.DocUndoManager.CloseEntry();
			}
			finally
			{
				// View managers are re-enabled only when DisableAllViewMans returned true, and the
				// finally block does this even if the insertion throws.
				if (viewmansEnabled == true)
				{
					document.EnableAllViewMans(true);
				}
			}

			return Result.MultiLayeredEntry;
		}
	}
}
