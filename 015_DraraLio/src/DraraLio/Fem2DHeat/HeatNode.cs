using System;
using DraraLio.FemMath;

namespace DraraLio.Fem2DHeat
{
    /// <summary>
    /// A plotted point: its x/y coordinates and the value there (a temperature, or the length of
    /// a heat flow vector); tag carries data of the algorithm that uses the node.
    /// </summary>
    [Serializable]
    public class HeatNode
    {
        public float[] coords = new float[2];

        public float temperature;

        [NonSerialized]
        public object tag;

        public HeatNode()
        {
        }

        public HeatNode(float x, float y, float temperature)
        {
            coords[0] = x;
            coords[1] = y;
            this.temperature = temperature;
        }

        /// <summary>
        /// A vector node: direction in the coordinates, its length as the value.
        /// </summary>
        public HeatNode(FemVector vector)
        {
            coords[0] = (float)vector.X;
            coords[1] = (float)vector.Y;
            temperature = (float)Math.Sqrt(vector.X * vector.X + vector.Y * vector.Y);
        }

        public float X
        {
            get { return coords[0]; }
            set { coords[0] = value; }
        }

        public float Y
        {
            get { return coords[1]; }
            set { coords[1] = value; }
        }

        public float GetDistance2DTo(HeatNode other)
        {
            float dx = other.coords[0] - coords[0];
            float dy = other.coords[1] - coords[1];
            return (float)Math.Sqrt(dx * dx + dy * dy);
        }

        public static HeatNode Subtract2D(HeatNode a, HeatNode b)
        {
            return new HeatNode(a.coords[0] - b.coords[0], a.coords[1] - b.coords[1], 0f);
        }

        /// <summary>
        /// Difference of the coordinates and of the values.
        /// </summary>
        public static HeatNode Subtract(HeatNode a, HeatNode b)
        {
            return new HeatNode(a.coords[0] - b.coords[0], a.coords[1] - b.coords[1], a.temperature - b.temperature);
        }

        public static float Dot2D(HeatNode a, HeatNode b)
        {
            return a.coords[0] * b.coords[0] + a.coords[1] * b.coords[1];
        }

        public static float CrossPro2D(HeatNode a, HeatNode b)
        {
            return a.coords[0] * b.coords[1] - a.coords[1] * b.coords[0];
        }

        public void Normalize2D()
        {
            Normalize2DLen();
        }

        /// <summary>
        /// Scales x/y to length 1 and returns the length before; a zero vector stays as it is.
        /// </summary>
        public float Normalize2DLen()
        {
            float len = (float)Math.Sqrt(coords[0] * coords[0] + coords[1] * coords[1]);
            if (len > 0f)
            {
                coords[0] /= len;
                coords[1] /= len;
            }
            return len;
        }

        public void CopyCoord(HeatNode from)
        {
            coords[0] = from.coords[0];
            coords[1] = from.coords[1];
        }

        /// <summary>
        /// Rotates by the angle given by its cosine and sine, then moves by tx/ty.
        /// </summary>
        public void Translate2D(float tx, float ty, float fCos, float fSin)
        {
            float x = coords[0];
            float y = coords[1];
            coords[0] = tx + x * fCos - y * fSin;
            coords[1] = ty + x * fSin + y * fCos;
        }
    }
}
