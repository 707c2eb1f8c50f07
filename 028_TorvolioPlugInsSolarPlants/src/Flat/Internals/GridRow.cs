/*
 * Holds the computed geometry of one module row: mounting axis lines, edge lines, stand positions,
 * a stand profile count, and two sill lines. The copy constructor creates a new Line3 object for
 * each axis and each sill line. The stand array and the edge-line array are copied as arrays only,
 * so the edge Line3 objects stay shared with the source. Serialization stores only the axis and
 * stand coordinates, so a deserialized row keeps default values for the other members.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using System;
using System.Runtime.Serialization;

namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{
    /// <summary>
    /// Class <see cref="GridRow"/> implememnts a grid row.
    /// </summary>
    [Serializable()]
    public class GridRow : ISerializable
    {
        #region Global data
        internal Line3[] AxisCoords
        {
            get
            {
                return axisCoords;
            }
            set
            {
                axisCoords = value;
            }
        }

        private Line3[] axisCoords;

        /// <summary>
        /// The front and back edge lines of the row's modules (newer generic flat layout).
        /// </summary>
        internal Line3[] EdgeAxisCoords
        {
            get;
            set;
        }

        internal Vector2[] StandCoords
        {
            get
            {
                return standCoords;
            }
            set
            {
                standCoords = value;
            }
        }

        private Vector2[] standCoords;

        internal int StandProfilesCount
        {
            get;
            set;
        }

        /// <summary>
        /// Starts as a two-slot array of nulls; the copy constructor builds one Line3 for each slot
        /// of the source.
        /// </summary>
        internal Line3[] sillLines = new Line3[2];
        #endregion

        #region Construction
        internal GridRow()
        {
        }

        internal GridRow(GridRow srcRow)
        {
            axisCoords = null;
            standCoords = null;

            if (srcRow.axisCoords != null)
            {
                axisCoords = new Line3[srcRow.axisCoords.Length];

                for (int i = 0; i < srcRow.axisCoords.Length; i++)
                {
                    axisCoords[i] = srcRow.axisCoords[i].Clone() as Line3;
                }
            }

            if (srcRow.standCoords != null)
                standCoords = srcRow.standCoords.Clone() as Vector2[];

            // Array Clone copies only the array, so both rows refer to the same edge Line3
            // objects.
            EdgeAxisCoords = srcRow.EdgeAxisCoords?.Clone() as Line3[];

            sillLines = new Line3[srcRow.sillLines.Length];

            for (int i = 0; i < srcRow.sillLines.Length; i++)
			{
			    sillLines[i] = new Line3(srcRow.sillLines[i]);
			}
        }

        /// <summary>
        /// Constructor for de-serializing.
        /// </summary>
        public GridRow(SerializationInfo info, StreamingContext context)
        {
            // The keys must match those written in GetObjectData; edge lines, sill lines and the
            // profile count are not read back.
            this.axisCoords = (Line3[])info.GetValue("axisCoords", typeof(Line3[]));
            this.standCoords = (Vector2[])info.GetValue("standCoords", typeof(Vector2[]));
        }
        #endregion

        #region ISerializable Members

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("axisCoords", this.axisCoords);
            info.AddValue("standCoords", this.standCoords);
        }

        #endregion
    }
}
