/*
 * Holds the plotted finite-element mesh of a 2D heat field, its boundary-condition overlay, the
 * isotherm polylines derived from it, and the temperature range (minT, maxT, scaleT) that maps
 * temperatures to colors. Hit tests (nearest node, hottest or first element under a point,
 * overlapping text box) all scan EleList linearly in stored order. CalcIsoThermes chooses
 * temperature levels and, for each level, calcIsoTherme asks every element for its cut segment,
 * welds the segment ends into a shared node graph, walks that graph into polylines with FindPLine,
 * and splits them at sharp turns. Instances serialize through ISerializable; after deserialization
 * ElementsSetParent unlocks the lists and re-links elements to this owner.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using System.Runtime.Serialization;

namespace DraraLio.Fem2DHeat.Plot
{
    /// <summary>
    /// Data object for fast mem2d plot, without intermediate objects
    /// </summary>
    [Serializable]
    public class PlotElementList : ISerializable
    {
        /// <summary>
        /// Main heat elements; every search, isotherm and transform method iterates this list, and
        /// its elements get this object as parent.
        /// </summary>
        private PlotList<PlotElementBase> eleList = new PlotList<PlotElementBase>();
        /// <summary>
        /// Boundary-condition surfaces and lines; only AddRangeBC and Translate2D use it here, and
        /// AddRangeBC replaces it rather than appending.
        /// </summary>
        private PlotList<PlotElementBase> eleListBC = new PlotList<PlotElementBase>();
        private PlotList<PlotIsoThermPoly> isoThermList = new PlotList<PlotIsoThermPoly>();
        private PlotList<PlotIsoThermPoly> isoLetteringList = new PlotList<PlotIsoThermPoly>();
        private PlotList<PlotIsoThermPoly> isoThermListFix = new PlotList<PlotIsoThermPoly>();
        /// <summary>
        /// Searched by FindOverlappedTextBox; nothing in this class fills it.
        /// </summary>
        private PlotList<PlotTextBox> isoTextBoxList = new PlotList<PlotTextBox>();
        /// <summary>
        /// Set to 2 when written; stays -1 when a stream lacks the version entry.
        /// </summary>
        private int dataVersion = -1;
        public float sizeX;
        public float sizeY;
        public float minT;
        /// <summary>
        /// minT, maxT and scaleT drive both color mapping (index = (T - minT) * scaleT) and the
        /// range of isotherm levels; maxT and scaleT start at 1.
        /// </summary>
        public float maxT = 1;
        public float scaleT = 1;
        public float minX;
        public float minY;
        public int fillColorType;

        public PlotElementList()
        {
        }
        /// <summary>
        /// Deserialization constructor; the scalar extents and temperature range are required,
        /// while the version, the isotherm lists, fillColorType and isoLetteringList are optional
        /// and keep their field defaults when absent.
        /// </summary>
        protected PlotElementList(SerializationInfo info, StreamingContext context)
        {
            try
            {
                // SerializationInfo.GetValue throws when the key is missing, so streams without a
                // version entry fall back to -1.
                dataVersion = (int)info.GetValue("_dataVersion", typeof(int));
            }
            catch
            {
                dataVersion = -1;
            }
            sizeX = (float)info.GetValue("sizeX", typeof(float));
            sizeY = (float)info.GetValue("sizeY", typeof(float));
            minT = (float)info.GetValue("minT", typeof(float));
            maxT = (float)info.GetValue("maxT", typeof(float));
            scaleT = (float)info.GetValue("scaleT", typeof(float));
            minX = (float)info.GetValue("minX", typeof(float));
            minY = (float)info.GetValue("minY", typeof(float));
            if (dataVersion < 2222222)
            {
                eleList = (PlotList<PlotElementBase>)info.GetValue("eleList", typeof(PlotList<PlotElementBase>));
                eleListBC = (PlotList<PlotElementBase>)info.GetValue("eleListBC", typeof(PlotList<PlotElementBase>));
                // A missing entry leaves the empty list from the field initializer in place.
                try
                {
                    isoThermList = (PlotList<PlotIsoThermPoly>)info.GetValue("isoThermList", typeof(PlotList<PlotIsoThermPoly>));
                }
                catch
                {
                }
                try
                {
                    isoThermListFix = (PlotList<PlotIsoThermPoly>)info.GetValue("isoThermListFix", typeof(PlotList<PlotIsoThermPoly>));
                }
                catch
                {
                }
            }
            try
            {
                // A missing entry leaves fillColorType at 0.
                fillColorType = (int)info.GetValue("fillColorType", typeof(int));
            }
            catch
            {
            }
            try
            {
                isoLetteringList = (PlotList<PlotIsoThermPoly>)info.GetValue("isoLetteringList", typeof(PlotList<PlotIsoThermPoly>));
            }
            catch
            {
            }
        }
        /// <summary>
        /// Adopts the given list by reference after unlocking it, then points each element's parent
        /// at this object.
        /// </summary>
        public PlotElementList(PlotList<PlotElementBase> eleList)
        {
            eleList.Unlock();
            this.eleList = eleList;
            // register parent
            foreach (PlotElementBase o in this.eleList)
                o.parent = this;
        }
        /// <summary>
        /// PlotList of heat elements
        /// </summary>
        public PlotList<PlotElementBase> EleList
        {
            get { return eleList; }
            set { eleList = value; }
        }
        /// <summary>
        /// flaches and lines for boundary condition plot
        /// </summary>
        public PlotList<PlotElementBase> EleListBC
        {
            get { return eleListBC; }
            set { eleListBC = value; }
        }
        /// <summary>
        /// list of calcluated iso therm polys
        /// </summary>
        public PlotList<PlotIsoThermPoly> IsoThermList
        {
            get { return isoThermList; }
            set { isoThermList = value; }
        }
        /// <summary>
        /// list of calcluated iso letterings
        /// </summary>
        public PlotList<PlotIsoThermPoly> IsoLetteringList
        {
            get { return isoLetteringList; }
            set { isoLetteringList = value; }
        }
        /// <summary>
        /// list of iso therm polys with fixed temperatures
        /// </summary>
        public PlotList<PlotIsoThermPoly> IsoThermListFix
        {
            get { return isoThermListFix; }
            set { isoThermListFix = value; }
        }

        public PlotList<PlotTextBox> IsoTextBoxList
        {
            get { return isoTextBoxList; }
            set { isoTextBoxList = value; }
        }

        /// <summary>
        /// Writes the current format; IsoTextBoxList is not included, so a round trip returns it
        /// empty.
        /// </summary>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            dataVersion = 2;
            info.AddValue("_dataVersion", dataVersion);
            info.AddValue("sizeX", sizeX);
            info.AddValue("sizeY", sizeY);
            info.AddValue("minT", minT);
            info.AddValue("maxT", maxT);
            info.AddValue("scaleT", scaleT);

            info.AddValue("minX", minX);
            info.AddValue("minY", minY);

            info.AddValue("eleList", eleList);

            info.AddValue("eleListBC", eleListBC);
            info.AddValue("isoThermList", isoThermList);
            info.AddValue("isoLetteringList", isoLetteringList);
            info.AddValue("isoThermListFix", isoThermListFix);
            info.AddValue("fillColorType", fillColorType);
        }

        /// <summary>
        /// Unlocks all six lists, but sets parent only on EleList elements; boundary elements get
        /// their parent in AddRangeBC.
        /// </summary>
        public void ElementsSetParent()
        {
            eleList.Unlock();

            eleListBC.Unlock();
            isoThermList.Unlock();
            isoLetteringList.Unlock();
            isoThermListFix.Unlock();
            IsoTextBoxList.Unlock();

            // register parent
            foreach (PlotElementBase o in this.eleList)
                o.parent = this;
        }

        /// <summary>
        /// find node w.r.t distance
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="catchRadius"></param>
        /// <returns></returns>
        public HeatNode FindNearestNode(double x, double y, double catchRadius)
        {
            // Returns the node closest to (x, y) among those strictly within catchRadius, or null
            // when none qualifies; on equal distances the first one found wins.
            HeatNode nearestNode = null;
            double nearestDist = double.MaxValue;
            // try to find node near to clicked point
            foreach (PlotElementBase o in this.eleList)
            {
                foreach (HeatNode node in o.nodes)
                {
                    double dx = node.coords[0] - x;
                    double dy = node.coords[1] - y;
                    // Euclidean distance in world coordinates; a node exactly at catchRadius is
                    // not caught.
                    double d = Math.Sqrt(dx * dx + dy * dy);
                    if (d < catchRadius)
                    {
                        if (d < nearestDist)
                        {
                            nearestNode = node;
                            nearestDist = d;
                        }
                    }
                }
            }
            return nearestNode;
        }

        /// <summary>
        /// find hottest element under x/y
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="catchRadius"></param>
        /// <param name="tempUnderPoint"></param>
        /// <returns></returns>
        public PlotElementBase Find_Hottest_Element(double x, double y, double catchRadius, ref double tempUnderPoint)
        {
            // Gathers elements that have a node within catchRadius, then among those that contain
            // either the click point or that node picks the one with the largest absolute
            // temperature, writing that temperature to tempUnderPoint (left unchanged when null is
            // returned).
            PlotElementBase retEle = null;
            float xx = (float)x;
            float yy = (float)y;
            List<PlotElementBase> pl = new List<PlotElementBase>();
            List<HeatNode> no = new List<HeatNode>();
            // try to find node near to clicked point
            foreach (PlotElementBase o in this.eleList)
            {
                foreach (HeatNode node in o.nodes)
                {
                    double dx = node.coords[0] - x;
                    double dy = node.coords[1] - y;
                    double d = Math.Sqrt(dx * dx + dy * dy);
                    if (d < catchRadius)
                    {
                        pl.Add(o);
                        no.Add(node);
                        // Only the first caught node of each element is recorded, so pl and no
                        // stay index-aligned with one entry per element.
                        break;
                    }
                }
            }
            float temperature = 0.0f;
            float maxTemp = float.MinValue;
            for (int i = 0; i < pl.Count; ++i)
            {
                // The click point is tried first; the caught node is the fallback for clicks just
                // outside an element, for example on a shared edge.
                if (pl[i].Intersection(xx, yy, out temperature, 1e-05)
                    || pl[i].Intersection(no[i].X, no[i].Y, out temperature, 1e-05))
                {
                    // maxTemp starts at float.MinValue, so the first hit always wins; strict >
                    // keeps the earlier element on equal magnitudes.
                    if (Math.Abs(temperature) > maxTemp)
                    {
                        tempUnderPoint = temperature;
                        maxTemp = Math.Abs(temperature);
                        retEle = pl[i];
                    }
                }
            }
            return retEle;
        }

        /// <summary>
        /// find hottest element under point
        /// NOT WORING IF POINT IS ON BORDER
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="tempUnderPoint"></param>
        /// <returns></returns>
        public PlotElementBase Find_Hottest_Element(double x, double y, ref double tempUnderPoint)
        {
            // Tests only the click point with tolerance 1e-05 against every element and keeps the
            // one with the largest absolute temperature; tempUnderPoint is written only when an
            // element is found.
            PlotElementBase retEle = null;
            float xx = (float)x;
            float yy = (float)y;
            float temperature = 0.0f;
            float maxTemp = float.MinValue;
            // try to find node near to clicked point
            foreach (PlotElementBase o in this.eleList)
            {
                if (o.Intersection(xx, yy, out temperature, 1e-05))
                {
                    if (Math.Abs(temperature) > maxTemp)
                    {
                        tempUnderPoint = temperature;
                        maxTemp = Math.Abs(temperature);
                        retEle = o;
                    }
                }
            }
            return retEle;
        }

        /// <summary>
        /// calc color w.r.t. min/max temp and temperature param
        /// </summary>
        /// <param name="temperature"></param>
        /// <returns></returns>
        public Color CalcColor(float temperature)
        {
            // Truncates (T - minT) * scaleT to a palette index; for example minT 20, scaleT 2 and
            // T 25.7 give n = 11.4 and index 11. Each channel value is scaled by 255, and
            // Color.FromArgb throws if a result falls outside 0..255.
            float n = (temperature - this.minT) * this.scaleT;
            float c1 = PlotManager.GetColor(PlotManager.eColor.R, (int)n);
            float c2 = PlotManager.GetColor(PlotManager.eColor.G, (int)n);
            float c3 = PlotManager.GetColor(PlotManager.eColor.B, (int)n);
            int i1 = (int)(255 * c1);
            int i2 = (int)(255 * c2);
            int i3 = (int)(255 * c3);
            Color color = Color.FromArgb(i1, i2, i3);
            return color;
        }

        /// <summary>
        /// find hottest element, if not found return null
        /// it returns NOT the hottest element if click point is at the border
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="tempUnderPoint"></param>
        /// <returns></returns>
        public PlotElementBase FindElement(double x, double y, ref double tempUnderPoint)
        {
            // Returns the first element in list order whose default Intersection test contains the
            // point, so with overlapping or adjacent elements the result depends on order, not on
            // temperature.
            float xx = (float)x;
            float yy = (float)y;
            float temperature = 0.0f;
            // try to find node near to clicked point
            foreach (PlotElementBase o in this.eleList)
            {
                if (o.Intersection(xx, yy, out temperature))
                {
                    tempUnderPoint = temperature;
                    return o;
                }
            }
            return null;
        }

        /// <summary>
        /// find Element below, with bord case
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="onBorderOK"></param>
        /// <param name="tempUnderPoint"></param>
        /// <returns></returns>
        public PlotElementBase FindElement(double x, double y, bool onBorderOK, ref double tempUnderPoint)
        {
            float xx = (float)x;
            float yy = (float)y;
            float temperature = 0.0f;
            // try to find node near to clicked point
            foreach (PlotElementBase o in this.eleList)
            {
                // Same first-match rule as the overload above, with the border handling passed
                // through to Intersection.
                if (o.Intersection(xx, yy, out temperature, onBorderOK))
                {
                    tempUnderPoint = temperature;
                    return o;
                }
            }
            return null;
        }

        /// <summary>
        /// test, if given textbox is overlapping with an existing textbox
        /// NOT OPTIMIZED FOR LARGE DATA SETS !!!!!!!!!!!
        /// </summary>
        /// <param name="box"></param>
        /// <returns></returns>
        public PlotTextBox FindOverlappedTextBox(PlotTextBox box)
        {
            // Linear scan; returns the first stored box that overlaps, or null.
            foreach (PlotTextBox actBox in this.IsoTextBoxList)
            {
                if (PlotTextBox.Overlapping(actBox, box))
                    return actBox;
            }
            return null;
        }

        /// <summary>
        /// isSameNode
        /// </summary>
        /// <param name="newNode"></param>
        /// <param name="nodeList"></param>
        /// <returns></returns>
        private bool isSameNode(HeatNode newNode, List<HeatNode> nodeList)
        {
            // Returns true when a node lies within 1e-05 of newNode on both axes; otherwise
            // appends newNode and returns false, so the list collects one node per coordinate
            // position.
            foreach (HeatNode nextNode in nodeList)
            {
                if (newNode.coords[0] < nextNode.coords[0] - 1e-05f)
                    continue;
                if (newNode.coords[0] > nextNode.coords[0] + 1e-05f)
                    continue;
                if (newNode.coords[1] < nextNode.coords[1] - 1e-05f)
                    continue;
                if (newNode.coords[1] > nextNode.coords[1] + 1e-05f)
                    continue;
                return true;
            }
            nodeList.Add(newNode);
            return false;
        }

        /// <summary>
        /// getNormalizedNode
        /// </summary>
        /// <param name="newNode"></param>
        /// <param name="nodeList"></param>
        /// <param name="isNewNode"></param>
        /// <returns></returns>
        private HeatNode getNormalizedNode(HeatNode newNode, List<HeatNode> nodeList, out bool isNewNode)
        {
            // Welds cut points: returns an existing node within 1e-05 on both axes, or adds a copy
            // of newNode whose tag is a fresh empty edge list.
            isNewNode = false;
            foreach (HeatNode nextNode in nodeList)
            {
                if (newNode.coords[0] < nextNode.coords[0] - 1e-05f)
                    continue;
                if (newNode.coords[0] > nextNode.coords[0] + 1e-05f)
                    continue;
                if (newNode.coords[1] < nextNode.coords[1] - 1e-05f)
                    continue;
                if (newNode.coords[1] > nextNode.coords[1] + 1e-05f)
                    continue;
                return nextNode;
            }
            isNewNode = true;
            // A copy is stored because the caller reuses newNode for every element, and the tag
            // becomes the node's adjacency list for the walk in FindPLine.
            HeatNode nextNode2 = new HeatNode(newNode.coords[0], newNode.coords[1], newNode.temperature);
            nextNode2.tag = new List<Edge>();
            nodeList.Add(nextNode2);
            return nextNode2;
        }

        /// <summary>
        /// Convenience overload with no fixed temperatures, so all levels go to IsoThermList.
        /// </summary>
        public bool CalcIsoThermes(float temperaturStep)
        {
            return CalcIsoThermes(temperaturStep, null);
        }

        /// <summary>
        /// Builds the polylines for one temperature; returns null if any step throws, and an empty
        /// list when no element is cut.
        /// </summary>
        private PlotList<PlotIsoThermPoly> calcIsoTherme(float temperature)
        {
            try
            {
                // store intersection points
                PlotList<PlotIsoThermPoly> iso_therm_line = new PlotList<PlotIsoThermPoly>();

                List<HeatNode> l_nodes = new List<HeatNode>();


                // hashed edges
                HashSet<Edge> edges = new HashSet<Edge>();

                // backup all edges
                HeatNode nextNode1 = new HeatNode();
                HeatNode nextNode2 = new HeatNode();
                foreach (PlotElementBase o in this.eleList)
                {
                    // nextNode1 and nextNode2 are reused across elements, which is safe only
                    // because getNormalizedNode stores copies.
                    if (o.CutInTempHight(temperature, ref nextNode1, ref nextNode2))
                    {
                        bool isNewNode1;
                        HeatNode ssNode1 = getNormalizedNode(nextNode1, l_nodes, out isNewNode1);
                        bool isNewNode2;
                        HeatNode ssNode2 = getNormalizedNode(nextNode2, l_nodes, out isNewNode2);
                        // When both cut points resolve to the same welded node the segment has no
                        // length and is dropped.
                        if (ssNode1.Equals(ssNode2))
                            continue;
                        Edge edge = new Edge(ssNode1, ssNode2);
                        ((List<Edge>)ssNode1.tag).Add(edge);
                        ((List<Edge>)ssNode2.tag).Add(edge);
                        // Edge does not override Equals or GetHashCode, so the set and every
                        // Equals check on edges compare references.
                        bool ins = edges.Add(edge);
                    }
                }

                if (edges.Count < 1)
                    return iso_therm_line;

                // share all polyLines
                while (edges.Count > 0)
                {
                    List<Edge> handledEles = new List<Edge>();
                    List<HeatNode> noListF = new List<HeatNode>();
                    List<HeatNode> noListB = new List<HeatNode>();
                    // Any remaining edge seeds the next polyline; HashSet order is unspecified, so
                    // the starting point can vary.
                    HashSet<Edge>.Enumerator edgeEnum = edges.GetEnumerator();
                    edgeEnum.MoveNext();
                    Edge actEle = edgeEnum.Current;
                    // noListF walks away from the seed edge starting at L, noListB starting at F;
                    // maxLen is the count of edges still unassigned.
                    PlotElementList.FindPLine(edges.Count, handledEles, noListF, actEle, actEle.L);
                    PlotElementList.FindPLine(edges.Count, handledEles, noListB, actEle, actEle.F);

                    // Both walks add the seed edge, so its second Remove returns false; every edge
                    // reached leaves the set, which guarantees the outer loop ends.
                    foreach (Edge ele in handledEles)
                    {
                        bool b = edges.Remove(ele);
                    }

                    PlotIsoThermPoly poly = new PlotIsoThermPoly();
                    HeatNode newMainNode = null;
                    // noListF is reversed so the polyline runs from the far end through L, across
                    // the seed edge to F, and on along noListB; consecutive points closer than
                    // 1e-05 on both axes are dropped.
                    for (int i = noListF.Count - 1; i >= 0; i--)
                    {
                        HeatNode next = noListF[i];
                        if (poly.nodes.Count == 0)
                        {
                            newMainNode = next;
                            poly.nodes.Add(newMainNode);
                            continue;
                        }
                        if (Math.Abs(next.X - newMainNode.X) <= 1e-05f)
                            if (Math.Abs(next.Y - newMainNode.Y) <= 1e-05f)
                                continue;

                        poly.nodes.Add(next);
                        newMainNode = next;
                    }
                    if (newMainNode == null)
                    {
                        poly.nodes.Add(noListB[0]);
                        newMainNode = noListB[0];
                    }
                    foreach (HeatNode next in noListB)
                    {
                        if (Math.Abs(next.X - newMainNode.X) <= 1e-05f)
                            if (Math.Abs(next.Y - newMainNode.Y) <= 1e-05f)
                                continue;

                        poly.nodes.Add(next);
                        newMainNode = next;
                    }

                    iso_therm_line.Add(poly);

                }  // all single polys extracted

                PlotList<PlotIsoThermPoly> dubledRemoved = new PlotList<PlotIsoThermPoly>();
                // remove dubled or superfluous points
                foreach (PlotIsoThermPoly poly in iso_therm_line)
                {
                    // Polylines with fewer than two points cannot be drawn and are dropped.
                    if (poly.nodes.Count < 2)
                        continue;

                    // recreate the new poly line
                    PlotIsoThermPoly newPoly = new PlotIsoThermPoly();
                    newPoly.nodes.Add(poly.nodes[0]);
                    newPoly.nodes.Add(poly.nodes[1]);
                    // Splits each polyline at sharp turns. For each triple it compares the unit
                    // directions of the two segments, and a dot product below 0.7 (a turn of more
                    // than about 45.6 degrees) closes the current piece and starts a new one at
                    // the corner point.
                    for (int i = poly.nodes.Count, j = 2; j < i; ++j)
                    {
                        HeatNode oldN0 = poly.nodes[j - 2];
                        HeatNode oldN1 = poly.nodes[j - 1];
                        HeatNode oldN2 = poly.nodes[j];

                        HeatNode n1 = HeatNode.Subtract2D(oldN1, oldN0);
                        HeatNode n2 = HeatNode.Subtract2D(oldN2, oldN1);
                        float len1 = n1.Normalize2DLen();
                        float len2 = n2.Normalize2DLen();
                        // If either segment is 1e-05 or shorter, oldN2 is not copied into the new
                        // polyline.
                        if ((len1 > 1e-05f) && (len2 > 1e-05f))
                        {
                            float dotP = HeatNode.Dot2D(n1, n2);
                            if (dotP < 0.7)
                            {
                                // close pline
                                dubledRemoved.Add(newPoly);

                                // start new pline
                                newPoly = new PlotIsoThermPoly();
                                newPoly.nodes.Add(oldN1);
                            }

                            newPoly.nodes.Add(oldN2);
                        }
                    }
                    dubledRemoved.Add(newPoly);
                }
                return dubledRemoved;
            }
            catch
            {
                // Any failure drops this level only; CalcIsoThermes skips a null result.
                return null;
            }
        }

        private static void FindPLine(List<Edge> handledEdges,
            List<Edge> edgeF, List<HeatNode> oNoF, Edge oldEle, HeatNode actNode)
        {
            HeatNode nextNode = null;
            Edge nextEle = null;
            do
            {
                oNoF.Add(actNode);
                edgeF.Add(oldEle);
                List<Edge> l_ele = (List<Edge>)actNode.tag;
                nextEle = null;
                nextNode = null;
                foreach (Edge listEle in l_ele)
                {
                    if (listEle.Equals(oldEle))
                        continue;
                    nextEle = listEle;
                    break;
                }
                if (nextEle != null)
                {
                    if (actNode.Equals(nextEle.L))
                        nextNode = nextEle.F;
                    else if (actNode.Equals(nextEle.F))
                        nextNode = nextEle.L;
                }
                oldEle = nextEle;
                actNode = nextNode;

                if (nextNode == null)
                    break;
                if (edgeF.Count > handledEdges.Count)
                    break; // do nothing to avoid circle

            }
            while (nextNode != null);
        }

        /// <summary>
        /// FindPLine
        /// </summary>
        /// <param name="maxLen"></param>
        /// <param name="handledEle"></param>
        /// <param name="oNoF"></param>
        /// <param name="prevEle"></param>
        /// <param name="actNode"></param>
        private static void FindPLine(int maxLen, List<Edge> handledEle, List<HeatNode> oNoF,
            Edge prevEle, HeatNode actNode)
        {
            // Follows the chain of edges from actNode, leaving by an edge other than prevEle at
            // each node, until it reaches a dead end, returns to the start node, or has handled
            // more than maxLen edges. Visited nodes go to oNoF (cleared first) and traversed edges
            // to handledEle.
            HeatNode nextNode = null;
            HeatNode firstNode = actNode;
            Edge nextEle = null;
            oNoF.Clear();
            do
            {
                // Collinear runs are compressed: if the new direction has a 2D cross product of
                // 1e-05 or less with the previous one, the last stored point is moved to actNode
                // instead of adding a point. For example (0,0),(1,0),(2,0) ends as two points.
                int len = oNoF.Count;
                if (len < 2)
                {
                    oNoF.Add(actNode);
                }
                else
                {
                    HeatNode preNodeDir = HeatNode.Subtract(oNoF[len - 1], oNoF[len - 2]);
                    HeatNode dir = HeatNode.Subtract(actNode, oNoF[len - 1]);
                    preNodeDir.Normalize2D();
                    dir.Normalize2D();
                    if (Math.Abs(HeatNode.CrossPro2D(preNodeDir, dir)) > 1e-05)
                        oNoF.Add(actNode);
                    else
                        oNoF[len - 1].CopyCoord(actNode);
                }

                // The same edge can be added more than once, such as the seed edge from both
                // walks; the caller's Remove tolerates that.
                handledEle.Add(prevEle);
                // nextNode still holds the node reached in the previous pass, so this stops a
                // closed loop once the walk is back at its first node.
                if (ReferenceEquals(firstNode, nextNode))
                    break;
                List<Edge> l_ele = (List<Edge>)actNode.tag;
                nextEle = null;
                nextNode = null;
                foreach (Edge listEle in l_ele)
                {
                    if (listEle.Equals(prevEle))
                        continue;
                    nextEle = listEle;
                    break;
                }
                if (nextEle != null)
                {
                    // does the ele contain our main node
                    if (actNode.Equals(nextEle.L))
                        nextNode = nextEle.F;
                    else if (actNode.Equals(nextEle.F))
                        nextNode = nextEle.L;
                }
                // both nextEle and nextNode are needed for propper iteration

                bool b = l_ele.Remove(prevEle);
                // prevEle was just removed from actNode's adjacency list, so later walks through
                // this node cannot step back onto an edge already used.
                prevEle = nextEle;
                actNode = nextNode;

                if (nextNode == null)
                    break;
                // Stops the walk if it keeps going longer than the number of edges that were left.
                if (handledEle.Count > maxLen)
                    break; // do nothing to avoid circle
            }
            while (nextNode != null);
        }

        /// <summary>
        /// calculate iso in steps of given temperature step
        /// </summary>
        /// <param name="temperaturStep"></param>
        /// <param name="fixTemperatures"></param>
        /// <returns>true = no error</returns>
        public bool CalcIsoThermes(float temperaturStep, float[] fixTemperatures)
        {
            // Rebuilds IsoThermList and IsoThermListFix and clears IsoLetteringList. Regular
            // levels are spaced temperaturStep apart between minT and maxT, and levels within 1%
            // of a step of a fixed temperature go only to the fixed list. Returns false on an
            // exception or an oversized maxT.
            try
            {
                this.IsoThermList.Clear();
                this.isoLetteringList.Clear();
                this.isoThermListFix.Clear();
                // Steps below about 0.05 leave the lists empty but still report success.
                if (temperaturStep < 0.0499f)
                {
                    Debug.Assert(false);
                    return true;
                }
                // find highes index lower than minT
                int k = 0;
                // Chooses the first level from minT: with step 1, minT -3.7 truncates to k = -3
                // (level -3), minT 3.7 gives k = 4 (level 4), and minT 4.0 gives k = 5, so a
                // positive minT that is an exact multiple is skipped.
                if (this.minT < -0)
                    k = (int)(this.minT / temperaturStep);
                else
                    k = (int)(this.minT / temperaturStep) + 1;
                float actTemp = k * temperaturStep;

                // No level fits below maxT, so the lists stay empty and the result is success.
                if (actTemp > this.maxT - 0.0001f)
                    return true;
                if (this.maxT > 10000000000)
                    return false;

                List<float> temps = new List<float>();
                // Tolerance for matching levels: with step 5 two temperatures within 0.05 count as
                // equal.
                float epsTemps = temperaturStep * 0.01f;
                while (actTemp < this.maxT - 0.001f)
                {
                    // Only when fixed temperatures are given are near-duplicate levels filtered;
                    // otherwise each step is added directly.
                    if ((fixTemperatures != null) && (fixTemperatures.Length > 0))
                    {
                        bool found = false;
                        foreach (float f in temps)
                        {
                            if (Math.Abs(f - actTemp) < epsTemps)
                            {
                                found = true;
                                break;
                            }
                        }
                        if (!found)
                            temps.Add(actTemp);
                    }
                    else
                        temps.Add(actTemp);
                    // The step is at least about 0.05, so the loop always moves forward.
                    actTemp += temperaturStep;
                }

                foreach (float readTemp in temps)
                {
                    // skip fix temperatures in loop 
                    bool isFixTemp = false;
                    // A regular level matching any fixed temperature within epsTemps is skipped
                    // here, because the fixed loop below draws it.
                    if ((fixTemperatures != null) && (fixTemperatures.Length > 0))
                    {
                        for (int i = 0; i < fixTemperatures.Length; ++i)
                        {
                            if (Math.Abs(readTemp - fixTemperatures[i]) < epsTemps)
                                isFixTemp = true;
                        }
                    }
                    if (isFixTemp)
                        continue;
                    PlotList<PlotIsoThermPoly> newPl = this.calcIsoTherme(readTemp);
                    if (newPl != null)
                        this.isoThermList.AddRange(newPl);
                }
                // Each fixed temperature is traced even if it lies outside minT..maxT; those
                // results go to IsoThermListFix.
                if ((fixTemperatures != null) && (fixTemperatures.Length > 0))
                {
                    foreach (float readTemp in fixTemperatures)
                    {
                        PlotList<PlotIsoThermPoly> newPl = this.calcIsoTherme(readTemp);
                        if (newPl != null)
                            this.isoThermListFix.AddRange(newPl);
                    }
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// add bc on graph
        /// </summary>
        /// <param name="eleList"></param>
        public void AddRangeBC(PlotList<PlotElementBase> eleList)
        {
            // Replaces eleListBC with the given list by reference, not appending, and sets each
            // element's parent.
            eleList.Unlock();
            eleListBC = eleList;
            // register parent
            foreach (PlotElementBase o in this.eleListBC)
                o.parent = this;
        }
        /// <summary>
        /// Place all coordinates relative to local coord-system related to sin and cos (rot angle)
        /// </summary>
        /// <param name="tx"></param>
        /// <param name="ty"></param>
        /// <param name="fCos"></param>
        /// <param name="fSin"></param>
        public void Translate2D(float tx, float ty, float fCos, float fSin)
        {
            // An identity transform within 1e-05 on every parameter returns without touching any
            // node.
            if ((Math.Abs(tx) < 1e-05f) && (Math.Abs(ty) < 1e-05f)
                && (Math.Abs(fCos - 1) < 1e-05f) && (Math.Abs(fSin) < 1e-05f))
                return;

            // Nodes from both the main and boundary lists are collected through isSameNode, which
            // keeps one node per coordinate position so each position is transformed once.
            List<HeatNode> nodes = new List<HeatNode>();
            foreach (PlotElementBase e in this.EleList)
            {
                foreach (HeatNode no in e.nodes)
                {
                    if (no != null)
                        isSameNode(no, nodes);
                }
            }
            foreach (PlotElementBase e in this.EleListBC)
            {
                foreach (HeatNode no in e.nodes)
                {
                    if (no != null)
                        isSameNode(no, nodes);
                }
            }
            foreach (HeatNode no in nodes)
            {
                no.Translate2D(tx, ty, fCos, fSin);
            }
        }


        /// <summary>
        /// classEdge
        /// </summary>
        private class Edge
        {
            /// <summary>
            /// 1-node list
            /// </summary>
            public HeatNode L = new HeatNode();

            /// <summary>
            /// 2-node list
            /// </summary>
            public HeatNode F = new HeatNode();
            /// <summary>
            /// Constructor
            /// </summary>
            public Edge(HeatNode L1, HeatNode L2)
            {
                // Edge is one isotherm segment between two welded nodes; the walk treats L and F
                // alike and picks whichever end it did not arrive at.
                this.L = L1;
                this.F = L2;
            }
        }
    }
}
