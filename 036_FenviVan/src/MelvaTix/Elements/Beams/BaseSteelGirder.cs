/*
 * Builds and maintains the solid geometry of a steel girder from a profile series and size held in
 * a BaseSteelGirderProperties object. The axis constructor makes a beam node (Bough) in a new
 * NcTree from a two-point axis and the profile's cross-section polygon. ConstructSolidGeometry
 * later rebuilds the element's solids: it refreshes the cross-section from the current series and
 * size, writes width and height into the node as "WY" and "HZ", and lets the tree create the
 * solids. Joint notifications either register the joint as a reference or make the views re-show
 * the elements that the joint clips.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyMath.Geo2D;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using System.Drawing.Design;
using Torvolio.CyGUI.Base;
using Infragistics.Win;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.SteelWork;

namespace FenviVan.MelvaTix.Elements.Beams
{
    /// <summary>
    /// Basesteelgirderelement 
    /// </summary>
    [Serializable]
    public class BaseSteelGirder : AECNcNodeElement
    {
        /// <summary>
        /// Konstruktor zum Festlegen der AEC-Basisklasse
        /// Initialisierung der Nodeinformationen
        /// </summary>
        /// <param name="doc">Das aktuelle Dokument</param>
        /// <param name="properties">Referenz 
        /// auf die statischen Elementeigenschaften</param>
        public BaseSteelGirder(Document doc, BaseSteelGirderProperties properties)
            : base(doc, properties, true)
        {
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="doc"></param>
        /// <param name="axisLen"></param>
        public BaseSteelGirder(Document doc, Matrix34 globalMatrix,
            double axisLen, BaseSteelGirderProperties properties)
            : base(doc, properties, true)
        {
            // The axis polyline has exactly two points, at 0 and at axisLen along the X axis of
            // globalMatrix; for axisLen 5 these are the points at x = 0 and x = 5 mapped through
            // the matrix.
            Vector3List parampoly = new Vector3List();

            //Basis Massnahmen
            parampoly.Add(globalMatrix.MultPointX(0));
            parampoly.Add(globalMatrix.MultPointX(axisLen));

            NcTree sandwichTree = new NcTree();

            // Only the first polygon of the returned list is used as the beam's cross-section; a
            // series and size pair with no section yields null and stops construction.
            Poly2List crossSec = SectionalGirder.CreateSectionalPoly(
                properties.Series, properties.Size, 6);
            if (crossSec == null)
            {
                throw new BaseArgumentNullException(
                    "Steelseries was not found!");
            }

            // The new beam node is attached to the root of the local tree, so Bough has a parent
            // tree from the start; ConstructSolidGeometry relies on this and otherwise wraps Bough
            // in a new tree.
            this.Bough = sandwichTree.Root.CreateBeamNode(
                true, properties.Name, globalMatrix, axisLen, parampoly,
                crossSec[0], 1);
        }

        // copy constructor
        public BaseSteelGirder(BaseSteelGirder src)
            : base(src) { }

        #region public properties


        /// <summary>
        /// 
        /// </summary>
        public BaseSteelGirderProperties SteelProperties
        {
            // Returns null when the stored object is not a BaseSteelGirderProperties, so the size
            // and texture properties below need it to be one.
            get
            {
                return this.objectProps.GetTypedObject(
                    typeof(BaseSteelGirderProperties)) as BaseSteelGirderProperties;
            }
        }
        
        /// <summary>
        /// 
        /// </summary>
        public override eBeamDrawingType BeamDrawingType
        {
            get { return eBeamDrawingType.eBaseSteelGirder; }
        }
        
        /// <summary>
        /// 
        /// </summary>
        public override double CrossSectionHeight
        {
            get { return this.SteelProperties.Height; }
        }
        
        /// <summary>
        /// 
        /// </summary>
        public override double CrossSectionWidth
        {
            get { return this.SteelProperties.Width; }
        }
        
        /// <summary>
        /// 
        /// </summary>
        public override Transform3D TextureTransform
        {
            get { return this.SteelProperties.TextureTransform; }
        }

        #endregion

        #region serialization

        public BaseSteelGirder(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
        /// <summary>
        /// Speichern in Stream.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        #endregion

        /// <summary>
        /// 
        /// </summary>
        /// <param name="modification"></param>
        /// <returns></returns>
        public override bool IsMutableBy(Modifications modification)
        {
            // Returns true when any of Move, AssignProperties, MoveVertex, Rotate, Scale or
            // Stretch is set in the request, even when other flags are set too; a request holding
            // none of these flags gets false.
            if (FlagSet.AnyFlagsSet(modification, 
                Modifications.Move))
            {
                return true;
            }
            if (FlagSet.AnyFlagsSet(modification, 
                Modifications.AssignProperties))
            {
                return true;
            }
            if (FlagSet.AnyFlagsSet(modification, 
                Modifications.MoveVertex |
                Modifications.Rotate | 
                Modifications.Scale))
            {
                return true;
            }
            if (FlagSet.AnyFlagsSet(modification, 
                Modifications.Stretch))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// BaseObject event handler
        /// </summary>
        /// <param name="eventArgs"></param>
        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            // Records whether the views were disabled here, so the finally block turns them back
            // on only in that case.
            bool enableViewmansAgain = false;
            try
            {
                base.OnBaseObjectNotification(eventArgs);
                // Only notifications sent by a joint are handled; from any other sender the event
                // goes to the base handler alone.
                BaseNcJoint joint = eventArgs.Sender as BaseNcJoint;
                if (joint != null)
                {
                    switch (eventArgs.Description)
                    {
                        case BaseObjectEventDescription.BaseObjectCalculateMesh:
                            break;
                        case BaseObjectEventDescription.BaseObjectRefChanged:
                            break;
                        case BaseObjectEventDescription.BaseObjectPositionChanged:
                            break;
                        case BaseObjectEventDescription.BaseObjectMeshVersionChanged:
                            break;
                        // When the girder is added to a joint, the girder stores a reference to
                        // that joint.
                        case BaseObjectEventDescription.ObjectAddedToJoint:
                            this.AddReferenceTo(joint);
                            break;
                        case BaseObjectEventDescription.BaseObjectParameterChanged:
                        case BaseObjectEventDescription.BaseObjectCreated:
                            // this notification can occure during the joint
                            // creation when the elements were added to the collection.
                            // Refresh the view to update the element settings.
                            enableViewmansAgain = this.Document.DisableAllViewMans(
                                ViewManEnableToggleFlags.AccumulateUpdates);
                            // Each jointed element that the joint clips is taken out of the views
                            // and put back in, so the views show its clipped shape; updates
                            // accumulate while the views are disabled.
                            foreach (AECElement aecElem in joint.GetJointedElements())
                            {
                                if (joint.OnClipElement(aecElem))
                                {
                                    this.Document.ViewManRemove(aecElem, true);
                                    this.Document.ViewManInsert(aecElem, true);
                                }
                            }
                            break;
                    }
                }
            }
            catch { }
            finally
            {
                // Runs even after an exception, because the empty catch drops any exception from
                // the handling above.
                if (enableViewmansAgain)
                {
                    this.Document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Erstellt Die Geometrie des Elements 
        /// jedesmal wenn das Element ins Cache des Views aufgenommen wird
        /// d.h. das Element wird auch im View gesichtbar
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            // The geometry is rebuilt every time the base reconstruction runs, after the base
            // step.
            this.ConstructSolidGeometry();
        }
        /// <summary>
        /// Ändert den Kernquerschnitt
        /// </summary>
        public void ChangeCrossSection()
        {
            try
            {
                // Acts only when the first solid of Bough is a SolidPolyAlongSpline; for any other
                // solid type the girder keeps its current profile.
                SolidPolyAlongSpline poly = this.Bough.Solids[0] as SolidPolyAlongSpline;
                if (poly != null)
                {
                    Poly2List crossSec =
                        SectionalGirder.CreateSectionalPoly(
                        this.SteelProperties.Series, 
                        this.SteelProperties.Size, 6);
                    // The bounding box of the new section polygon becomes the stored Width and
                    // Height, so the size properties always follow the chosen series and size and
                    // are never entered directly.
                    BBox2 bBox = crossSec[0].GetBBox();
                    this.SteelProperties.Width = bBox.Width;
                    this.SteelProperties.Height = bBox.Height;
                    poly.SetCrossPolyKoords(crossSec[0]);
                }
            }
            catch (Exception ex)
            {
                // When no section exists for the series and size, indexing the null list throws
                // here before anything is changed, and the error is logged.
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
        }
        
        /// <summary>
        /// 
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public override bool ApplyDataToObject(CyDialogData data,
            CyDialogChangeEventArgs eventArgs)
        {
            return base.ApplyDataToObject(data, eventArgs);
        }
        
        /// <summary>
        /// 
        /// </summary>
        /// <param name="dataObjects"></param>
        /// <returns></returns>
        public override bool ApplyDataToObject(System.Collections.IList dataObjects,
            CyDialogChangeEventArgs eventArgs)
        {
            return base.ApplyDataToObject(dataObjects, eventArgs);
        }
        
        /// <summary>
        /// 
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            try
            {
                // The old visualization and solids are discarded first, so every exit below leaves
                // either an empty solid list or a freshly built one.
                if (this.visualizationObject != null)
                {
                    this.DisposeVisualizationObject(false);
                }
                this.ClearSolidGeometry();

                AECProperties aecProperties = this.GetAECProperties;
                if (aecProperties == null)
                {
                    return;
                }

                // Stays -1 when the properties hold no material; otherwise the first material's
                // visualization index is used for the whole girder.
                int materialIndex = -1;
                if (aecProperties.Materials.Count > 0)
                {
                    materialIndex = aecProperties.Materials[0].VisuMaterialIndex;
                }

                // wenn external Solids vorhanden sind diese einfach
                // der Element-Solidcollection übergeben
                if (this.mExternResultObjs != null)
                {
                    // External result solids take priority: they are added as they are, and the NC
                    // tree, cross-section and material steps below are skipped.
                    foreach (SolidObj nSolid in
                        (System.Collections.CollectionBase)this.mExternResultObjs)
                    {
                        Solid cySolid = nSolid.mCySolid;
                        this.solids.Add(cySolid);
                    }
                    return;
                }

                this.SteelProperties.Bough.Parameter.FindDouble("LX");// use LX parameter of the root object for beams.

                // If Bough has no NcTree as parent, it is inserted into the root of a new tree,
                // because solids are created from a tree.
                NcTree tree = Bough.GetParentTree() as NcTree;
                if (tree == null)
                {
                    tree = new NcTree();
                    this.Bough = tree.Root.InsertBough(this.Bough);
                }

                // Must run before the WY and HZ parameters are set, because it updates the Width
                // and Height read by CrossSectionWidth and CrossSectionHeight.
                this.ChangeCrossSection();

                // Material des NC-Objects setzen 
                NcBaseObj bObj = (NcBaseObj)this.Bough;
                bObj.MaterialID = materialIndex;
                // OBacht, die Parameter heißen so und wir ab hier benutzt
                // im hinterlegten NC-Object wird damit die zu zeichnende Geometrie 
                // erzuegt und aus MetaBall oder BeamPoly Solids erzeugt.
                bObj.Parameter.Set(new NcPara("WY", this.CrossSectionWidth, null));
                bObj.Parameter.Set(new NcPara("HZ", this.CrossSectionHeight, null));
                // Liste von SolidObj aus der Geometrie erzeugen
                SolidObjCollection col = tree.CreateSolids(null);

                if (col != null)
                {
                    foreach (SolidObj nSolid in col)
                    {
                        // CySolid erzeugen
                        Solid cySolid = nSolid.mCySolid;
                        // Each solid's texture matrix is the inverse of its placement matrix,
                        // which gives textures the solid's local frame.
                        cySolid.TextureMatrixInverted =
                            Matrix34.Invert(nSolid.mMatrix);
                        // Solid der Elementliste anfügen
                        this.solids.Add(cySolid);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
            }
        }

        public override object Clone()
        {
            // A clone receives a new objectGuid and so counts as a separate element, while
            // CloneUndo below keeps the identity the copy constructor gives it.
            return new BaseSteelGirder(this) { objectGuid = Guid.NewGuid() };
        }


        public override object CloneUndo()
        {
            return new BaseSteelGirder(this);
        }


        public override string GetTypeName(TypeNameCase nameCase)
        {
            // SingularCapitalized is looked up under the key "strSteelGirders"; every other case,
            // the default included, uses "strSteelGirder".
            switch (nameCase)
            {
                case TypeNameCase.Singular:
                    // Only the plural case uses the plural key.
                    return ResourceHelper.GetString("strSteelGirder");
                case TypeNameCase.SingularCapitalized:
                    return ResourceHelper.GetString("strSteelGirders");
                case TypeNameCase.PluralCapitalized:
                    return ResourceHelper.GetString("strSteelGirder");
                default:
                    return ResourceHelper.GetString("strSteelGirder");
            }
        }
    }
}
