using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Graphics2D
{
    /// <summary>
    /// User Sketch for the rounded edges tool
    /// </summary>
    public class SketchRoundedEdges : CyGUI.Sketches.SketchProfile
    {
        /// <summary>
        /// Rebuilds the hot spot positions according to the bounding box of the profile.
        /// This needs to be done by derived classes.
        /// </summary>
        protected override void RebuildHotSpots()
        {
            // Without a profile, the previous hot spots are kept.
            if (this.profile == null)
            {
                return;
            }
            // Only the bounding box is used, so the hot spots sit at its four corners whatever the
            // profile's shape.
            BBox2 bBox = this.profile.GetPoly2(true).GetBBox();

            this.hotSpots.Clear();

            // Hot spots in clockwise order, counted from the first point in the poly2 faces list:
            this.hotSpots.Add(new Vector2(bBox.min.x, bBox.max.y));
            this.hotSpots.Add(new Vector2(bBox.min.x, bBox.min.y));
            this.hotSpots.Add(new Vector2(bBox.max.x, bBox.min.y));
            this.hotSpots.Add(new Vector2(bBox.max.x, bBox.max.y));
        }

        /// <summary>
        /// Accesses the defined hot spot edges.
        /// </summary>
        public Torvolio.CyMath.Collections.Vector2List HotSpots
        {
            get
            {
                // This returns the field itself, so its contents change on each rebuild.
                return this.hotSpots;
            }
        }
    }
}
