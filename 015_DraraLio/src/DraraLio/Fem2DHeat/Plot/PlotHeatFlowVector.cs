using System;

namespace DraraLio.Fem2DHeat.Plot
{
    /// <summary>
    /// A heat flow arrow: where it starts and its vector (direction, length as value).
    /// </summary>
    [Serializable]
    public class PlotHeatFlowVector
    {
        private HeatNode pos;
        private HeatNode vector;

        public PlotHeatFlowVector(HeatNode pos, HeatNode vector)
        {
            this.pos = pos;
            this.vector = vector;
        }

        public HeatNode Pos
        {
            get { return pos; }
            set { pos = value; }
        }

        public HeatNode Vector
        {
            get { return vector; }
            set { vector = value; }
        }
    }
}
