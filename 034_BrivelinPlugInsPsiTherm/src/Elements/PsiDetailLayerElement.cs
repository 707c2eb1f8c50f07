using System;
using System.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements;
using Brivelin.PlugIns.PsiTherm.V2D;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// Display layer of a PsiTherm detail (temperature colour field, isotherms, heat flow colour field, heat flow lines
    /// and arrows). It is a child of the <see cref="PsiDetailElement"/> and is shown or hidden with its picture settings;
    /// the derived layers only tell what they draw of the detail's plots.
    /// </summary>
    [Serializable()]
    public abstract class PsiDetailLayerElement : AECElement, ICloneable, System.Runtime.Serialization.ISerializable, IPsiThermElement
    {
        #region member functions

        /// <summary>
        /// The drawing priority sets where the layer sits among other drawn elements.
        /// </summary>
        protected PsiDetailLayerElement(Document doc, int drawingPriority)
            : base(doc)
        {
            this.DrawingPriority = drawingPriority;
        }

        /// <summary>
        /// create clone of input
        /// </summary>
        protected PsiDetailLayerElement(PsiDetailLayerElement source)
            : base(source)
        {
        }

        /// <summary>
        /// Deserialization constructor.
        /// </summary>
        protected PsiDetailLayerElement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Clone, the same thing as the copy constructor, but with a new guid.
        /// </summary>
        public override object Clone()
        {
            PsiDetailLayerElement cloneObj = (PsiDetailLayerElement)CloneUndo();
            cloneObj.objectGuid = System.Guid.NewGuid();
            return cloneObj;
        }

        #endregion

        #region IPsiThermElement

        public bool IsPartOfPsiTherm
        {
            get { return true; }
        }

        public bool NewCalculationIsNecessary
        {
            get { return false; }
        }

        #endregion IPsiThermElement

        #region function members

        /// <summary>
        /// The layer follows its detail: it is not resized, rotated or mirrored by itself.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            if (FlagSet.AnyFlagsSet(modification, Modifications.Resize | Modifications.Rotate | Modifications.Mirror))
                return false;

            return true;
        }

        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Only an undo entry is recorded; the plot itself belongs to the detail.
        /// </summary>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            if (createUndoEntry)
            {
                bool bOk = this.Document.DocUndoManager.AddElement(this);
            }
        }

        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
        }

        /// <summary>
        /// This function adds the internal 2D representation of the object to the
        /// given 2D viewmanger.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            try
            {
                // insert only into viewmen of the same view specificity
                if ((viewMan.PrefersViewSpecific && !this.IsViewSpecific)
                        ||
                (!viewMan.PrefersViewSpecific && this.IsViewSpecific)
                )
                    return;

                // The layer is drawn from its parent detail element. Without a parent nothing is
                // inserted.
                PsiDetailElement PsiDetElem = PsiDetailElement.GetParentFromPlotElement(this);
                if (PsiDetElem == null) return; // element currently without parent

                InsertPlot(viewMan, PsiDetElem);
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Inserts what the layer draws of the plots of its parent detail.
        /// </summary>
        protected abstract void InsertPlot(ViewMan2D viewMan, PsiDetailElement PsiDetElem);

        /// <summary>
        /// Inserts the given plot of the detail as colour field (drawFillColor) or as iso lines.
        /// Without a plot nothing is drawn.
        /// </summary>
        protected void InsertPsiTherm(ViewMan2D viewMan, PsiDetailElement PsiDetElem, DraraLio.Fem2DHeat.Plot.PlotElementList plot, bool drawFillColor)
        {
            if (plot != null)
            {
                V2DPsiThermProperties propsPsi = new V2DPsiThermProperties();
                propsPsi.elementScale = PsiDetElem.PsiProps.GetElementScale();
                propsPsi.drawFEMElements = false;
                propsPsi.drawFillColor = drawFillColor;
                propsPsi.fillColorTrans = 1.0;
                propsPsi.drawIsotherms = !drawFillColor;

                V2DPsiTherm psiElement = new V2DPsiTherm(plot, propsPsi, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Snapable);
                viewMan.InsertV2DObject(this, psiElement);
            }
        }

        public override void Insert3DRep(ViewMan3D viewMan)
        {
        }

        /// <summary>
        /// Forwards the request to its parent detail.
        /// </summary>
        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            PsiDetailElement PsiDetElem = base.Parent as PsiDetailElement;
            if (PsiDetElem == null) return null;
            return PsiDetElem.GetPoly2D(viewMan);
        }

        public abstract override object CloneUndo();

        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            if (args.PageDialog == null) return (null);

            args.PageDialog.Text = ResourceHelper.GetString("undopsimod");
            return AddDialogPages(args);
        }

        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.ObjectVersion = 1;
            base.GetObjectData(info, context);
        }

        #endregion
    }
}
