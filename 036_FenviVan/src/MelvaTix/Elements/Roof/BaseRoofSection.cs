/*
 * Represents one roof section as an element whose Section data lives in a RoofSectionProperties
 * entry of objectProps, with crease elements as its children. The data constructor builds a
 * Section, applies shape defaults, calculates creases and purlins, sets plumb distances and at
 * most one collar beam, then stores the result. FillSectionData and CopyValuesTo push the
 * children's crease data out into a Section or CyRoofSection. ChangeSectionShapeStructure pulls a
 * Section's crease list back in by updating, adding or removing crease children to match. Most
 * members read the data through SectionProperties, so they depend on that entry being present.
 */
using System;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyRoof;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using FenviVan.MelvaTix.IxreTia;

namespace FenviVan.MelvaTix.Elements.Roof
{
    [Serializable]
    public class BaseRoofSection : AECRoofPartialElement
    {
        /// <summary>
        /// Each instance starts with an empty list, and Chimneys returns this same instance rather
        /// than a copy, so edits made through either name change one list.
        /// </summary>
        internal Poly3List ChimneyHoles = new Poly3List();
        /// <summary>
        /// the chimney holes of the section's roof surfaces (see ChimneyHoles)
        /// </summary>
        internal Poly3List Chimneys => this.ChimneyHoles;

        /// <summary>
        /// Stores the given properties as they are, with no crease or purlin calculation, unlike
        /// the constructor that takes roof section data.
        /// </summary>
        public BaseRoofSection(Document doc, RoofSectionProperties props)
             : base(doc)
        {
            objectProps.Add(props);
        }

        public BaseRoofSection(Document doc, Torvolio.CaltaRa.Elements.Roof.RoofSection roofSecData)
            : this(doc, roofSecData, null)
        {
        }

