using System.Collections.Generic;

namespace A {
    /// <summary>
    /// Connector between an open edge and the open edges of another element that meet it only
    /// partly; the element is split at their nodes.
    /// </summary>
    internal class XR {
        /// <summary>
        /// Holds the edge to split.
        /// </summary>
        public WM L;

        /// <summary>
        /// Holds the edges whose nodes split it.
        /// </summary>
        public List<WM> jc = new List<WM>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public XR(WM edge, WM other) {
            L = edge;
            jc.Add(other);
        }
    }
}
