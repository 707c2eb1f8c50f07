using System;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyGUI.Drawing;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// Display layer of a PsiTherm detail: draws the heat flow arrows of the calculated detail. It is a child of the
    /// <see cref="PsiDetailElement"/> and is shown or hidden with its picture settings.
    /// </summary>
    [Serializable()]
    public class HeatFlowArrowElement : PsiDetailLayerElement
    {
        #region member functions

        /// <summary>
        /// The properties argument is not stored here. The drawing priority sets where the layer
        /// sits among other drawn elements.
        /// </summary>
        public HeatFlowArrowElement(Document doc, HeatFlowArrowProperties properties)
            : base(doc, 18)
        {
        }

        /// <summary>
        /// create clone of input
        /// </summary>
        public HeatFlowArrowElement(HeatFlowArrowElement source)
            : base(source)
        {
        }

        /// <summary>
        /// Deserialization constructor.
        /// </summary>
        protected HeatFlowArrowElement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        #endregion

        #region function members

        /// <summary>
        /// Draws an arrow for each flow vector of the heat flow plot of the detail.
        /// </summary>
        protected override void InsertPlot(ViewMan2D viewMan, PsiDetailElement PsiDetElem)
        {
            // get associated heat flow plot
            DraraLio.Fem2DHeat.Plot.PlotHeatFlow flowPlot = PsiDetElem.GetFlowPlot();
            // Without a heat flow plot or its vectors nothing is drawn.
            if (flowPlot != null && flowPlot.FlowVectors != null)
            {
                LineProperties lineProps = new LineProperties();
                lineProps.LineColor = System.Drawing.Color.Black;
                lineProps.PenStyle = PenStyle.Solid;

                foreach (DraraLio.Fem2DHeat.Plot.PlotHeatFlowVector flow in flowPlot.FlowVectors)
                {
                    // the vector holds the flux direction in X/Y and the arrow length
                    // (scaled to the longest arrow) in its value
                    Vector2 start = new Vector2(flow.Pos.X, flow.Pos.Y);
                    double dirLen = Math.Sqrt(flow.Vector.X * flow.Vector.X + flow.Vector.Y * flow.Vector.Y);
                    double len = Math.Abs(flow.Vector.temperature);
                    if (dirLen < 1E-09 || len < 1E-09) continue;

                    // shaft from the grid point along the flow, head of two strokes at a
                    // quarter of the arrow's length, 30 degrees off the shaft
                    double ux = flow.Vector.X / dirLen, uy = flow.Vector.Y / dirLen;
                    Vector2 end = new Vector2(start.x + ux * len, start.y + uy * len);
                    double head = 0.25 * len;
                    double c = Math.Cos(Math.PI / 6.0), s = Math.Sin(Math.PI / 6.0);
                    Vector2 h1 = new Vector2(end.x - head * (ux * c - uy * s), end.y - head * (uy * c + ux * s));
                    Vector2 h2 = new Vector2(end.x - head * (ux * c + uy * s), end.y - head * (uy * c - ux * s));

                    viewMan.InsertLineSegment(this, new Vector3(start.x, start.y, 0.0), new Vector3(end.x, end.y, 0.0), lineProps, V2DObjectBehaviorFlags.Visible);
                    viewMan.InsertLineSegment(this, new Vector3(end.x, end.y, 0.0), new Vector3(h1.x, h1.y, 0.0), lineProps, V2DObjectBehaviorFlags.Visible);
                    viewMan.InsertLineSegment(this, new Vector3(end.x, end.y, 0.0), new Vector3(h2.x, h2.y, 0.0), lineProps, V2DObjectBehaviorFlags.Visible);
                }
            }
        }

        public override object CloneUndo()
        {
            return new HeatFlowArrowElement(this);
        }

        #endregion
    }
}