        /// <summary>
        /// Builds fresh section data tied to this element's guid and prepares it step by step
        /// before wrapping it as properties. When no shape properties can be found, the creases are
        /// still calculated, but defaults, plumb distances and collar beams are skipped.
        /// </summary>
        public BaseRoofSection(Document doc, Torvolio.CaltaRa.Elements.Roof.RoofSection roofSecData, RoofShapeProperties roofProps)
            : base(doc)
        {
            Section section = new Section(roofSecData, this.ObjectGuid);
            RoofShapeProperties props = null;

            if (roofProps != null)
            {
                props = roofProps;
            }
            else
            {
                // Falls back to the stored base properties for BaseRoofShape at index 0; the
                // lookup may yield null, which disables both props blocks below.
                props = (RoofShapeProperties)Application.BaseProps.FindBaseProperties(typeof(BaseRoofShape), 0);
            }

            if (props != null)
            {
                // reset of shape dependent default values
                section.EavesCapCrease.CopyValuesFrom(props.DefaultSection.EavesCapCrease);
                section.Edge.CopyValues(props.DefaultSection.Edge);
                section.RidgeStraps.CopyValues(props.DefaultSection.RidgeStraps);
            }

            // create structure creases
            section.CalcCreases();
            section.CalcHallPurlins();

            if (props != null)
            {

                // setting of AEC element heights and positions
                Crease dummy = null;

                // With no calculated creases, the shape's default crease supplies the wood
                // dimensions; otherwise the first crease does. If the cast fails, dummy stays null
                // and the whole block is skipped.
                if (section.RoofCreases.Count < 1)
                {
                    dummy = props.DefaultCrease as FenviVan.MelvaTix.IxreTia.Crease;
                }
                else
                {
                    dummy = section.RoofCreases[0] as FenviVan.MelvaTix.IxreTia.Crease;
                }

                if (dummy != null)
                {
                    // For example, a ridge-beam dimension of 0.20 and a kerf depth of 0.03 give
                    // 0.17, which is written to both section purlins and to every template purlin
                    // of each crease below.
                    double val = dummy.GetWoodDimension(RoofComponentType.RidgeBeam, true) - props.DefaultKerfDepth;
                    section.InferiorPurlin.PlumbDis = val;
                    section.RidgePurlin.PlumbDis = val;

                    // setting for collar beam
                    bool newCollarBeam = false;

                    for (int i = 0; i < section.RoofCreases.Count; i++)
                    {
                        FenviVan.MelvaTix.IxreTia.Crease crease = section.RoofCreases[i] as FenviVan.MelvaTix.IxreTia.Crease;

                        if (crease != null)
                        {
                            // Only the crease equal to LastCrease gets the ridge beam above the
                            // middle; every other crease is set flush.
                            if (crease.Equals(section.LastCrease))
                                crease.RafterRidgeType = eRafterRidgeType.eRidgeBeamAboveMiddle;
                            else
                                crease.RafterRidgeType = eRafterRidgeType.eRidgeBeamFlush;

                            // Tie pieces are cleared on every crease, so creases that receive no
                            // collar beam end up with none, and a new collar beam is always at
                            // index 0.
                            crease.TiePieces.Clear();

                            if (!newCollarBeam && dummy.IsComponentUsed(RoofComponentType.CollarBeam))
                            {
                                // A crease qualifies when purlins are in use and it has at least
                                // one; otherwise its top must clear the beam. For example, Height
                                // 2.5 plus SectionHeight 1.0 gives 3.5, which exceeds 2.2 plus 0.2
                                // = 2.4.
                                if (dummy.IsComponentUsed(RoofComponentType.Purlin) && crease.Purlins.Count > 0)
                                {
                                    newCollarBeam = true;
                                }
                                else
                                {
                                    if (crease.Height + crease.SectionHeight > dummy.CollarBeamHeightBE + dummy.GetWoodDimension(RoofComponentType.CollarBeam, true))
                                        newCollarBeam = true;
                                }

                                if (newCollarBeam)
                                {
                                    crease.TiePieces.Add(new TiePiece(crease, eTiePieceType.eCollarBeam));
                                    crease.TiePieces[0].Create = true;
                                    crease.TiePieces[0].Width = dummy.GetWoodDimension(RoofComponentType.CollarBeam, false);
                                    crease.TiePieces[0].Height = dummy.GetWoodDimension(RoofComponentType.CollarBeam, true);
                                    // The support height sits one beam dimension under
                                    // CollarBeamHeightBE; for example, 2.2 − 0.2 = 2.0.
                                    crease.TiePieces[0].SupportHeight = dummy.CollarBeamHeightBE - crease.TiePieces[0].Height;
                                    crease.TiePieces[0].CutProjection = 0.003;

                                    // Maps each collar-beam option to the alignment of the same
                                    // name. A value not listed leaves the alignment the TiePiece
                                    // already has.
                                    switch (dummy.CollarBeamOpt)
                                    {
                                        case eCollarBeamPos.eMiddle:
                                            crease.TiePieces[0].Alignment = eTiePieceAlignment.eMiddle;
                                            break;
                                        case eCollarBeamPos.eDoubleSided:
                                            crease.TiePieces[0].Alignment = eTiePieceAlignment.eDoubleSided;
                                            break;
                                        case eCollarBeamPos.eLeft:
                                            crease.TiePieces[0].Alignment = eTiePieceAlignment.eLeft;
                                            break;
                                        case eCollarBeamPos.eRight:
                                            crease.TiePieces[0].Alignment = eTiePieceAlignment.eRight;
                                            break;
                                    }

                                    // Without purlins the beam is free. Otherwise it sits below
                                    // purlin 0, unless that purlin's support height differs from
                                    // CollarBeamHeightBE by more than 0.001; for example, 2.205
                                    // against 2.2 differs by 0.005, so the beam turns free.
                                    // PurlinIndex is set to 0 in either case.
                                    if (crease.Purlins.Count < 1)
                                    {
                                        crease.TiePieces[0].Location = eTiePieceLocation.eFree;
                                    }
                                    else
                                    {
                                        crease.TiePieces[0].Location = eTiePieceLocation.eBelow;
                                        if (Util.Abs(crease.Purlins[0].SuppHeight - dummy.CollarBeamHeightBE) > 0.001)
                                        {
                                            crease.TiePieces[0].Location = eTiePieceLocation.eFree;
                                        }
                                        crease.TiePieces[0].PurlinIndex = 0;
                                    }
                                }
                            }
                        }
                        // This runs for every crease, whether or not it got a collar beam, so all
                        // template purlins share the plumb distance val.
                        foreach(TemplatePurlin purlin in crease.Purlins){
                            purlin.PlumbDis = val;
                        }
                        
                    }
                }
            }
            // update data
            RoofSectionProperties sectionProps = new RoofSectionProperties(this.GetType(), section, 0);
            objectProps.Add(sectionProps);
        }


