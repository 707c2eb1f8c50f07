using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    /// <summary>
    /// Picks an object in a 2D view and finishes with its 2D outline (a Poly2), which the polygon
    /// area tool below it on the stack takes as the contour of a new solar area.
    /// </summary>
    public class ToolChoosePoly : ToolChooseObject
    {
        public ToolChoosePoly(Document doc, BFoil foil, bool selectChosenObject, string undoText)
            : base(doc, foil, undoText, selectChosenObject)
        {
        }

        public override void SetStatusbarText()
        {
            Application.StatusbarText = Strings.strStatusToolChoosePoly2D;
        }

        /// <summary>
        /// Only an object under the cursor of a 2D view that has an outline there ends the tool;
        /// any other click keeps it running.
        /// </summary>
        protected override Result TransferPoint(Vector3 point)
        {
            BaseObject chosen = this.currentObject;
            ViewMap2D viewMap2D = this.currentViewMap as ViewMap2D;
            if (chosen == null || viewMap2D == null)
            {
                return Result.GoOn;
            }

            Poly2 outline = chosen.GetPoly2D(viewMap2D.ViewMan2D);
            if (outline == null || outline.PointCount < 3)
            {
                return Result.GoOn;
            }

            Result result = base.TransferPoint(point);
            if (result == Result.Object)
            {
                this.resultingObject = outline;
            }
            return result;
        }
    }
}
