using System;

namespace DraraLio.Fem2DHeat.Plot
{
    /// <summary>
    /// A plotted element: its nodes with their values (three for a triangle, two for a boundary
    /// line) and the list it belongs to.
    /// </summary>
    [Serializable]
    public class PlotElementBase
    {
        public PlotList<HeatNode> nodes = new PlotList<HeatNode>();

        [NonSerialized]
        public PlotElementList parent;

        public PlotElementBase()
        {
        }

        public PlotElementBase(params HeatNode[] elementNodes)
        {
            nodes.AddRange(elementNodes);
        }

        /// <summary>
        /// Whether x/y lies in the triangle (border included) and the value interpolated there.
        /// </summary>
        public bool Intersection(float x, float y, out float temperature)
        {
            return Intersection(x, y, out temperature, 0.0);
        }

        public bool Intersection(float x, float y, out float temperature, bool onBorderOK)
        {
            return Intersection(x, y, out temperature, onBorderOK ? 1e-05 : -1e-05);
        }

        /// <summary>
        /// eps widens (positive) or narrows (negative) the triangle in barycentric terms.
        /// </summary>
        public bool Intersection(float x, float y, out float temperature, double eps)
        {
            temperature = 0f;
            if (nodes.Count < 3)
            {
                return false;
            }
            HeatNode a = nodes[0];
            HeatNode b = nodes[1];
            HeatNode c = nodes[2];
            double det = (b.X - a.X) * (double)(c.Y - a.Y) - (c.X - a.X) * (double)(b.Y - a.Y);
            if (Math.Abs(det) < 1e-20)
            {
                return false;
            }
            double l1 = ((x - a.X) * (double)(c.Y - a.Y) - (c.X - a.X) * (double)(y - a.Y)) / det;
            double l2 = ((b.X - a.X) * (double)(y - a.Y) - (x - a.X) * (double)(b.Y - a.Y)) / det;
            double l0 = 1.0 - l1 - l2;
            if (l0 < -eps || l1 < -eps || l2 < -eps)
            {
                return false;
            }
            temperature = (float)(l0 * a.temperature + l1 * b.temperature + l2 * c.temperature);
            return true;
        }

        /// <summary>
        /// The segment where the element's value equals temperature: its two ends, linearly
        /// interpolated on the edges that the value crosses. False when there is none.
        /// </summary>
        public bool CutInTempHight(float temperature, ref HeatNode node1, ref HeatNode node2)
        {
            if (nodes.Count < 3)
            {
                return false;
            }
            HeatNode[] found = new HeatNode[2];
            int cnt = 0;
            for (int i = 0; i < 3 && cnt < 2; i++)
            {
                HeatNode p = nodes[i];
                HeatNode q = nodes[(i + 1) % 3];
                float d1 = p.temperature - temperature;
                float d2 = q.temperature - temperature;
                // An edge counts when the level lies in [p, q) so that a level through a node is
                // found on one edge only.
                if ((d1 <= 0f && d2 > 0f) || (d1 > 0f && d2 <= 0f))
                {
                    float s = d1 / (d1 - d2);
                    found[cnt++] = new HeatNode(p.X + s * (q.X - p.X), p.Y + s * (q.Y - p.Y), temperature);
                }
            }
            if (cnt < 2)
            {
                return false;
            }
            node1 = found[0];
            node2 = found[1];
            return true;
        }
    }
}