        /// <summary>
        /// Clone and CloneUndo both create their copies through this constructor.
        /// </summary>
        public BaseRoofSection(BaseRoofSection src)
             : base(src)
        {
        }


        /// <summary>
        /// Mirrors GetObjectData, which adds nothing beyond what the base class writes.
        /// </summary>
        public BaseRoofSection(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }


        /// <summary>
        /// After the base class restores references, the section data is pointed back at the parent
        /// shape and this element's guid. A parent that is not a BaseRoofShape leaves ParentObject
        /// null. Exceptions are logged as stack traces and not rethrown.
        /// </summary>
        public override void OnReconstructReferences()
        {
            try
            {
                base.OnReconstructReferences();
                BaseRoofShape roofShape = this.Parent as BaseRoofShape;

                Section sd = SectionProperties.Data;

                sd.ParentObject = roofShape;
                sd.BaseObjectReference = this.ObjectGuid;
            }
            catch (Exception ee)
            {
                Logging.Log(this, ee.StackTrace, LoggingType.eTrace);
            }
        }

        #region ICloneable-Members


        /// <summary>
        /// Clone replaces the object guid with a fresh one after copying, whereas CloneUndo returns
        /// the copy without touching the guid.
        /// </summary>
        public override Object Clone()
        {
            BaseRoofSection e = new BaseRoofSection(this);
            e.objectGuid = Guid.NewGuid();

            return e;
        }

        public override Object CloneUndo()
        {
            BaseRoofSection e = new BaseRoofSection(this);
            return e;
        }
        #endregion

        #region IBaseObject-Members


        /// <summary>
        /// The child must be a BaseObject, or the cast on the next line throws. Its Document is set
        /// before the base class adds it.
        /// </summary>
        public override int AddChildElement(IAECElement childElement, bool undoRedo)
        {
            ((BaseObject)childElement).Document = this.Document;

            int index = base.AddChildElement(childElement, undoRedo);

            // A dormer shape added here gets this section's data as its ParentSection. Other child
            // types are only added.
            if (childElement is BaseDormerShape)
            {
                BaseDormerShape dormerShape = childElement as BaseDormerShape;

                if (dormerShape != null)
                {
                    dormerShape.ParentSection = SectionProperties.Data;
                }
            }

            return index;
        }

        /// <summary>
        /// Draws the section's reference edge in blue: a snapable, modifiable point at p1 and a
        /// selectable line from p1 to p2. Any exception is logged under the method name.
        /// </summary>
        public void Insert2DRepCreateSectionLine(ViewMan2D viewMan)
        {
            // Bezugskante in 2D Plan darstellen
            try
            {
                Line3 edge = this.SectionProperties.Data.ReferenceEdge;

                // Edges shorter than 0.00001 are treated as absent and draw nothing.
                if (edge.Length < 0.00001)
                {
                    return;
                }

                MarkerProperties mp = new MarkerProperties();
                mp.MarkerColor = System.Drawing.Color.Blue;

                viewMan.InsertPoint(this, edge.p1, mp, V2DObjectBehaviorFlags.Snapable | V2DObjectBehaviorFlags.Modifiable);
                viewMan.InsertLineSegment(this, edge.p1, edge.p2, new LineProperties(0.5f, Color.Blue), V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.ObjectTransformable);
            }
            catch
            {
                Logging.Log(null, "BaseRoofSection.Insert2DRepCreateSectionLine", LoggingType.eTrace);
            }
        }

