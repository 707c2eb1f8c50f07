using System;
using System.Collections.Generic;

namespace DraraLio.Fem2DHeat.Plot
{
    /// <summary>
    /// List of plot items that is saved with the drawing.
    /// </summary>
    [Serializable]
    public class PlotList<T> : List<T>
    {
        public PlotList()
        {
        }

        /// <summary>
        /// Unlock all elements, not thread save, only for single thread program
        /// </summary>
        public void Unlock()
        {
            foreach (T item in this)
            {
                IPlotListElement element = item as IPlotListElement;
                if (element != null)
                {
                    element.Unlock();
                }
            }
        }
    }
}
