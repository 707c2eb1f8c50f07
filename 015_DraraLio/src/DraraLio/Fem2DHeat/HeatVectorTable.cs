using System;

namespace DraraLio.Fem2DHeat
{
    /// <summary>
    /// Square grid over the plotted area: each cell keeps at most one heat flow arrow.
    /// </summary>
    public class HeatVectorTable
    {
        /// <summary>
        /// One grid cell; nootherIndex is the index of its arrow, negative while it has none.
        /// </summary>
        public class GridNode
        {
            public int nootherIndex = -1;
        }

        private readonly float minX;
        private readonly float minY;
        private readonly float gridDistance;
        private readonly int cntX;
        private readonly int cntY;
        private readonly GridNode[,] grid;

        public HeatVectorTable(float minX, float minY, float sizeX, float sizeY, float gridDistance)
        {
            this.minX = minX;
            this.minY = minY;
            this.gridDistance = gridDistance > 0f ? gridDistance : Math.Max(Math.Max(sizeX, sizeY), 1e-3f);
            cntX = Math.Max(1, (int)Math.Ceiling(sizeX / this.gridDistance));
            cntY = Math.Max(1, (int)Math.Ceiling(sizeY / this.gridDistance));
            grid = new GridNode[cntX, cntY];
            for (int i = 0; i < cntX; i++)
            {
                for (int j = 0; j < cntY; j++)
                {
                    grid[i, j] = new GridNode();
                }
            }
        }

        public bool FindGridPlace(HeatNode p, ref int gridX, ref int gridY)
        {
            int gx = (int)Math.Floor((p.X - minX) / gridDistance);
            int gy = (int)Math.Floor((p.Y - minY) / gridDistance);
            // A point on the far border belongs to the last cell.
            if (gx == cntX) gx--;
            if (gy == cntY) gy--;
            if (gx < 0 || gy < 0 || gx >= cntX || gy >= cntY)
            {
                return false;
            }
            gridX = gx;
            gridY = gy;
            return true;
        }

        public GridNode GetGridNode(int gridX, int gridY)
        {
            if (gridX < 0 || gridY < 0 || gridX >= cntX || gridY >= cntY)
            {
                return null;
            }
            return grid[gridX, gridY];
        }

        /// <summary>
        /// The centre of a cell.
        /// </summary>
        public HeatNode nodes(int gridX, int gridY)
        {
            return new HeatNode(minX + (gridX + 0.5f) * gridDistance, minY + (gridY + 0.5f) * gridDistance, 0f);
        }
    }
}