        /// <summary>
        /// An event first asks whether the roof editor plug-in exists, and a non-null returnedData
        /// counts as yes. Only top and section views then get the reference edge, each followed by
        /// an eInsertedRep2D notification that carries the view manager. Every other view gets
        /// nothing.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            try
            {
                if (viewMan != null)
                {
                    AECEventArgs args = new AECEventArgs(this, eAECEventArgsDescription.eCheckRoofeditorPlugInExist);
                    AECEvents.FireOnInsertBaseObject(this, args);

                    if (args.returnedData != null)
                    {
                        // show only in RoofEditor
                        if ((viewMan as ViewManTopView) != null)
                        {
                            Insert2DRepCreateSectionLine(viewMan);
                            AECEvents.FireOnInsertBaseObject(this, new AECEventArgs(viewMan, eAECEventArgsDescription.eInsertedRep2D));
                        }
                        if ((viewMan as ViewManSection) != null)
                        {
                            Insert2DRepCreateSectionLine(viewMan);
                            AECEvents.FireOnInsertBaseObject(this, new AECEventArgs(viewMan, eAECEventArgsDescription.eInsertedRep2D));
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.eTrace);
            }
        }

        /// <summary>
        /// Sections add no 3D representation of their own; ConstructSolidGeometry delegates
        /// geometry to the crease children.
        /// </summary>
        public override void Insert3DRep(ViewMan3D viewMan)
        {

        }

        #endregion

        /// <summary>
        /// Passes false to FindChildren, as every other crease lookup in this class does, so all of
        /// them see the same crease list and ordering.
        /// </summary>
        public BaseObjectCollList GetCreaseElements()
        {
            return FindChildren(typeof(BaseRoofCrease), false);
        }

        /// <summary>
        /// Any exception, such as an index out of range or a child that fails the cast, yields null
        /// instead.
        /// </summary>
        public BaseRoofCrease GetCreaseElement(int index)
        {
            try
            {
                return (BaseRoofCrease)GetCreaseElements()[index];
            }
            catch
            {
                return null;
            }
        }

        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            base.OnBaseObjectNotification(eventArgs);
        }

        /// <summary>
        /// No modification is ever accepted for a section.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            return false;
        }

        /// <summary>
        /// If the base result is not a BaseRoofSection, the as-cast makes this return null.
        /// </summary>
        public override AECElement CloneWithChildren(TypeList types, bool recursive, System.Type recursiveStop, bool guidsBeOver)
        {
            return base.CloneWithChildren(types, recursive, recursiveStop, guidsBeOver) as BaseRoofSection;
        }

        /// <summary>
        /// Copies the section values into desSec, then lines up its crease list with the crease
        /// children by position: existing entries are overwritten, missing ones are appended
        /// through NewCrease, and surplus ones are removed. For example, 3 children and 5 entries
        /// overwrite 0 to 2 and remove 2 from index 3. With no crease children, desSec keeps the
        /// creases it got from CopyValuesTo.
        /// </summary>
        public void FillSectionData(Section desSec)
        {
            Section properties = SectionProperties.Data;

            properties.CopyValuesTo(desSec);

            desSec.BaseObjectReference = this.ObjectGuid;
            // desSec is detached from any parent object; only BaseObjectReference ties it back to
            // this element.
            desSec.ParentObject = null;

            BaseObjectCollList collist = this.FindChildren(typeof(BaseRoofCrease), false);

            if (collist.Count > 0)
            {
                int i = 0;

                foreach (IBaseObject obj in collist)
                {
                    BaseRoofCrease crease = (BaseRoofCrease)obj;

                    if (i >= desSec.RoofCreases.Count)
                    {
                        FenviVan.MelvaTix.IxreTia.Crease newCrease = (FenviVan.MelvaTix.IxreTia.Crease)desSec.NewCrease();
                        newCrease.CopyValuesFrom(crease.CreaseProperties.Data);
                        newCrease.BaseObjectReference = crease.ObjectGuid;
                        desSec.RoofCreases.Add(newCrease);
                    }
                    else
                    {
                        FenviVan.MelvaTix.IxreTia.Crease creaseData = (FenviVan.MelvaTix.IxreTia.Crease)desSec.RoofCreases[i];
                        creaseData.CopyValuesFrom(crease.CreaseProperties.Data);
                        creaseData.BaseObjectReference = crease.ObjectGuid;
                    }

                    i++;
                }

                if (desSec.RoofCreases.Count > collist.Count)
                {
                    int s = collist.Count;
                    int l = desSec.RoofCreases.Count - collist.Count;
                    desSec.RoofCreases.RemoveRange(s, l);
                }
            }


            // update geometric relation
            desSec.SetParents();
        }

        /// <summary>
        /// Replaces the caller's variable with a new Section built from this section's reference
        /// edge, then fills it; any object passed in is discarded.
        /// </summary>
        public void CreateAndFillSectionData(ref Section desSec)
        {
            Line3 referenceEdge = this.SectionProperties.Data.ReferenceEdge;

            desSec = new Section(referenceEdge, false);
            FillSectionData(desSec);
        }

