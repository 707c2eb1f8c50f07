/*
 * Stores one isotherm polyline as an ordered list of HeatNode points and draws it in device
 * coordinates through a PlotManager. When no explicit color is given, DrawPoly colors the line
 * from its first node's temperature, using the owning list's minT and scaleT with the same palette
 * index formula as CalcColor. FindSegment searches along the points for a pair of indices that
 * spans at least a minimum length without turning sharply, and moves the start point forward
 * recursively when no such pair is found.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Runtime.Serialization;
using System.Diagnostics;
using System.Windows.Forms;

namespace DraraLio.Fem2DHeat.Plot
{
    /// <summary>
    /// This class represents a poly curve object
    /// </summary>
    [Serializable]
    public class PlotIsoThermPoly : IPlotListElement
    {
        /// <summary>
        /// Not serialized, so it is lost on a round trip.
        /// </summary>
        public object tag;

        public PlotList<HeatNode> nodes = new PlotList<HeatNode>();
        public PlotIsoThermPoly()
        {
        }
        protected PlotIsoThermPoly(SerializationInfo info, StreamingContext context)
        {
            nodes = (PlotList<HeatNode>)info.GetValue("nodes", typeof(PlotList<HeatNode>));
        }
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("nodes", nodes);
        }

        /// <summary>
        /// draw poly
        /// </summary>
        /// <param name="pm">plot maneger</param>
        /// <param name="pl"></param>
        /// <param name="col"></param>
        /// <param name="penWidth"></param>
        public void DrawPoly(PlotManager pm, PlotElementList pl, Color col, float penWidth)
        {
            try
            {
                // DrawLines needs at least two points; shorter polylines are skipped.
                if (nodes.Count < 2)
                {
                    Debug.Assert(false);
                    return;
                }

                Color color;
                if (col.IsEmpty)
                {
                    // The whole line takes the color of nodes[0]; this assumes every point of an
                    // isotherm shares one temperature.
                    float n = (nodes[0].temperature - pl.minT) * pl.scaleT;
                    float c1 = PlotManager.GetColor(PlotManager.eColor.R, (int)n);
                    float c2 = PlotManager.GetColor(PlotManager.eColor.G, (int)n);
                    float c3 = PlotManager.GetColor(PlotManager.eColor.B, (int)n);
                    int i1 = (int)(255 * c1);
                    int i2 = (int)(255 * c2);
                    int i3 = (int)(255 * c3);
                    color = Color.FromArgb(i1, i2, i3);
                }
                else
                    color = col;

                // create new list with dc points
                Point[] pt = new Point[nodes.Count];
                // Each world coordinate is mapped to a device pixel through pm.WCtoDC before
                // drawing on pm.G.
                for (int i = 0; i < nodes.Count; ++i)
                    pt[i] = pm.WCtoDC(nodes[i].coords[0], nodes[i].coords[1]);

                // draw polyline
                using (Pen p = new Pen(color, penWidth))
                    pm.G.DrawLines(p, pt);
            }
            catch
            {
                // nothing to do...
            }
        }

        /// <summary>
        /// Unlock all elements, not thread save, only for single thread program
        /// </summary>
        public void Unlock()
        {
            nodes.Unlock();
        }

        /// <summary>
        /// find 2 points with minSegLen distance
        /// </summary>
        /// <param name="start"></param>
        /// <param name="minSegLen"></param>
        /// <param name="node1"></param>
        /// <param name="node2"></param>
        /// <returns></returns>
        public bool FindSegment(int start, float minSegLen, ref int node1, ref int node2)
        {
            // Both indices are reset to -1 up front, so they stay -1 when no pair exists.
            node1 = node2 = -1;
            // At least two points must remain from start onward.
            if (start > this.nodes.Count - 2)
                return false;

            // A first segment longer than minSegLen is returned at once; note strict > here but >=
            // for longer spans below.
            if (this.nodes[start].GetDistance2DTo(this.nodes[start + 1]) > minSegLen)
            {
                node1 = start;
                node2 = start + 1;
                return true;
            }
            HeatNode no1 = this.nodes[start];
            // Extends the span while the direction holds. For points (0,0),(1,0),(2,0),(3,0) and
            // minSegLen 2.5, j = 2 is only 2 away, while j = 3 is 3 away and returns (start, 3).
            for (int i = this.nodes.Count, j = start + 2; j < i; ++j)
            {
                HeatNode hnoPrev = this.nodes[j - 1];
                HeatNode hno = this.nodes[j];

                HeatNode hn1 = HeatNode.Subtract2D(hnoPrev, no1);
                HeatNode hn2 = HeatNode.Subtract2D(hno, hnoPrev);
                hn1.Normalize2D();
                hn2.Normalize2D();
                float dotP = HeatNode.Dot2D(hn1, hn2);
                // A dot product below 0.7 (a turn of about 45.6 degrees or more) ends the straight
                // run from this start.
                if (dotP < 0.7f)
                    break;
                if (no1.GetDistance2DTo(hno) >= minSegLen)
                {
                    node1 = start;
                    node2 = j;
                    return Math.Abs(node2 - node1) > 0;
                }
            }
            // Retries one index later; the recursion depth can grow with the number of points.
            if (!FindSegment(start + 1, minSegLen, ref node1, ref node2))
                return false;
            return Math.Abs(node2 - node1) > 0;
        }

    }
}
