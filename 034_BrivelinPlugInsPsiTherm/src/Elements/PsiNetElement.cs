using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CaltaRa.Elements;
using Brivelin.PlugIns.PsiTherm.V2D;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// Definition of the element <see cref="AECElement"/> which represents
    /// the PsiTherm calculation model
    /// </summary>
    [Serializable()]
    public class PsiNetElement : AECElement, ICloneable, System.Runtime.Serialization.ISerializable, IPsiThermElement
    {
        #region member functions

        /// <summary>
        /// The properties argument is not stored here. Drawing priority 19 sets where the mesh sits
        /// among other drawn elements.
        /// </summary>
        public PsiNetElement(Document doc, PsiNetProperties properties)
            : base(doc)
        {
            this.DrawingPriority = 19;
        }

        /// <summary> 
        /// create clone of input
        /// </summary>
        public PsiNetElement(PsiNetElement source)
            : base(source)
        {
        }

        /// <summary>
        /// This constructor is required for deserialization, and we shuoldn't really need to do anything here
        /// besides call the base class deserialization constructor.
        /// </summary>
        protected PsiNetElement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Clone, the same thing as the copy constructor, pretty much, but with a new guid.
        /// </summary>
        public override object Clone()
        {
            PsiNetElement cloneObj = new PsiNetElement(this);
            // The clone gets a new guid so it is told apart from its source. CloneUndo keeps the
            // guid.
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
        /// returns if this element is mutable by the given modification.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            // Resizing and rotating are refused. Everything else is allowed.
            if (FlagSet.AnyFlagsSet(modification, Modifications.Resized | Modifications.Rotated))
                return false;

            return true;
        }

        /// <summary>
        /// Part of the IBaseObject interface
        /// you may overwrite it, but the base call is important
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
        }
        /// <summary>
        /// Move this entity by a translation vector
        /// </summary>
        /// <param name="translation">The translation wiht the absolute coordinates</param>
        /// /// <param name="createUndoEntry">Flag to enable or disable the creation of and undo redo entry</param>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            // create undo info on the object itself
            if (createUndoEntry)
            {
                // Only an undo entry is recorded. The mesh itself is not moved here.
                bool bOk = this.Document.DocUndoManager.AddElement(this);
            }
        }

        /// <summary>
        /// Rotate the entity about a rotation axis 
        /// </summary>
        /// <param name="center">The rotation center</param>
        /// <param name="axis">The rotation axis</param>
        /// <param name="angle">The angle of rotation in radians</param>
        /// /// <param name="createUndoEntry">Flag to enable or disable the creation of and undo redo entry</param>
        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            // create undo info on the object itself
            if (createUndoEntry)
            {
                // An undo entry is recorded, and the element is then removed from and re-inserted
                // into the view manager, so the views get rebuilt.
                bool bOk = this.Document.DocUndoManager.AddOneEntry(Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Modified, this, ResourceHelper.GetString("undopsimod"));
            }

            //infos zum ElementCollectionElement neu aufbauen
            this.Document.ViewManRemove(this, true);
            this.Document.ViewManInsert(this, true);
        }

        /// <summary>
        /// Mirror the entity about a plane defined by its normal and a plane point
        /// </summary>
        /// <param name="center">A point on the mirror plane</param>
        /// <param name="axis">The plane normal axis</param>
        /// /// <param name="createUndoEntry">Flag to enable or disable the creation of and undo redo entry</param>
        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
            // create undo info on the object itself
            if (createUndoEntry)
            {
                bool bOk = this.Document.DocUndoManager.AddOneEntry(Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Modified, this, ResourceHelper.GetString("undopsimod"));
            }

            //infos zum ElementCollectionElement neu aufbauen
            Matrix4 mir = new Matrix4();
            // The mirror matrix is built but not applied. Only the view re-insert below acts on
            // the element.
            mir.InitMirrored(center, axis);

            this.Document.ViewManRemove(this, true);
            this.Document.ViewManInsert(this, true);
        }

        /// <summary>
        /// This overload does nothing, and no undo entry is made.
        /// </summary>
        public override void Mirror(Plane plane, bool createUndoEntry)
        {
        }

        /// <summary>
        /// Transforms the entity with a matrix
        /// </summary>
        /// <param name="matrix">The transformation matrix</param>
        /// /// <param name="createUndoEntry">Flag to enable or disable the creation of and undo redo entry</param>
        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
        }

        /// <summary>
        /// This function adds the internal 2D representation of the object to the
        /// given 2D viewmanger.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // create intern v2d representation of this plot element
            try
            {
                // insert only into viewmen of the same view specificity
                if ((viewMan.PrefersViewSpecific && !this.IsViewSpecific)
                        ||
                (!viewMan.PrefersViewSpecific && this.IsViewSpecific)
                )
                    return;

                // The mesh is drawn from its parent detail element. Without a parent nothing is
                // inserted.
                PsiDetailElement PsiDetElem = PsiDetailElement.GetParentFromPlotElement(this);
                if (PsiDetElem == null) return; // element currently without parent

                // get associated FemPlot object
                DraraLio.Fem2DHeat.Plot.PlotElementList femPlot = PsiDetElem.GetFemPlot();
                // Without an FEM plot nothing is drawn.
                if (femPlot != null)
                {
                    // Get undeformed MeFem-Model: FEM-Net 
                    if (!PsiDetElem.PsiProps.DrawMacroElements)
                    {
                        // The FEM elements are drawn only when the parent is not drawing macro
                        // elements. Fill colour and isotherms are switched off, and snap points
                        // are enabled.
                        V2DPsiThermProperties propsPsi = new V2DPsiThermProperties();
                        propsPsi.elementScale = PsiDetElem.PsiProps.GetElementScale();
                        propsPsi.drawFEMElements = true;
                        propsPsi.drawFillColor = false;
                        propsPsi.fillColorTrans = 1.0;
                        propsPsi.drawIsotherms = false;

                        V2DPsiTherm psiElement = new V2DPsiTherm(femPlot, propsPsi, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Snapable);
                        viewMan.InsertV2DObject(this, psiElement);
                    }
                }
            }
            catch (System.Exception ex)
            {
                // Drawing errors are logged and swallowed, so one failing mesh does not stop the
                // view from being built.
                Logging.Log(this, ex.StackTrace, LoggingType.both);
            }
        }

        /// <summary>
        /// Construct the solid gemotry. This has a lso to be done when reading the object from a document
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            base.ConstructSolidGeometry();
        }

        /// <summary>
        /// This function adds the internal 3D representation of the object to the
        /// given 3D viewmanger.
        /// </summary>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
        }

        /// <summary>
        /// Simply forwards the request to its parent object - at the moment - PsiTherm Details
        /// </summary>
        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            // Uses the direct Parent here, while Insert2DRep looks the parent up through
            // GetParentFromPlotElement. With no detail parent the result is null.
            PsiDetailElement PsiDetElem = base.Parent as PsiDetailElement;
            if (PsiDetElem == null) return null;
            return PsiDetElem.GetPoly2D(viewMan);
        }

        /// <summary>
        /// This should be overwritten by derived classes for construction of geometrical data.
        /// This is called _after_ a modification has taken effect and modified geometry information
        /// should be recalcualted. It's not meant to fire a modification event, but it might be
        /// useful to construct volume-geometry (for 3D views, BREP, etc.).
        /// <param> This is an python exposed call </param>
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
        }

        /// <summary>
        /// this is the main generic entry point to get notified about small modifications to this document
        /// providing more detailed information about what has happend.
        /// </summary>
        /// <remarks>this is for internal use only - do not call it from outside to prevent inconsitencys!</remarks>
        protected override void OnDocumentBaseObjectModified(Document sender, BaseObjectEventArgs eventArgs)
        {
            base.OnDocumentBaseObjectModified(sender, eventArgs);
        }

        public override object CloneUndo()
        {
            // Unlike Clone, the undo copy keeps the same guid, so undo can match it to the
            // original.
            return new PsiNetElement(this);
        }

        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            // Returns null when no page dialog is given.
            if (args.PageDialog == null) return (null);

            args.PageDialog.Text = ResourceHelper.GetString("undopsimod");
            IList dlgDataList = AddDialogPages(args);

            // defines that all controls in the dialog obtain changed events and will result in the OnDataChanged event call to the pages
            args.PageDialog.DataEventHandling = Torvolio.CyGUI.Base.PageEventHandlingType.MoveAndModify;

            return (dlgDataList);
        }

        /// <summary>
        /// This is where we actually serialize. Don't forget to call the base class serialization
        /// version, and don't forget to write a version number to the stream.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // Object version 1 is set before the base serializes, so it is written into the
            // stream.
            base.ObjectVersion = 1;
            base.GetObjectData(info, context);
        }

        #endregion
    }
}