        /// <summary>
        /// The crease element and its optional double-roof child are built from the same crProps
        /// instance, so both share one set of crease properties.
        /// </summary>
        public void AddNewCrease(FenviVan.MelvaTix.IxreTia.Crease crData)
        {
            RoofCreaseProperties crProps = new RoofCreaseProperties(typeof(BaseRoofCrease), crData, 0);
            BaseRoofCrease creaseElement = new BaseRoofCrease(this.Document, crProps);

            this.AddChildElement(creaseElement, false);

            if (crData.WithDoubleRoof)
            {
                BaseRoofDoubleCrease creaseElementDouble = new BaseRoofDoubleCrease(this.Document, crProps);
                creaseElement.AddChildElement(creaseElementDouble, false);
            }
        }

        /// <summary>
        /// The first min(data, children) crease children are updated in place, then any surplus is
        /// handled. For example, 4 data creases and 2 children update 2 and add 2, while 2 data
        /// creases and 5 children update 2 and remove 3. Returns false after logging any exception,
        /// and changes made before the failure remain.
        /// </summary>
        public bool ChangeSectionShapeStructure(Section sectionData)
        {
            try
            {
                BaseObjectCollList creaseObjList = this.FindChildren(typeof(BaseRoofCrease), false);

                for (int i = Util.Min(sectionData.RoofCreases.Count, creaseObjList.Count), j = 0; j < i; j++)
                {
                    BaseRoofCrease creaseElement = (BaseRoofCrease)creaseObjList[j];
                    creaseElement.ChangeCreaseStructure(sectionData.RoofCreases[j] as FenviVan.MelvaTix.IxreTia.Crease);
                }

                if (sectionData.RoofCreases.Count > creaseObjList.Count)
                {
                    for (int i = creaseObjList.Count; i < sectionData.RoofCreases.Count; i++)
                    {
                        FenviVan.MelvaTix.IxreTia.Crease crData = sectionData.RoofCreases[i] as FenviVan.MelvaTix.IxreTia.Crease;

                        AddNewCrease(crData);
                    }
                }
                else if (sectionData.RoofCreases.Count < creaseObjList.Count)
                {
                    for (int i = sectionData.RoofCreases.Count; i < creaseObjList.Count; i++)
                    {
                        BaseRoofCrease crease = (BaseRoofCrease)creaseObjList[i];
                        this.RemoveChildElement(crease, false);
                    }
                }

                // Both Init calls run before the purlin, strap, edge and eaves values are copied
                // into secProps, and Type is set before secProps is initialised.
                sectionData.Init();

                Section secProps = this.SectionProperties.Data;
                // the section keeps the type chosen for it (gable, roof...), which its page shows again
                secProps.Type = sectionData.Type;

                secProps.Init();
                secProps.JampPurlProps.CopyValuesFrom(sectionData.JampPurlProps);
                secProps.JampSillProps.CopyValuesFrom(sectionData.JampSillProps);

                secProps.RidgePurlin.CopyValuesFrom(sectionData.RidgePurlin);
                secProps.RidgeStraps.CopyValues(sectionData.RidgeStraps);
                secProps.Edge.CopyValues(sectionData.Edge);
                secProps.EavesCapCrease.CopyValuesFrom(sectionData.EavesCapCrease);
                return true;
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.eTrace);
                return false;
            }
        }


        /// <summary>
        /// Turns each crease child into a CyRoofCrease, added to des in child order. Along the way
        /// it also writes guids and links into this element's own section and crease data, so the
        /// source is changed as well.
        /// </summary>
        public void CopyValuesTo(CyRoofSection des)
        {
            Section sectionData = this.SectionProperties.Data;
            sectionData.BaseObjectReference = this.ObjectGuid;

            CyRoofCreaseBase newCrease = null;

            BaseObjectCollList creases = FindChildren(typeof(BaseRoofCrease), false);

            foreach (IBaseObject creaseObj in creases)
            {
                BaseRoofCrease crease = (BaseRoofCrease)creaseObj;
                Crease creaseData = crease.CreaseProperties.Data;
                creaseData.BaseObjectReference = crease.ObjectGuid;

                newCrease = creaseData.CreateCyRoofCrease(des);
                // The data and the new crease are linked both ways, and ParentSection points at
                // this element's section data.
                creaseData.CreaseReference = newCrease;
                creaseData.ParentSection = sectionData;
                newCrease.CreaseDataReference = creaseData;

                // if fixed width, be sure that manuel option is set
                if (creaseData.FixWidth > 0.001)
                {
                    newCrease.IsManuel = true;
                }

                // After the element's reference is updated, each child surface's RoofSurface is
                // redirected to the new crease; surfaces without a RoofSurface are skipped.
                crease.UpdateReference(newCrease);

                BaseObjectCollList surfaceElements = crease.FindChildren(typeof(BaseRoofSurface), false);

                if (surfaceElements.Count > 0)
                {
                    foreach (IBaseObject surfaceObj in surfaceElements)
                    {
                        BaseRoofSurface surface = (BaseRoofSurface)surfaceObj;

                        if (surface.RoofSurface != null)
                        {
                            surface.RoofSurface.Crease = newCrease;
                        }
                    }
                }

                des.AddCrease(newCrease);
            }
        }


        /// <summary>
        /// Returns null whenever the parent is missing or is not a BaseRoofShape.
        /// </summary>
        public BaseRoofShape ParentRoofShape
        {
            get
            {
                try
                {
                    return Parent as BaseRoofShape;
                }
                catch
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Clears existing geometry, then builds each crease and its double roof in turn, advancing
        /// the parent shape's progress dialog by one per crease. An exception stops the remaining
        /// creases and is logged.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            try
            {
                ClearSolidGeometry();

                BaseObjectCollList crCollist = this.FindChildren(typeof(BaseRoofCrease), false);

                foreach (IBaseObject bo in crCollist)
                {
                    BaseRoofCrease crease = (BaseRoofCrease)bo;
                    crease.ConstructSolidGeometry();

                    BaseRoofDoubleCrease doubleRoof = crease.DoubleRoofCrease;

                    if (doubleRoof != null)
                    {
                        doubleRoof.ConstructSolidGeometry();
                    }

                    BaseRoofShape roofShape = this.ParentRoofShape;

                    if (roofShape != null && roofShape.ProgressDialog != null)
                    {
                        roofShape.ProgressDialog.OverallValue++;
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.eTrace);
            }
        }

        /// <summary>
        /// Gives outside code access to the protected AddReferenceTo, which it calls unchanged.
        /// </summary>
        public void PublicAddReferenceTo(AECElement ele)
        {
            AddReferenceTo(ele);
        }


        /// <summary>
        /// Returns null when objectProps holds no RoofSectionProperties; callers that go on to read
        /// .Data then throw.
        /// </summary>
        public RoofSectionProperties SectionProperties
        {
            get
            {
                return objectProps.GetTypedObject(typeof(RoofSectionProperties)) as RoofSectionProperties;
            }
        }


        /// <summary>
        /// Resolves the opposite section's data to its element through BaseObjectReference. An
        /// enclosing dormer shape is searched first; otherwise the roof shape is searched. A
        /// missing match under a dormer returns null quietly, while under a roof shape it throws,
        /// is logged and also returns null.
        /// </summary>
        public BaseRoofSection OpposideSection
        {
            get
            {
                try
                {
                    Section section = SectionProperties.Data.OppositeSection as Section;

                    if (section != null)
                    {
                        BaseRoofSection rs = null;

                        BaseDormerShape ds = FindParent(typeof(BaseDormerShape)) as BaseDormerShape;

                        if (ds != null)
                        {
                            rs = ds.FindRoofSection(section.BaseObjectReference);
                        }
                        else
                        {
                            BaseRoofShape bs = FindParent(typeof(BaseRoofShape)) as BaseRoofShape;

                            if (bs != null)
                            {
                                rs = bs.FindRoofSection(section.BaseObjectReference);
                            }

                            if (rs == null)
                            {
                                throw new Exception("Wrong BaseObjectReferenz in ixreTia.Section");
                            }
                        }

                        return rs;
                    }

                    return null;
                }
                catch (Exception e)
                {
                    Logging.Log(this, e.StackTrace, LoggingType.eTrace);
                    return null;
                }
            }
        }


        /// <summary>
        /// Always true for sections.
        /// </summary>
        public override bool HideInGroup
        {
            get
            {
                return true;
            }
        }
    }
}
