/*
 * Holds a zone marker at a 3D position, optionally tied to a wall segment, and draws it as a
 * green, semi-transparent disc. The disc is built lazily from the constructor's radius on the
 * first read of Poly and then cached. Calling BuildPolygon directly replaces the cached disc with
 * one of any radius.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PlugIns.PowerPlan;

namespace App.PowerZones
{

    [Serializable]
    internal class PowerZone : ISerializable
    {
        /// <summary>
        /// Poly uses this for its first build; the main constructor overwrites the 0.05
        /// initializer.
        /// </summary>
        private readonly double radius = 0.05;
        V2DPolygon poly;
        double angle;

        /// <summary>
        /// Position (x/y/z) of this symbol
        /// </summary>
        internal Vector3 Position { get; private set; }
        internal V2DPolygon Poly
        {
            get
            {
                if (poly != null)
                    return poly;
                // The disc is built once; later reads return the same polygon until BuildPolygon
                // runs again.
                BuildPolygon(radius);
                return poly;
            }
        }
        internal double Angle { get { return angle; } }
        internal WallSegment RefLine => refLine;
        internal bool DoorSwitch { get => doorSwitch; set => doorSwitch = value; }

        WallSegment refLine;

        private bool doorSwitch = false;

        internal void BuildPolygon(double radius)
        {
            Circle2 circle = new Circle2(new Vector2(Position), radius);
            // The circle is approximated by a 32-segment polygon.
            var pl = circle.Discretize(32, true);
            HatchFillProperties fp = new HatchFillProperties();
            fp.FillStyle = FillStyle.Solid;
            fp.FillColor = System.Drawing.Color.Green;
            fp.Transparency = 0.7;
            poly = new V2DPolygon(pl, fp, LineProperties.Empty, V2DObjectBehaviorFlags.None);
        }

        internal List<PowerSymbolType> Items { get; private set; } = new List<PowerSymbolType>();

        public PowerZone(Vector3 position, double radius, WallSegment refLine, bool doorSwitch = false)
        {
            this.refLine = refLine;
            this.radius = radius;
            // Angle is copied once from the segment, or set to 0 when there is none.
            this.angle = refLine != null ? refLine.Angle : 0;
            Position = position;
            this.doorSwitch = doorSwitch;
        }

        public PowerZone(SerializationInfo info, StreamingContext context)
        {
        }

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Position is stored under the key "Index", together with the Items list.
            info.AddValue("Index", Position);
            info.AddValue("Items", Items);
        }
    }
}
