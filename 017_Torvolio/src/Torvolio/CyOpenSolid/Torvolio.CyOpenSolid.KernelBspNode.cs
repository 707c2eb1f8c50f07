namespace Torvolio.CyOpenSolid
{
    using System.Collections.Generic;

    /// <summary>
    /// Binary space partition of the faces of a kernel solid, the tool of the boolean operations:
    /// each node splits space by the plane of its first polygon; behind all planes is inside.
    /// </summary>
    internal sealed class KernelBspNode
    {
        private KernelPlane plane;
        private KernelBspNode front;
        private KernelBspNode back;
        private List<KernelPolygon> polygons = new List<KernelPolygon>();

        public KernelBspNode(List<KernelPolygon> polygons)
        {
            this.Build(polygons);
        }

        private KernelBspNode()
        {
        }

        /// <summary>
        /// Turns the solid inside out: every polygon and plane is flipped, front and back swap.
        /// </summary>
        public void Invert()
        {
            Stack<KernelBspNode> stack = new Stack<KernelBspNode>();
            stack.Push(this);
            while (stack.Count > 0)
            {
                KernelBspNode node = stack.Pop();
                foreach (KernelPolygon polygon in node.polygons)
                {
                    polygon.Flip();
                }
                if (node.plane != null)
                {
                    node.plane.Flip();
                }
                KernelBspNode temp = node.front;
                node.front = node.back;
                node.back = temp;
                if (node.front != null)
                {
                    stack.Push(node.front);
                }
                if (node.back != null)
                {
                    stack.Push(node.back);
                }
            }
        }

        /// <summary>
        /// The parts of the polygons that lie outside the solid of this tree.
        /// </summary>
        public List<KernelPolygon> ClipPolygons(List<KernelPolygon> list)
        {
            // Worked through with a stack instead of recursion, as the tree of a solid with many
            // faces can be very deep.
            List<KernelPolygon> result = new List<KernelPolygon>();
            Stack<KeyValuePair<KernelBspNode, List<KernelPolygon>>> work = new Stack<KeyValuePair<KernelBspNode, List<KernelPolygon>>>();
            work.Push(new KeyValuePair<KernelBspNode, List<KernelPolygon>>(this, list));
            while (work.Count > 0)
            {
                KeyValuePair<KernelBspNode, List<KernelPolygon>> item = work.Pop();
                KernelBspNode node = item.Key;
                if (node.plane == null)
                {
                    result.AddRange(item.Value);
                    continue;
                }
                List<KernelPolygon> f = new List<KernelPolygon>();
                List<KernelPolygon> b = new List<KernelPolygon>();
                foreach (KernelPolygon polygon in item.Value)
                {
                    polygon.SplitBy(node.plane, f, b, f, b);
                }
                if (node.front != null)
                {
                    work.Push(new KeyValuePair<KernelBspNode, List<KernelPolygon>>(node.front, f));
                }
                else
                {
                    result.AddRange(f);
                }
                // Behind a leaf plane is inside: those parts are dropped.
                if (node.back != null)
                {
                    work.Push(new KeyValuePair<KernelBspNode, List<KernelPolygon>>(node.back, b));
                }
            }
            return result;
        }

        /// <summary>
        /// Removes from this tree every polygon part that lies inside the other tree's solid.
        /// </summary>
        public void ClipTo(KernelBspNode other)
        {
            Stack<KernelBspNode> stack = new Stack<KernelBspNode>();
            stack.Push(this);
            while (stack.Count > 0)
            {
                KernelBspNode node = stack.Pop();
                node.polygons = other.ClipPolygons(node.polygons);
                if (node.front != null)
                {
                    stack.Push(node.front);
                }
                if (node.back != null)
                {
                    stack.Push(node.back);
                }
            }
        }

        public List<KernelPolygon> AllPolygons()
        {
            List<KernelPolygon> result = new List<KernelPolygon>();
            Stack<KernelBspNode> stack = new Stack<KernelBspNode>();
            stack.Push(this);
            while (stack.Count > 0)
            {
                KernelBspNode node = stack.Pop();
                result.AddRange(node.polygons);
                if (node.front != null)
                {
                    stack.Push(node.front);
                }
                if (node.back != null)
                {
                    stack.Push(node.back);
                }
            }
            return result;
        }

        /// <summary>
        /// Adds the polygons to the tree, splitting them where they cross the planes of its nodes.
        /// </summary>
        public void Build(List<KernelPolygon> list)
        {
            if (list.Count == 0)
            {
                return;
            }
            Stack<KeyValuePair<KernelBspNode, List<KernelPolygon>>> work = new Stack<KeyValuePair<KernelBspNode, List<KernelPolygon>>>();
            work.Push(new KeyValuePair<KernelBspNode, List<KernelPolygon>>(this, list));
            while (work.Count > 0)
            {
                KeyValuePair<KernelBspNode, List<KernelPolygon>> item = work.Pop();
                KernelBspNode node = item.Key;
                List<KernelPolygon> items = item.Value;
                if (items.Count == 0)
                {
                    continue;
                }
                if (node.plane == null)
                {
                    node.plane = new KernelPlane(items[0].Plane);
                }
                List<KernelPolygon> f = new List<KernelPolygon>();
                List<KernelPolygon> b = new List<KernelPolygon>();
                foreach (KernelPolygon polygon in items)
                {
                    polygon.SplitBy(node.plane, node.polygons, node.polygons, f, b);
                }
                if (f.Count > 0)
                {
                    if (node.front == null)
                    {
                        node.front = new KernelBspNode();
                    }
                    work.Push(new KeyValuePair<KernelBspNode, List<KernelPolygon>>(node.front, f));
                }
                if (b.Count > 0)
                {
                    if (node.back == null)
                    {
                        node.back = new KernelBspNode();
                    }
                    work.Push(new KeyValuePair<KernelBspNode, List<KernelPolygon>>(node.back, b));
                }
            }
        }
    }
}
