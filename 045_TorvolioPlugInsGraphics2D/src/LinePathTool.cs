using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;

namespace Torvolio.PlugIns.Graphics2D
{
    /// <summary>
    /// Tool for the user to draw a Line-Path.
    /// </summary>
    public class LinePathTool : ToolPolygon
    {
        /// <summary>
        /// This holds the document's default line path properties when found, otherwise a new set.
        /// </summary>
        private readonly Line2DProperties lineProps;                // line properties for the new object
        /// <summary>
        /// Constructors the line path tool.
        /// </summary>
        /// <param name="doc">The working document.</param>
        /// <param name="foil">The foil used as working plane for the new object.</param>
        /// <param name="undoText">The localized undo text of this command.</param>
        /// <param name="polyType">The type of the polygon tool.</param>
        public LinePathTool(Document doc, BFoil foil, string undoText, PolyType polyType)
            : base(doc, foil, undoText, null, ExclusiveMode.None, polyType)
        {
            // redefine some values
            this.restrictToWorkingPlane = false;
            // look if document already has default line properties
            this.lineProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseLinePath), 0) as Line2DProperties;
            // Because of "as", properties of another type also fall back to a new set instead of
            // throwing.
            if (this.lineProps == null)
            {
                // create new ones
                this.lineProps = new Line2DProperties(typeof(BaseLinePath), 0);
            }
            this.CreateDefaultCursor(false);
        }

        /// <summary>
        /// Check if the current tool has open properties and returns them,
        /// otherwise this will return null.
        /// </summary>
        public override BasePropertiesCollList Properties
        {
            get
            {
                // A new list is built on each call, holding only the line properties.
                BasePropertiesCollList props = new BasePropertiesCollList();
                props.Add(this.lineProps);
                return props;
            }
        }

        /// <summary>
        /// Called when a key gets pressed while a tool is active.
        /// Return true if you handle the key press or false if the tool manager
        /// should handle it.</summary>
        /// <param name="sender">The object which initiated this event (Tool Manager).</param>
        /// <param name="e">The event structure holding the keyboard input.</param>
        /// <param name="viewMap">The view map object which holds the transformation matrices for the current view.</param>
        /// <returns>
        /// True if wee need to create an something, otherwise false.
        /// </returns>
        public override Tool.Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            // call parent event handler
            Tool.Result result = base.OnKeyDown(sender, e, viewMap);
            // Success from the base means the path is complete. It is created here and None is
            // returned in place of Success.
            if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Success))
            {
                // Create Object
                CreateLinePath();
                // Points are cleared only after CreateLinePath has read them, so the next path
                // starts empty.
                this.Poly.Points.Clear();
                return Tool.Result.None;
            }
            return result;
        }

        /// <summary>
        /// Finishes the current command/tool process.
        /// </summary>
        /// <param name="aborted">true if the process was canceled by the user.</param>
        public override Tool.Result Finish(bool aborted)
        {
            Tool.Result result = base.Finish(aborted);
            if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Success))
            {
                // Create Object
                CreateLinePath();
                this.Poly.Points.Clear();
                result = Tool.Result.None;
            }
            return result;
        }

        /// <summary>
        /// Called when the user creades a point via mouse.
        /// </summary>
        /// <param name="point">Point neing created.</param>
        protected override Tool.Result TransferPoint(Vector3 point)
        {
            // call parent event handler
            Tool.Result result = base.TransferPoint(point);
            if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Success))
            {
                // Create Object
                CreateLinePath();
                this.Poly.Points.Clear();
                result = Tool.Result.None;
            }
            return result;
        }

        /// <summary>
        /// Creates the Line Path with the current points
        /// </summary>
        private void CreateLinePath()
        {
            bool viewSpecific = false;
            // The object is view specific only when the start view's manager is a ViewMan2D that
            // prefers it. Any other manager gives a foil object.
            ViewMan2D man2D = this.startViewMap.ViewMan as ViewMan2D;
            if (man2D != null)
            {
                viewSpecific = man2D.PrefersViewSpecific;
            }

            // Closing needs more than two points. With only two, dropping the matching end would
            // leave a single point.
            if (!this.Poly.Closed && this.Poly.Points.Count > 2)
            {
                // Ends within 0.001 in both x and y count as meeting, and z is not compared. For
                // example, (0,0), (10,0), (10,10), (0.0005,0) becomes three points, closed.
                if ((System.Math.Abs(this.Poly.Points[0].y - this.Poly.Points[this.Poly.Points.Count - 1].y) < 0.001) && 
                    (System.Math.Abs(this.Poly.Points[0].x - this.Poly.Points[this.Poly.Points.Count - 1].x) < 0.001))          //Wenn der Anfang und das Ende nah genug aneinander sind, wird der Linienzug geschlossen erstellt
                {
                    this.Poly.Points.RemoveAt(this.Poly.Points.Count - 1);
                    this.Poly.Closed = true;
                }
            }
            BaseLinePath img = new BaseLinePath(this.document, viewSpecific, this.Poly, this.lineProps);
            // View-specific objects go into the starting view only; all others go onto the tool's
            // foil.
            if (img.IsViewSpecific)
            {
                this.document.InsertExclusively(img, this.startViewMap, this.undoText);
            }
            else
            {
                this.document.Insert(img, this.foil, this.undoText);
            }
        }
    }
}
