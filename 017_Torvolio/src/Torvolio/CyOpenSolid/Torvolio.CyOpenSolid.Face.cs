/*
 * A face of a solid, holding its loops of vertices and a surface number. CalculateNormals gives
 * every vertex of the first loop the same unit normal, computed from that loop's positions.
 */
namespace Torvolio.CyOpenSolid
{
    using Torvolio.CyMath;

    public struct Face
    {
        public Loop[] loops;
        public int SurfaceNb;

        /// <summary>
        /// Reports zero rather than failing when loops is null.
        /// </summary>
        public int loopCount
        {
            get
            {
                Loop[] loopArray = this.loops;
                return (loopArray != null) ? loopArray.Length : 0;
            }
        }

        public void CalculateNormals()
        {
            // checked makes integer overflow in the index arithmetic throw instead of wrapping
            // around.
            checked
            {
                int index;
                Vertex[] vertices;
                int length;
                Loop[] loopArray2;
                double normalX = 0.0;
                double normalY = 0.0;
                double normalZ = 0.0;
                Loop[] loops = this.loops;
                // Only the first loop is used; a null or empty loops array fails on this index.
                Vertex[] vertexArray = loops[0].vertices;
                if (vertexArray == null)
                {
                    length = 0;
                }
                else
                {
                    length = vertexArray.Length;
                    index = 0;
                    if (index < length)
                    {
                        vertices = loops[0].vertices; 
                        int nextOffset = 1;
                        // Newell's method: each edge from a vertex to the next adds to each normal
                        // component, wrapping to vertex 0 after the last. For the square (0,0,0),
                        // (1,0,0), (1,1,0), (0,1,0), only the edge from (1,1,0) to (0,1,0) adds
                        // anything: (1 - 0) * (1 + 1) = 2 to normalZ.
                        do
                        {
                            ref var local = ref vertices[index];
                            double y = local.y;
                            int idx = (index + nextOffset) % length;
                            ref var local2 = ref vertices[idx];
                            double nextY = local2.y;
                            double z = local2.z;
                            double currentZ = local.z;
                            normalX += (y - nextY) * (z + currentZ);
                            ref var local3 = ref vertices[idx];
                            double x = local3.x;
                            double currentX = local.x;
                            normalY += (currentZ - z) * (x + currentX);
                            normalZ += (currentX - x) * (nextY + y);
                            index++;
                        }
                        while (index < length);
                    }
                }
                Vector3 target = new Vector3(Vector3.unitZ);
                double s = Util.Sqrt(normalY * normalY + normalX * normalX + normalZ * normalZ);
                // A near-zero sum, as for a collinear or degenerate loop, keeps the unit-z
                // default. Otherwise the sum is normalized, so (0, 0, 2) becomes (0, 0, 1).
                if (s >= 1E-08)
                {
                    target.SetValues(normalX / s, normalY / s, normalZ / s);
                }
                index = 0;
                if (index < length)
                {
                    loopArray2 = this.loops;
                    do
                    {
                        // Every vertex of the first loop gets the same normal; other loops keep
                        // theirs.
                        loopArray2[0].vertices[index].nx = target.x;
                        loopArray2[0].vertices[index].ny = target.y;
                        loopArray2[0].vertices[index].nz = target.z;
                        index++;
                    }
                    while (index < length);
                }
            }
        }
    }
}
