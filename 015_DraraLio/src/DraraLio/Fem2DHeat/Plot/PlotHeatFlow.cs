/*
 * Extends PlotElementList with a grid-thinned set of heat flow arrows built from per-triangle
 * temperature gradient vectors. CalcHeatFlowVectors places each triangle's center in a
 * HeatVectorTable grid laid over the plot extent, keeps at most one vector per grid cell (the one
 * whose center is nearest the cell's grid node), and then rescales all magnitudes so the largest
 * equals maxArrowLen. The vector list is serialized after the base data and falls back to an empty
 * list when a stream lacks it.
 */
using System;
using System.Linq;
using System.Runtime.Serialization;

namespace DraraLio.Fem2DHeat.Plot
{
    /// <summary>
    /// This class represents a list of heat flow vector
    /// </summary>
    [Serializable]
    public class PlotHeatFlow : PlotElementList, IPlotListElement
    {
        private PlotList<PlotHeatFlowVector> flowVectors = new PlotList<PlotHeatFlowVector>();
        /// <summary>
        /// Starts with an empty element list, so parent registration has nothing to visit.
        /// </summary>
        public PlotHeatFlow() : base(new PlotList<PlotElementBase>())
        {
        }
        public PlotHeatFlow(PlotList<PlotElementBase> eleList) : base(eleList)
        {
        }
        protected PlotHeatFlow(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            try
            {
                // A missing flowVectors entry makes GetValue throw, leaving an empty list.
                flowVectors = (PlotList<PlotHeatFlowVector>)info.GetValue("flowVectors", typeof(PlotList<PlotHeatFlowVector>));
            }
            catch
            {
                flowVectors = new PlotList<PlotHeatFlowVector>();
            }
        }
        /// <summary>
        /// PlotList of heat elements
        /// </summary>
        public PlotList<PlotHeatFlowVector> FlowVectors
        {
            get { return flowVectors; }
            set { flowVectors = value; }
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("flowVectors", flowVectors);
        }

        /// <summary>
        /// calculate heat flows from  heat element list
        /// </summary>
        /// <param name="gridDistances"></param>
        /// <param name="maxArrowLen"></param>
        public void CalcHeatFlowVectors(float gridDistances, float maxArrowLen)
        {
            // Uses minX, minY, sizeX and sizeY, so the plot extent must be set before calling;
            // otherwise triangle centers can fall outside the grid and are skipped.
            this.flowVectors.Clear();
            Fem2DHeat.HeatVectorTable hvTable =
                new Fem2DHeat.HeatVectorTable(this.minX, this.minY, this.sizeX, this.sizeY, gridDistances);
            int gridX = 0;
            int gridY = 0;
            // The foreach casts every entry to PlotTriangleElement, so EleList must hold only
            // triangle elements or the loop throws InvalidCastException.
            foreach (PlotTriangleElement ele in this.EleList)
            {
                HeatNode p = ele.GetCenter();
                if (ele.normalTempVector == null)
                    continue;
                if (!hvTable.FindGridPlace(p, ref gridX, ref gridY))
                    continue;
                Fem2DHeat.HeatVectorTable.GridNode grNode = hvTable.GetGridNode(gridX, gridY);
                if (grNode == null)
                    continue;
                // A negative nootherIndex marks an empty cell; it then records the index of the
                // new vector in flowVectors.
                if (grNode.nootherIndex < 0)
                {
                    PlotHeatFlowVector newVec =
                        new PlotHeatFlowVector(p, new HeatNode(ele.normalTempVector));
                    grNode.nootherIndex = this.flowVectors.Count;
                    this.flowVectors.Add(newVec);
                    continue;
                }
                // already one vector in this grid cell. Keep only the closest one
                PlotHeatFlowVector storedVector = this.flowVectors[grNode.nootherIndex];
                HeatNode gridNode = hvTable.nodes(gridX, gridY);
                float leng = gridNode.GetDistance2DTo(storedVector.Pos);
                // The stored vector stays unless this center is strictly closer to the cell's grid
                // node; on a tie the earlier element is kept.
                if (gridNode.GetDistance2DTo(p) >= leng)
                    continue;
                storedVector.Pos = p;
                storedVector.Vector = new HeatNode(ele.normalTempVector);
            }
            float maxVecLen = 0;
            foreach(PlotHeatFlowVector fv in this.flowVectors)
            {
                // The magnitude is read from the vector's temperature field, compared by absolute
                // value.
                maxVecLen = Math.Max(maxVecLen, Math.Abs(fv.Vector.temperature));
            }
            // For example, a largest magnitude of 4 with maxArrowLen 20 gives factor 5; if all
            // magnitudes are 0 the factor is 0 and nothing is divided by zero.
            float factor = maxVecLen > 0 ? maxArrowLen / maxVecLen : 0;
            foreach (PlotHeatFlowVector fv in this.flowVectors)
            {
                fv.Vector.temperature *= factor;
            }
        }

        /// <summary>
        /// Unlock all elements, not thread save, only for single thread program
        /// </summary>
        public void Unlock()
        {
            // Unlocks only the flow vector list; the base class lists are unlocked by
            // ElementsSetParent.
            this.flowVectors.Unlock();
        }

    }
}
