using System;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.Wall
{
    #region class WallSideData
    /// <summary>
    /// Describes one side of a wall lying in a plane
    /// </summary>
    public class WallSideData
    {
        #region construction

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="wall">The wall</param>
        /// <param name="wallSideIndex">Index of the wall side</param>
        /// <param name="layerIndex">Index of the layer</param>
        /// <param name="front">Flag if front side</param>
        /// <param name="plane">Plane of the side</param>
        public WallSideData(BaseWall wall, int wallSideIndex, int layerIndex,
                            bool front, Plane plane)
        {
            // Each entry names one layer face of one wall and the plane it lies in.
            this.Front = front;
            this.Plane = plane;
            this.Wall = wall;
            this.WallSideIndex = wallSideIndex;
            this.LayerIndex = layerIndex;
        }

        #endregion

        #region properties

        /// <summary>
        /// Flag if front side
        /// </summary>
        public bool Front { get; private set; }

        /// <summary>
        /// Plane of the side
        /// </summary>
        public Plane Plane { get; private set; }

        /// <summary>
        /// The wall
        /// </summary>
        public BaseWall Wall { get; private set; }

        /// <summary>
        /// Index of the wall side
        /// </summary>
        public int WallSideIndex { get; private set; }

        /// <summary>
        /// Index of the layer
        /// </summary>
        public int LayerIndex { get; private set; }

        #endregion
    }
    #endregion
}
