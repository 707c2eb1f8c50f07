using System.Collections.Generic;

namespace A {
    /// <summary>
    /// Grid cell of the mesh grid with the elements made from it.
    /// </summary>
    internal class GridCell {
        /// <summary>
        /// Holds the elements of the cell.
        /// </summary>
        public List<KM> hv = new List<KM>();

        /// <summary>
        /// Constructor for a cell cut by a contour; its parts are added later.
        /// </summary>
        public GridCell() {
        }

        /// <summary>
        /// Constructor for a whole cell made of one element.
        /// </summary>
        public GridCell(KM element) {
            hv.Add(element);
        }

        /// <summary>
        /// Gets the edges (bottom, right, top, left) of a whole cell, or null if the cell is cut.
        /// </summary>
        public WM[] L {
            get {
                if (hv.Count == 1 && hv[0].hn && hv[0].hm.Length == 4) {
                    return hv[0].hm;
                }

                return null;
            }
        }
    }
}
