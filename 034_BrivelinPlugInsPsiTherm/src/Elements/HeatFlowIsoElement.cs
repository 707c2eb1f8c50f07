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
    /// Display layer of a PsiTherm detail: draws the heat flow lines (iso lines of the heat flow) of the calculated detail. It is a child of the
    /// <see cref="PsiDetailElement"/> and is shown or hidden with its picture settings.
    /// </summary>
    [Serializable()]
    public class HeatFlowIsoElement : AECElement, ICloneable, System.Runtime.Serialization.ISerializable, IPsiThermElement
    {
        #region member functions

        /// <summary>
        /// The properties argument is not stored here. The drawing priority sets where the layer
        /// sits among other drawn elements.
        /// </summary>
        public HeatFlowIsoElement(Document doc, HeatFlowIsoProperties properties)
            : base(doc)
        {
            this.DrawingPriority = 18;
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

        /// <summary>
        /// Clone, the same thing as the copy constructor, but with a new guid.
        /// </summary>
        public override object Clone()
        {
            HeatFlowIsoElement cloneObj = new HeatFlowIsoElement(this);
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

                // get associated heat flow plot
                DraraLio.Fem2DHeat.Plot.PlotHeatFlow flowPlot = PsiDetElem.GetFlowPlot();
                // Without a heat flow plot nothing is drawn.
                if (flowPlot != null)
                {
                    V2DPsiThermProperties propsPsi = new V2DPsiThermProperties();
                    propsPsi.elementScale = PsiDetElem.PsiProps.GetElementScale();
                    propsPsi.drawFEMElements = false;
                    propsPsi.drawFillColor = false;
                    propsPsi.fillColorTrans = 1.0;
                    propsPsi.drawIsotherms = true;

                    V2DPsiTherm psiElement = new V2DPsiTherm(flowPlot, propsPsi, V2DObjectBehaviorFlags.Snapable);
                    viewMan.InsertV2DObject(this, psiElement);
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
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

        public override object CloneUndo()
        {
            return new HeatFlowIsoElement(this);
        }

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
