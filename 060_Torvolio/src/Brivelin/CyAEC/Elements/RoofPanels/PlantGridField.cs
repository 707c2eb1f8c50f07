/*
 * Represents one cell of a plant grid at integer X/Y coordinates, holding a real and a virtual
 * list of axis lines plus links to neighbouring cells along X and Y. A single flag chooses which
 * list Axes and LastAxis read, and each AddAxis call resets that flag.
 */
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Collections;

namespace Brivelin.CyAEC.Elements.RoofPanels
{
    public class PlantGridField
    {
        private readonly int x;
        private readonly int y;
        private readonly Line3List axes = new Line3List();
        private Line3List virtualAxes = new CyMath.Collections.Line3List();
        private bool virtualAxis;

        public PlantGridField(int x, int y)
        {
            this.x = x;
            this.y = y;
        }
        #region Properties
        /// <summary>
        /// Returns whichever list the flag selects, so replacing VirtualAxes changes what Axes
        /// returns while the flag is set.
        /// </summary>
        public Line3List Axes => this.IsVirtual ? this.virtualAxes : this.axes;

        public Line3List VirtualAxes
        {
            get { return this.virtualAxes; }
            set
            {
                this.virtualAxes = value;
            }
        }

        /// <summary>
        /// Null when the selected list is empty; otherwise that list's last line.
        /// </summary>
        public Line3 LastAxis => !this.virtualAxis && this.axes.Count == 0 || this.virtualAxis && this.virtualAxes.Count == 0 ? null : (!this.IsVirtual ? this.axes[this.axes.Count - 1] : this.virtualAxes[this.virtualAxes.Count - 1]);

        public bool IsVirtual
        {
            get { return this.virtualAxis; }
            set
            {
                this.virtualAxis = value;
            }
        }

        public int X => this.x;

        public int Y => this.y;

        public PlantGridField LastFieldY { get; set; }

        public PlantGridField NextFieldY { get; set; }

        public PlantGridField LastFieldX { get; set; }

        public PlantGridField NextFieldX { get; set; }

        public void AddAxis(Line3 line, bool virtualAxis = false)
        {
            // Each call overwrites the flag, so a later call with the default false switches Axes
            // back to the real list.
            this.virtualAxis = virtualAxis;
            if (this.IsVirtual)
                this.virtualAxes.Add(line);
            else
                this.axes.Add(line);
        }
        #endregion
    }
}
