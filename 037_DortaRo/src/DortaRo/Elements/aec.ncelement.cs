/*
 * Keeps an NC element in step with other NC elements that notify it, and serializes the two fields
 * it adds: a list of those elements' Guids and a hide flag. An Insert notification from another NC
 * element records that element's Guid. Later notifications from recorded elements, and state or
 * material changes, make the element leave the view managers, dispose its visualization, rebuild
 * solid geometry and register again. Move, Rotate and Transform also pass a relative matrix on to
 * the Bough node, a virtual property whose getter returns null here. Materials are read from the
 * first AECProperties found in Properties.
 */
namespace DortaRo.Elements
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using FenviVan.MelvaTix;
    using FenviVan.MelvaTix.Elements.Beams;
    using FenviVan.MelvaTix.Elements.Common;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Materials;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyNcStruct;
    using Torvolio.PrilaZo;
    using Torvolio.CyVisu.Public;

    public abstract class NcElement : AECElement, IAECTreeElement, ISerializable, INcElement, ICloneable
    {
        public abstract override System.Object Clone();

        public abstract override System.Object CloneUndo();

        public abstract Transform3D TextureTransform { get; }

        public NcElement(Document doc)
            : base(doc)
        {
        }

        /// <summary>
        /// Guids of NC elements that sent an Insert notification to this element. While it is
        /// non-empty, MaterialUpdated and ObjectChanged notifications trigger a rebuild and
        /// HasEdits returns true. The copy constructor copies the entries into this element's own
        /// list instead of sharing the source list.
        /// </summary>
        Torvolio.CyCore.Collections.GuidCollList diffElementGuids = new Torvolio.CyCore.Collections.GuidCollList();
        public NcElement(NcElement src)
           : base(src)
        {
            this.isHide = src.isHide;
            this.diffElementGuids.AddRange(src.diffElementGuids);
        }

        public NcElement(System.Runtime.Serialization.SerializationInfo info, StreamingContext context)
           : base(info, context)
        {
            // Fields are gated by the stored version. Version 3 data has diffElementGuids but not
            // isHide. Version 2 or lower keeps the empty list and false.
            if (base.ObjectVersion > 2)
            {
                this.diffElementGuids = (Torvolio.CyCore.Collections.GuidCollList)info.GetValue("diffElementGuids", typeof(Torvolio.CyCore.Collections.GuidCollList));
            }
            if (base.ObjectVersion > 3)
            {
                this.isHide = (bool)info.GetValue("isHide", typeof(bool));
            }
        }

        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, StreamingContext context)
        {
            // Set before the base call. Because 4 passes both version checks in the deserializing
            // constructor, both values added below are read back.
            base.ObjectVersion = 4;
            base.GetObjectData(info, context);

            info.AddValue("diffElementGuids", this.diffElementGuids);
            info.AddValue("isHide", this.isHide);
        }

        /// <summary>
        /// Looks up each stored Guid in doc and drops this element's reference to every AECElement
        /// it finds and still references. It then clears the whole list, including Guids that no
        /// longer resolve. Exceptions are swallowed; if one is thrown before the Clear, the list
        /// stays as it was.
        /// </summary>
        public void RemoveDiffElementReferences(Document doc)
        {
            try
            {
                if (this.DiffElementGuids.Count > 0)
                {
                    foreach (Guid eleGuid in this.DiffElementGuids)
                    {
                        AECElement ele = doc.FindBaseObjectByGuid(eleGuid) as AECElement;
                        if (ele != null)
                        {
                            if (this.HasReferenceTo(ele))
                            {
                                this.RemoveReferenceTo(ele, true);
                            }
                        }
                    }
                    // The list is cleared once after the loop, not entry by entry inside it, so
                    // the list is not changed while the foreach walks it.
                    diffElementGuids.Clear();
                }
            }
            catch
            {
            }
        }

        #region IANcTreeElement Members
        public Torvolio.CyCore.Collections.GuidCollList DiffElementGuids
        {
            get
            {
                return this.diffElementGuids;
            }
        }

        /// <summary>
        /// Returns true only when a new reference was added. A repeat call for the same element
        /// adds nothing and returns false.
        /// </summary>
        public bool SetReferenceTo(AECElement ele)
        {
            if (!this.HasReferenceTo(ele))
            {
                this.AddReferenceTo(ele);
                return true;
            }
            return false;
        }
        #endregion

        #region IAECManuelElement
        /// <summary>
        /// Applies flag to the first ComponentBaseProperties in Properties. If there is none,
        /// nothing happens, and any exception is swallowed.
        /// </summary>
        public void SetManuel(ComponentManuelFlags flag)
        {
            try
            {
                ComponentBaseProperties properties = null;
                foreach (BaseProperties property in Properties)
                {
                    properties = property as ComponentBaseProperties;
                    if (properties != null) break;
                }
                if (properties != null)
                    properties.SetManuelFlag(flag);
            }
            catch
            {
            }
        }
        #endregion

        #region IAECTreeElement Members
        public override void InitDelegates(TreeMutationReason reason)
        {
            base.InitDelegates(reason);
        }

        /// <summary>
        /// A posture change yields null as update data; every other reason passes this element
        /// itself.
        /// </summary>
        public override object GetUpdateData(TreeMutationReason reason)
        {
            if (reason == TreeMutationReason.posture)
                return null;

            return this;
        }

        /// <summary>
        /// Ignores sender and data and rebuilds solid geometry. It is virtual, so subclasses can
        /// replace this.
        /// </summary>
        public virtual void RebuildTree(AECElement sender, object data)
        {
            this.ConstructSolidGeometry();
        }
        #endregion

        /// <summary>
        /// After dialog data is applied, refreshes the visualization material list and then picks
        /// the work by reason. Missing arguments and Other rebuild both the geometry and the
        /// visualization object. ResetFireSurface only recopies materials onto the existing scene
        /// nodes. UserDataTable and any reason not listed change nothing visible.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);
            AECProperties prop = this.GetAECProperties;
            if (prop != null)
            {
                // Runs before the switch so that the ResetFireSurface path copies from the
                // refreshed list.
                prop.Materials.UpdateVisuMaterials(visualizationMaterials);
            }


            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                this.ConstructSolidGeometry();
                this.visualizationObject = this.CreateVisualizationObject();
            }
            else
            {
                switch (eventArgs.EventArgs.Reason)
                {
                    case DialogChangeReason.ResetFireSurface:
                        this.UpdateFireSurface();
                        break;

                    case DialogChangeReason.UserDataTable:
                        break;

                    case DialogChangeReason.Other:
                        this.ConstructSolidGeometry();
                        this.visualizationObject = this.CreateVisualizationObject();
                        break;
                }
            }
        }

        /// <summary>
        /// Acts only when the sender is an NcElement. Insert records the sender's Guid once and
        /// rebuilds. Translation or Rotation from a recorded sender removes its Guid and rebuilds.
        /// MaterialUpdated or ObjectChanged rebuilds whenever any Guid is recorded. Failures are
        /// logged with their stack trace.
        /// </summary>
        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            try
            {
                NcElement eventSender = eventArgs.Sender as NcElement;
                if (eventSender != null)
                {
                    switch (eventArgs.Description)
                    {
                        case BaseObjectEventDescription.Insert:
                            {
                                NcElement ncEle = eventSender as NcElement;
                                // A repeated Insert from the same element finds its Guid already
                                // present, so it adds no second entry and causes no rebuild.
                                if (this.diffElementGuids.IndexOf(ncEle.ObjectGuid) < 0)
                                {
                                    this.DiffElementGuids.Add(ncEle.ObjectGuid);
                                    // This sequence is used in every rebuild. The element stays
                                    // out of the view managers while its visualization is disposed
                                    // and its solids are rebuilt, and is inserted again only after
                                    // that.
                                    this.Document.ViewManRemove(this as BaseObject, true);
                                    if (this.visualizationObject != null)
                                    {
                                        this.DisposeVisualizationObject(false);
                                    }
                                    this.ConstructSolidGeometry();
                                    this.Document.ViewManInsert(this as BaseObject, true);
                                }
                            }
                            break;
                        case BaseObjectEventDescription.Translation:
                        case BaseObjectEventDescription.Rotation:
                            if (this.DiffElementGuids.Count > 0)
                            {
                                NcElement ncEle = eventSender as NcElement;
                                // Example: with Guids [A, B], a Translation from B removes index 1
                                // and leaves [A], then rebuilds. A move from an unrecorded element
                                // C leaves the list and the geometry unchanged.
                                int index = this.diffElementGuids.IndexOf(ncEle.ObjectGuid);
                                if (index >= 0)
                                {
                                    this.DiffElementGuids.RemoveAt(index);
                                    this.Document.ViewManRemove(this as BaseObject, true);
                                    if (this.visualizationObject != null)
                                    {
                                        this.DisposeVisualizationObject(false);
                                    }
                                    this.ConstructSolidGeometry();
                                    this.Document.ViewManInsert(this as BaseObject, true);
                                }
                            }
                            break;
                        case BaseObjectEventDescription.MaterialUpdated:
                        // Unlike Translation and Rotation, these reasons rebuild whenever the list
                        // is non-empty, even when the sender's Guid is not in it.
                        case BaseObjectEventDescription.ObjectChanged:
                            if (this.DiffElementGuids.Count > 0)
                            {
                                this.Document.ViewManRemove(this as BaseObject, true);
                                if (this.visualizationObject != null)
                                {
                                    this.DisposeVisualizationObject(false);
                                }
                                this.ConstructSolidGeometry();
                                this.Document.ViewManInsert(this as BaseObject, true);
                            }
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.EssentialException);
            }

            // Sits outside the try, so base handling still runs after a logged failure.
            base.OnBaseObjectNotification(eventArgs);
        }

        /// <summary>
        /// Uses the same rebuild sequence for NC senders. ChangeState rebuilds unconditionally,
        /// while MaterialUpdated still needs at least one recorded Guid. Other senders go straight
        /// to the base.
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            try
            {
                if (eventArgs.Sender is NcElement)
                {
                    switch (eventArgs.Description)
                    {
                        case BaseObjectEventDescription.MaterialUpdated:
                            if (this.DiffElementGuids.Count > 0)
                            {
                                this.Document.ViewManRemove(this as BaseObject, true);
                                if (this.visualizationObject != null)
                                {
                                    this.DisposeVisualizationObject(false);
                                }
                                this.ConstructSolidGeometry();
                                this.Document.ViewManInsert(this as BaseObject, true);
                            }
                            break;
                        case BaseObjectEventDescription.ChangeState:
                            {
                                this.Document.ViewManRemove(this as BaseObject, true);
                                if (this.visualizationObject != null)
                                {
                                    this.DisposeVisualizationObject(false);
                                }
                                this.ConstructSolidGeometry();
                                this.Document.ViewManInsert(this as BaseObject, true);
                                break;
                            }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.EssentialException);
            }
            base.UpdateModified(eventArgs);
        }

        /// <summary>
        /// True when any Guid is recorded or when this element's Bough node has clients.
        /// </summary>
        public bool HasEdits()
        {
            if (this.diffElementGuids.Count > 0)
                return true;

            if (this.Bough.Clients.Count > 0)
                return true;

            return false;
        }

        /// <summary>
        /// Clears the recorded Guid references and the clients of the bough argument, which is not
        /// necessarily this element's own Bough. Example: with no Guids, an own Bough holding two
        /// clients and a null argument, it returns true but clears nothing. If HasEdits is false it
        /// returns false and changes nothing.
        /// </summary>
        public bool RemoveEdits(NcNode bough)
        {
            if (!this.HasEdits())
                return false;

            if (diffElementGuids.Count > 0)
                RemoveDiffElementReferences(this.Document);

            if (bough != null && bough.Clients.Count > 0)
                bough.Clients.Clear();

            return true;
        }

        /// <summary>
        /// Composes Bough.Matrix * relTrans into a Matrix34, applies it to the Bough, then raises
        /// the box-element event with relTrans. When the Bough matrix is null, both steps are
        /// skipped.
        /// </summary>
        public virtual void TransformCoordinates(Matrix4 relTrans)
        {
            if (this.Bough.Matrix != null)
            {
                Matrix34 mat34 = this.Bough.Matrix * relTrans.GetMatrix34();
                this.Bough.TransformCoordinates(true, mat34);

                AECEvents.FireOnCreateBoxElement(this, new AECEventArgs(relTrans));
            }
        }

        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            base.Move(translation, createUndoEntry);
            // After the base move, the same offset is passed on as a translation matrix so the
            // Bough node follows it.
            this.TransformCoordinates(Matrix4.Translation(translation.x, translation.y, translation.z));
        }

        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            base.Rotate(center, axis, angle, createUndoEntry);

            // The rotation about center and axis becomes a relative matrix, so the Bough is
            // updated the same way as in the translation case.
            Matrix4 rel = Matrix4.Rotation(center, axis, angle);
            this.TransformCoordinates(rel);
        }

        /// <summary>
        /// Both Mirror overloads have empty bodies and do not call the base, so mirroring leaves
        /// this element as it is.
        /// </summary>
        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
        }

        public override void Mirror(Plane plane, bool createUndoEntry)
        {
        }

        /// <summary>
        /// Applies the composed matrix to the Bough as TransformCoordinates does, but raises no
        /// box-element event.
        /// </summary>
        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            base.Transform(matrix, createUndoEntry);
            Matrix34 mat34 = this.Bough.Matrix * matrix.GetMatrix34();
            this.Bough.TransformCoordinates(true, mat34);
        }

        /// <summary>
        /// After references are restored, refreshes the visualization materials. It then inserts
        /// the Bough into the root of a fresh NcTree and stores the node that InsertBough returns
        /// back into Bough. Exceptions are logged and not rethrown.
        /// </summary>
        public override void OnReconstructReferences()
        {
            try
            {
                base.OnReconstructReferences();
                AECProperties prop = this.GetAECProperties;
                if (prop != null)
                {
                    prop.Materials.UpdateVisuMaterials(visualizationMaterials);
                }

                if (this.Bough != null)
                {
                    NcTree tree = new NcTree();
                    Bough = tree.Root.InsertBough(Bough);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.EssentialException);
            }
        }

        public override void OnReconstructSolidGeometry()
        {
            DortaRo.Initialize();
            base.OnReconstructSolidGeometry();
            this.ConstructSolidGeometry();
        }

        public virtual void OnInitClonedElement(BaseObject srcObj)
        {
        }

        /// <summary>
        /// Passes ChangeState, the UpdateModified case that rebuilds without checking the recorded
        /// Guids.
        /// </summary>
        public void CallUpdateModifiedObjectChanged()
        {
            this.UpdateModified(new BaseObjectEventArgs(this, BaseObjectEventDescription.ChangeState, null));
        }

        /// <summary>
        /// Rebuilds solids between removal from and reinsertion into the view managers. Unlike the
        /// notification handlers, it does not dispose the current visualization object.
        /// </summary>
        public void CreateNcElementViewObject()
        {
            try
            {
                this.Document.ViewManRemove(this as BaseObject, true);
                this.ConstructSolidGeometry();
                this.Document.ViewManInsert(this as BaseObject, true);
             
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.EssentialException);
            }
        }
        /// <summary>
        /// Copies values into the current first material, resets its visualization index and
        /// regenerates visualizationMaterials from an empty list. A null material returns at once;
        /// failures, such as having no current material, are logged.
        /// </summary>
        public void CopyMaterialFrom(AECMaterial material)
        {
            if (material == null)
            {
                return;
            }

            try
            {
                if (material != null)
                {
                    AECMaterial curr = this.Material as AECMaterial;
                    curr.CopyValuesFrom(material);

                    curr.ResetVisuMaterialIndex();
                    visualizationMaterials.Clear();
                    curr.UpdateVisuMaterials(visualizationMaterials);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.EssentialException);
            }
        }

        #region Properties
        /// <summary>
        /// The base version has no node: the getter returns null and the setter discards the value.
        /// It is virtual so a subclass can supply a node.
        /// </summary>
        public virtual NcNode Bough
        {
            get
            {
                return null;
            }
            set
            {
            }
        }

        public virtual Line3 EdgeCoords
        {
            get
            {
                return null;
            }
            set
            {
            }
        }
        /// <summary>
        /// Scans Properties in order and returns the first AECProperties, or null when there is
        /// none. Material and both material refreshes depend on this result.
        /// </summary>
        public AECProperties GetAECProperties
        {
            get
            {
                foreach (BaseProperties property in this.Properties)
                {
                    AECProperties props = property as AECProperties;
                    if (props != null) return props;
                }
                return null;
            }
        }

        public ComponentBaseProperties GetComponentBaseProperties
        {
            get
            {
                foreach (BaseProperties property in this.Properties)
                {
                    ComponentBaseProperties props = property as ComponentBaseProperties;
                    if (props != null) return props;
                }
                return null;
            }
        }

        bool isHide;
        public bool IsHide
        {
            get
            {
                return this.isHide;
            }
            set
            {
                this.isHide = value;
            }
        }

        /// <summary>
        /// With no visualization object there are no scene nodes to recolor.
        /// </summary>
        private void UpdateFireSurface()
        {
            if (visualizationObject == null)
                return;

            this.CheckAndRefreshMaterial(visualizationObject);
        }

        /// <summary>
        /// Walks the scene tree depth-first. Each node whose SolidMaterialIndex is valid for
        /// visualizationMaterials gets that material and the component texture transform copied in.
        /// Example: with three materials, indexes 0 to 2 are refreshed, while -1 or 3 are skipped
        /// but their children are still visited. An exception is caught in the node where it was
        /// thrown, skipping that node's children, while sibling subtrees continue.
        /// </summary>
        private void CheckAndRefreshMaterial(ISceneNode node)
        {
            try
            {
                if (node == null) return;

                if (node.SolidMaterialIndex >= 0 && node.SolidMaterialIndex < visualizationMaterials.Count)
                {
                    node.Material.CopyFrom(visualizationMaterials[node.SolidMaterialIndex], false);
                    node.TextureTransform.CopyValuesFrom(this.GetComponentBaseProperties.TextureTransform);
                }

                for (int i = 0; i < node.ChildCount; i++)
                {
                    CheckAndRefreshMaterial(node.GetChild(i));
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.EssentialException);
            }
        }
        #endregion

        #region IMaterialElement Members
        /// <summary>
        /// Returns the first entry of the first AECProperties' Materials, or null when no
        /// AECProperties exists.
        /// </summary>
        public IAECMaterial Material
        {
            get
            {
                AECProperties prop = this.GetAECProperties;
                if (prop == null) return null;
                return prop.Materials[0];
            }
        }
        #endregion
    }
}
