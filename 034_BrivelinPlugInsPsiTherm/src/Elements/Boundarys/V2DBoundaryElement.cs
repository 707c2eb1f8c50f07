/*
 * Keeps a heat boundary's boundary and fill properties on a 2D multi-line object, so that they
 * survive cloning and serialization. When the object is turned back into a document object, its
 * line chain becomes a world-coordinate polygon for a BoundaryElement. Both property fields must
 * be set before that conversion; otherwise it falls back to the plain base conversion.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Brivelin.PlugIns.PsiTherm.Elements.Boundarys
{
    /// <summary>
    /// The 2D representation of a heat boundary. It carries the boundary's properties, so a
    /// module symbol saved from these objects gives the boundaries back.
    /// </summary>
    [Serializable]
    public class V2DBoundaryElement : V2DMultiLines
    {
        private BoundaryPropertries boundProps;
        private Filled2DProperties fill2Dprops;

        /// <summary>
        /// Leaves both property fields null, so CreateBaseObject yields the base object until
        /// BoundProps and Fill2Dprops are assigned.
        /// </summary>
        public V2DBoundaryElement(Line2List lines, LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags, int priority)
            : base(lines, lineProperties, behaviorFlags, priority)
        {
        }

        /// <summary>
        /// Assigns the source's property values directly; only the base constructor handles the
        /// line data.
        /// </summary>
        public V2DBoundaryElement(V2DBoundaryElement source) : base(source)
        {
            boundProps = source.boundProps;
            fill2Dprops = source.fill2Dprops;
        }

        /// <summary>
        /// The keys read here must match those written in GetObjectData, or deserialization of
        /// stored symbols fails.
        /// </summary>
        protected V2DBoundaryElement(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            boundProps = (BoundaryPropertries)info.GetValue("boundProps", typeof(BoundaryPropertries));
            fill2Dprops = (Filled2DProperties)info.GetValue("fill2Dprops", typeof(Filled2DProperties));
        }

        public BoundaryPropertries BoundProps
        {
            get { return boundProps; }
            set { boundProps = value; }
        }

        public Filled2DProperties Fill2Dprops
        {
            get { return fill2Dprops; }
            set { fill2Dprops = value; }
        }

        /// <summary>
        /// Makes a boundary of the chain of lines.
        /// </summary>
        public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
        {
            // A missing property or an empty line list means no boundary can be built, so the base
            // conversion is used instead.
            if (boundProps == null || fill2Dprops == null || lines.Count < 1)
                return base.CreateBaseObject(viewMan2D);
            // Only the first line's start point is taken; then each line adds its end point, which
            // treats the lines as one connected chain. For example, lines A→B and B→C give the
            // points A, B, C, converted from view to world coordinates.
            Poly3 poly3 = new Poly3();
            poly3.Points.Add(viewMan2D.ViewManCtoWC(new Vector3(lines[0].p1)));
            foreach (Line2 line in lines)
            {
                poly3.Points.Add(viewMan2D.ViewManCtoWC(new Vector3(line.p2)));
            }
            return new BoundaryElement(viewMan2D.ViewManDoc, true, poly3, fill2Dprops, boundProps);
        }

        public override object Clone()
        {
            return new V2DBoundaryElement(this);
        }

        /// <summary>
        /// Writes the same two keys that the deserialization constructor reads back.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("boundProps", boundProps);
            info.AddValue("fill2Dprops", fill2Dprops);
        }
    }
}
