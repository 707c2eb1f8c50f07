using System;
using Torvolio.CyCore;
using Torvolio.CyGUI.Drawing;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// Display layer of a PsiTherm detail: draws the temperature colour field of the calculated detail. It is a child of the
    /// <see cref="PsiDetailElement"/> and is shown or hidden with its picture settings.
    /// </summary>
    [Serializable()]
    public class PsiColorElement : PsiDetailLayerElement
    {
        #region member functions

        /// <summary>
        /// The properties argument is not stored here. The drawing priority sets where the layer
        /// sits among other drawn elements.
        /// </summary>
        public PsiColorElement(Document doc, PsiColorProperties properties)
            : base(doc, 17)
        {
        }

        /// <summary>
        /// create clone of input
        /// </summary>
        public PsiColorElement(PsiColorElement source)
            : base(source)
        {
        }

        /// <summary>
        /// Deserialization constructor.
        /// </summary>
        protected PsiColorElement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        #endregion

        #region function members

        /// <summary>
        /// Draws the FEM plot of the detail as colour field.
        /// </summary>
        protected override void InsertPlot(ViewMan2D viewMan, PsiDetailElement PsiDetElem)
        {
            InsertPsiTherm(viewMan, PsiDetElem, PsiDetElem.GetFemPlot(), true);
        }

        public override object CloneUndo()
        {
            return new PsiColorElement(this);
        }

        #endregion
    }
}
