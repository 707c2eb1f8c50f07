/*
 * A plotted solution triangle that also carries its element's heat flux density vector and can
 * give its centroid along with the mean of its three node values.
 */
using System;
using DraraLio.FemMath;

namespace DraraLio.Fem2DHeat.Plot
{
    /// <summary>
    /// A plotted triangle of the solution, with the heat flux density of its element.
    /// </summary>
    [Serializable]
    public class PlotTriangleElement : PlotElementBase
    {
        /// <summary>
        /// Not serialized, so a deserialized element holds the default value here.
        /// </summary>
        [NonSerialized]
        public FemVector normalTempVector;

        public PlotTriangleElement(HeatNode n1, HeatNode n2, HeatNode n3, FemVector normalTempVector)
            : base(n1, n2, n3)
        {
            this.normalTempVector = normalTempVector;
        }

        /// <summary>
        /// Needs at least three nodes. For example, values 10, 20 and 30 give 20 at the centroid.
        /// </summary>
        public HeatNode GetCenter()
        {
            float x = (nodes[0].X + nodes[1].X + nodes[2].X) / 3f;
            float y = (nodes[0].Y + nodes[1].Y + nodes[2].Y) / 3f;
            float t = (nodes[0].temperature + nodes[1].temperature + nodes[2].temperature) / 3f;
            return new HeatNode(x, y, t);
        }
    }
}
