using System;
using Torvolio.CyCore;
using Torvolio.CyGUI.Drawing;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// Display layer of a PsiTherm detail: draws the heat flow lines (iso lines of the heat flow) of the calculated detail. It is a child of the
    /// <see cref="PsiDetailElement"/> and is shown or hidden with its picture settings.
    /// </summary>
    [Serializable()]
    public class HeatFlowIsoElement : PsiDetailLayerElement
    {
        #region member functions

        /// <summary>
        /// The properties argument is not stored here. The drawing priority sets where the layer
        /// sits among other drawn elements.
        /// </summary>
        public HeatFlowIsoElement(Document doc, HeatFlowIsoProperties properties)
            : base(doc, 18)
        {
        }

        /// <summary>
        /// create clone of input
        /// </summary>
        public HeatFlowIsoElement(HeatFlowIsoElement source)
            : base(source)
        {
        }

        /// <summary>
        /// Deserialization constructor.
        /// </summary>
        protected HeatFlowIsoElement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        #endregion

        #region function members

        /// <summary>
        /// Draws the heat flow plot of the detail as iso lines.
        /// </summary>
        protected override void InsertPlot(ViewMan2D viewMan, PsiDetailElement PsiDetElem)
        {
            InsertPsiTherm(viewMan, PsiDetElem, PsiDetElem.GetFlowPlot(), false);
        }

        public override object CloneUndo()
        {
            return new HeatFlowIsoElement(this);
        }

        #endregion
    }
}
