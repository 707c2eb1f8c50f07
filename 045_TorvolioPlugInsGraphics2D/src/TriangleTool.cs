using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;
using System;

namespace Torvolio.PlugIns.Graphics2D
{
    /// <summary>
    /// Tool for the user to draw a Triangle
    /// </summary>
    public class TriangleTool : ToolTriangle
    {
        /// <summary>
        /// This holds the document's default triangle properties when found, otherwise a new set.
        /// </summary>
        private readonly Filled2DProperties shapeProps;				// properties for the new shape

        /// <summary>
        /// Constructors the triangle tool.
        /// </summary>
        /// <param name="doc">The working document.</param>
        /// <param name="foil">The foil used as working plane for the new object.</param>
        /// <param name="undoText">The localized undo text of this command.</param>
        /// <param name="triangleType">The type of the triangle tool.</param>
        public TriangleTool(Document doc, BFoil foil, string undoText, TriangleType triangleType)
            : base(doc, foil, undoText, null, ExclusiveMode.None, triangleType)
        {
            // redefine some values
            this.restrictToWorkingPlane = false;
            // look if the document already has default shape properties
            this.shapeProps = (Filled2DProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseTriangle), 0);
            // The direct cast throws if the properties registered for BaseTriangle are of another
            // type.
            if (this.shapeProps == null)
            {
                this.shapeProps = new Filled2DProperties(typeof(BaseTriangle), 0, Filled2DType.Triangle);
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
                // A new list is built on each call, holding only the shape properties.
                BasePropertiesCollList props = new BasePropertiesCollList();
                props.Add(this.shapeProps);
                return props;
            }
        }

        /// <summary>
        /// Called when a key gets pressed while a tool is active.
        /// Return true if you handle the key press or false if the tool manager
        /// should handle it.
        /// </summary>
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
            // Success from the base means three points are in. The triangle is created here and
            // None is returned in place of Success.
            if (result == Tool.Result.Success)
            {
                // Create Object
                CreateTriangle();
                // Count is reset only after CreateTriangle has read the triangle, so collecting
                // starts over.
                base.Count = 0;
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
            if (result == Tool.Result.Success)
            {
                // Create Object
                CreateTriangle();
                base.Count = 0;
                result = Tool.Result.None;
            }
            return result;
        }

        /// <summary>
        /// Called when the user creades a point via mouse.
        /// </summary>
        /// <param name="point">Point being created.</param>
        protected override Tool.Result TransferPoint(Vector3 point)
        {
            // call parent event handler
            Tool.Result result = base.TransferPoint(point);
            if (result == Tool.Result.Success)
            {
                // Create Object
                CreateTriangle();
                base.Count = 0;
                result = Tool.Result.None;
            }
            return result;
        }

        /// <summary>
        /// Creats a triangle based on the points collected so far.
        /// </summary>
        private void CreateTriangle()
        {
            bool viewSpecific = false;
            // The object is view specific only when the start view's manager is a ViewMan2D that
            // prefers it.
            ViewMan2D man2D = this.startViewMap.ViewMan as ViewMan2D;
            if (man2D != null)
            {
                viewSpecific = man2D.PrefersViewSpecific;
            }
            // The tool's triangle type is passed through, so the created shape matches the mode
            // the tool was built with.
            BaseTriangle shape = new BaseTriangle(this.document, viewSpecific, this.Triangle, this.shapeProps, this.triangleType);
            // View-specific shapes go into the starting view only; all others go onto the tool's
            // foil.
            if (shape.IsViewSpecific)
            {
                this.document.InsertExclusively(shape, this.startViewMap, this.undoText);
            }
            else
            {
                this.document.Insert(shape, this.foil, this.undoText);
            }
        }

    }
}
