/*
 * Lets the user pick an existing outline contour and turns it into a roof. The inherited contour
 * chooser handles the picking. When it reports a picked contour, TransferPoint closes the contour
 * if needed, tidies it, copies it into a Poly3 and passes it with the tool's roof properties to
 * RoofToolUtil.CreateAndInsertRoof, which shows the roof dialog and inserts the roof. The
 * properties object is found once in the constructor and is also offered through Properties.
 */
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.RoofConstruction
{
	
	/// <summary>
	/// Tool zum Einzeichnen eines Dachgrundrisses.
	/// </summary>
	public class RoofToolOnePoint : Torvolio.CaltaRa.Model.ToolChooseContour
	{
		/// <summary>
		/// Roof properties used as the defaults for each roof this tool creates; the same object is
		/// passed to every CreateAndInsertRoof call.
		/// </summary>
		private readonly RoofShapeProperties properties;

		public RoofToolOnePoint(Document doc, Torvolio.CyCore.BFoil foil, string undoText) : base(doc, foil, undoText)
		{
			// Takes the registered base properties for BaseRoofShape at index 0, or a fresh object
			// if none of that type exists. Default materials are created only when a material list
			// exists but is empty.
			properties = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseRoofShape), 0) as RoofShapeProperties;
			if (properties == null)
				properties = new RoofShapeProperties();
			if (properties.Materials != null && properties.Materials.Count <= 0)
				properties.CreateDefaultMaterials();
			if (properties.Materials != null)
				properties.Materials.InstantiateVisuMaterials(true);
		}

		/// <summary>
		/// Builds a new list on each read, holding only this tool's roof properties object.
		/// </summary>
		public override BasePropertiesCollList Properties
		{
			get
			{
				BasePropertiesCollList plist = new BasePropertiesCollList();
				plist.Add(this.properties);
				return plist;
			}
		}

		protected override Tool.Result TransferPoint(Vector3 point)
		{
			Tool.Result res = base.TransferPoint (point);

			// The base answers SuccessFinished for a picked contour (060 ToolChooseContour.cs), the answer called Ok
			// above; Ok itself means going on in the roof window tools (RoofWindowTool.cs).
			if (res == Tool.Result.SuccessFinished)
			{
				// A finish without a valid selected contour index fails instead of indexing out of
				// range.
				if (this.currentContour < 0 || this.outlineContours == null || this.currentContour >= this.outlineContours.Count)
					return Tool.Result.Failed;

				// An open contour is closed only when it has at least three points; a picked open
				// line of one or two points makes the tool fail.
				if (!this.outlineContours[this.currentContour].Closed)
				{
					if (this.outlineContours[this.currentContour].PointCount > 2)
						this.outlineContours[this.currentContour].Closed = true;
					else
						return Tool.Result.Failed;
				}

				// Changes the stored contour itself before it is copied, so the picked outline
				// stays tidied after the roof is built.
				this.outlineContours[this.currentContour].RemoveUnnecessaryPoints();
				Poly3 roofPoly = new Poly3(this.outlineContours[this.currentContour]);
				RoofToolUtil.CreateAndInsertRoof(this.document, this.foil, this.undoText, roofPoly, this.properties);

				return Tool.Result.Finished;
			}

			return res;
		}

		public override void SetStatusbarText ()
		{
			Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strStatusChooseContour");
		}
	}
}
