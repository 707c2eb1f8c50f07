/*
 * Holds the editable settings of a railing built along a path: pole, filling and handrail options,
 * a template RailingSegment, up to seven materials with texture transforms, two model file names
 * and an offset input polyline. Constructors set defaults and then call Initialize, which creates
 * the template segment. The serialization constructor reads each key on its own and rebuilds the
 * input polyline from Path when none was stored. The same fields are moved by CopyTo for clones
 * and dialog copies, by GetObjectData, and by ReadDefaults/WriteDefaults against a configuration
 * category and the user-material store. A BaseRailing built on demand from these settings drives
 * the dialog's 3D preview.
 */
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.Preview;
using Torvolio.CaltaRa.Materials;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.PrilaZo.Attributes;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using System;
using System.Windows;
using System.Collections.Generic;

namespace Torvolio.CaltaRa.Elements.Railing
{
    [Serializable]
    public class BaseRailingProperties : PathConstructionProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
    {


        #region Konstruktoren

        /// <summary>
        /// Standardkonstruktor für ein BaseHandrailProperties-Objekt mit Defaultwerten
        /// </summary>
        public BaseRailingProperties(Type type, int subType, bool createDefaultMaterials)
            : base(type, subType)
        {
            lineProps_ = new LineProperties(LineProperties.Default);
            // The SegmentLength setter uses a null-conditional call on DefaultSegment, so it still
            // works when no template segment exists yet; CreateDefaultSegment only runs later,
            // inside Initialize.
            SegmentLength = 1.75;
            if (createDefaultMaterials)
            {
                CreateDefaultMaterials();
            }
            // One texture transform is added for each material present at this point, so that with
            // default materials every SegmentMaterials slot has its own transform in
            // TextureTransformList.
            for (int i = 0; i < materials.Count; i++)
            {
                texTransformList_.Add(new Transform3D());
            }
            // ReadDefaults uses the same flag combination as its fallback for the poleOptions key.
            poleOptions_ = PoleSettings.WithPoles | PoleSettings.AtBeginning | PoleSettings.AtEnd;
            withFill_ = true;
            height = 1.1;
            depth = 0.1;
            // Initialize must come after height and depth are set, because CreateDefaultSegment
            // sizes the template segment from depth and Height.
            Initialize();
        }

        /// <summary>
        /// Uses sub type 0; only sub type 1 gets special handling in Initialize and
        /// CreateDefaultSegment.
        /// </summary>
        public BaseRailingProperties(Type type, bool createDefaultMaterials): this(type, 0, createDefaultMaterials)
        {

        }

        /// <summary>
        /// Copykonstruktor für ein BaseHandrailProperties-Objekt mit Defaultwerten
        /// </summary>
        public BaseRailingProperties(BaseRailingProperties source)
            : base(source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source", "Trying to initialize a 'BaseHandrailProperties' object using a null reference.");
            }

            // CopyTo sets the railing-specific fields. It clones the template segment and makes
            // new copies of the texture transforms, so the source and the new object do not share
            // them.
            source.CopyTo(this);
        }


        /// <summary>
        /// Reads the keys written by GetObjectData, then makes sure InputPoly has points and lies
        /// at the height of the path's first start point.
        /// </summary>
        protected BaseRailingProperties(SerializationInfo info, StreamingContext c) : base(info, c)
        {
            // A missing or mistyped key leaves only that entry at its initialiser value; the
            // other entries are still read.
            try
            {
                lineProps_ = (LineProperties)info.GetValue("lineProps", typeof(LineProperties));
            }
            catch
            {

            }
            TryRead(() => depth = info.GetDouble("depth"));
            TryRead(() => withFill_ = info.GetBoolean("withFillings"));
            TryRead(() => poleOptions_ = (PoleSettings)info.GetInt32("poleOptions"));
            TryRead(() => withHandrail_ = info.GetBoolean("withHandrail"));
            TryRead(() => defaultSegment_ = (RailingSegment)info.GetValue("defaultSegment", typeof(RailingSegment)));
            TryRead(() => texTransformList_ = (Transform3DList)info.GetValue("texTransformList", typeof(Transform3DList)));
            TryRead(() => useSegmentObject3D_ = info.GetBoolean("useSegmentObject3D"));
            TryRead(() => distance_ = info.GetDouble("distance"));
            TryRead(() => distanceToLevel_ = info.GetDouble("distanceToLevel"));
            TryRead(() => poleBaseIsOuter_ = info.GetBoolean("poleBaseIsOuter"));
            TryRead(() => inputPoly_ = (Poly3)info.GetValue("inputPoly", typeof(Poly3)));
            TryRead(() => finalFile = info.GetString("finalFile"));
            TryRead(() => objFile = info.GetString("objFile"));
            // When no polyline was stored, one is built from the path lines and moved sideways by
            // half of Depth. Depth is computed from the template segment, so defaultSegment_ must
            // have been read by this point.
            if (inputPoly_ == null || inputPoly_.PointCount == 0)
            {
                inputPoly_ = new Poly3();
                // A single line is offset as a line, and its two end points become the polyline.
                // For example, with a Depth of 0.1 both points are moved 0.05 to the side.
                if (Path.Count == 1)
                {
                    Path[0] = Path[0].CreateParallel3D(0);
                    Line3 l = new Line3(Path[0]);
                    l = l.CreateParallel3D(Depth / 2);
                    inputPoly_.Points.Clear();
                    inputPoly_.Points.Add(l.p1);
                    inputPoly_.Points.Add(l.p2);
                }
                else
                {
                    // Several lines are chained into one polyline made of the start of the first
                    // line followed by the end of every line. For example, lines A-B, B-C and C-D
                    // give the points A, B, C, D, and the whole polyline is then moved with
                    // MoveEdgesParallel.
                    for (int i = 0; i < Path.Count; i++)
                    {
                        Line3 l = Path[i];
                        if (i == 0)
                        {
                            inputPoly_.Points.Add(new Vector3(l.p1));
                        }
                        inputPoly_.Points.Add(new Vector3(l.p2));
                    }
                    inputPoly_.MoveEdgesParallel(Depth / 2);
                }
            }
            // If the first point's z differs from the z of the path's first start point, every
            // point is set to that z, which flattens the polyline. The comparison is exact, so
            // even a tiny difference causes this.
            if (inputPoly_.Points.Count > 0 && Path.Count > 0 && !inputPoly_.Points[0].z.Equals(Path[0].p1.z))
            {
                foreach (Vector3 v in inputPoly_.Points)
                {
                    v.z = Path[0].p1.z;
                }
            }
        }
        #endregion

        #region Allgemein
        /// <summary>
        /// Kopiert die Werte dieses Objektes in das übergebene CyDialogData-Objekt
        /// </summary>
        /// <param name="destination">Das Ziel-CyDialogData-Objekt.</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            // Nichts kopieren, wenn dasselbe Objekt übergeben wird
            if (destination == this)
            {
                return;
            }
            // Any other CyDialogData type is rejected before base.CopyValuesTo runs, so a rejected
            // call leaves the destination unchanged.
            if (!(destination is BaseRailingProperties))
            {
                throw new BaseArgumentException("Parameter has not type 'BaseHandrailProperties'.", "destination");
            }

            base.CopyValuesTo(destination);
            BaseRailingProperties target = destination as BaseRailingProperties;

            if (target != null)
            {
                CopyTo(target);
            }
        }
        #endregion

        #region ICyDialogPageProvider Members

        /// <summary>
        /// Fügt alle zur Bearbeitung des BaseHandrailProperties-Objektes notwendigen Dialogseiten der
        /// übergebenen CyDialogPageArgs-Objekt hinzu
        /// </summary>
        /// <param name="args">Die Dialog-Einstellungen</param>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            // No page is added here directly. Handlers of the adding and added events get the same
            // args and add their pages, and the method returns true in every case.
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
            FireAddingDialogPages(eventArgs);
            FireAddedDialogPages(eventArgs);
            return true;
        }
        #endregion

        #region ICyDialogDefaultsProvider Members

        /// <summary>
        /// Liest die zur Zeit gespeicherten Defaultwerte in das BaseHandrailProperties-Objekt.
        /// </summary>
        /// <param name="eventArgs">Die Argumente mit der Konfigurationskategorie.</param>
        /// <returns>Wahr bei Erfolg, falsch bei einem Fehler.</returns>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // With a null configuration category nothing is read and false is returned; the method
            // then only makes sure the materials list is not empty.
            bool retValue = true;
            CyConfigCategory cwc = eventArgs.ConfigCategory;
            if (cwc != null)
            {
                // The base class, the line properties and the template segment read their own keys
                // from the same event args before this class reads its keys.
                base.ReadDefaults(eventArgs);
                lineProps_.ReadDefaults(eventArgs);
                defaultSegment_.ReadDefaults(eventArgs);
                // These keys match the ones written by WriteDefaults; the fallback values apply
                // only to keys that were never written.
                useSegmentObject3D_ = cwc.GetValue<bool>("useSegmentObject3D", false);
                objFile = cwc.GetValue<string>("objFile", DefaultObjFile);
                finalFile = cwc.GetValue<string>("finalFile", DefaultFinalFile);

                texTransformPole_.Matrix = cwc.GetValue<Matrix4>("texTransformPole", Matrix4.identityMatrix);
                texTransformCrossbar_.Matrix = cwc.GetValue<Matrix4>("texTransformCrossbar", Matrix4.identityMatrix);

                texTransformCrossbar_.Matrix = cwc.GetValue<Matrix4>("texTransformCrossbar", Matrix4.identityMatrix);
                withFill_ = cwc.GetValue<bool>("withFillings", true);
                withHandrail_ = cwc.GetValue<bool>("withHandrail", true);
                poleOptions_ = cwc.GetValue("poleOptions", PoleSettings.WithPoles | PoleSettings.AtBeginning | PoleSettings.AtEnd);
                // Distance values are read back as double, with 0 as the fallback.
                distance_ = cwc.GetValue<double>("distance", 0.0);
                distanceToLevel_ = cwc.GetValue<double>("distanceToLevel", 0.0);
                // Seven materials are appended in SegmentMaterials order. Each one is the user
                // material stored for this type under key 0 and that slot, or else a new material
                // created from the database's default name. The list is not cleared first, so
                // these entries follow any that are already in it.
                AECMaterial m = AECManager.UserMaterials[UniqueTypeDescription, 0, (int)SegmentMaterials.Pole];
                if (m == null)
                {
                    m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingPole"), false, true);
                }
                materials.Add(m);
                m = AECManager.UserMaterials[UniqueTypeDescription, 0, (int)SegmentMaterials.FillingHori];
                if (m == null)
                {
                    m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingHoriFilling"), false, true);
                }
                materials.Add(m);
                m = AECManager.UserMaterials[UniqueTypeDescription, 0, (int)SegmentMaterials.FillingVert];
                if (m == null)
                {
                    m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingVertFilling"), false, true);
                }
                materials.Add(m);
                m = AECManager.UserMaterials[UniqueTypeDescription, 0, (int)SegmentMaterials.Frame];
                if (m == null)
                {
                    m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingFillingFrame"), false, true);
                }
                materials.Add(m);
                m = AECManager.UserMaterials[UniqueTypeDescription, 0, (int)SegmentMaterials.Handrail];
                if (m == null)
                {
                    m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingHandrail"), false, true);
                }
                materials.Add(m);
                m = AECManager.UserMaterials[UniqueTypeDescription, 0, (int)SegmentMaterials.SolidFilling];
                if (m == null)
                {
                    m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingSolid"), false, true);
                }
                materials.Add(m);
                m = AECManager.UserMaterials[UniqueTypeDescription, 0, (int)SegmentMaterials.Fastener];
                if (m == null)
                {
                    m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingFastener"), false, true);
                }
                materials.Add(m);
            }
            else
            {
                retValue = false;
            }
            // Reached with an empty list only when the category was null and no materials existed,
            // because the branch above always adds seven entries.
            if (materials.Count == 0)
            {
                CreateDefaultMaterials();
            }
            return retValue;
        }

        /// <summary>
        /// Schreibt die Einstellungen des BaseHandrailProperties-Objektes als Defaultwerte.
        /// </summary>
        /// <param name="eventArgs">Die Argumente mit der Konfigurationskategorie.</param>
        /// <returns>Wahr bei Erfolg, falsch bei einem Fehler.</returns>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // With a null category nothing is written and false is returned.
            CyConfigCategory cwc = eventArgs.ConfigCategory;
            if (cwc == null)
            {
                return false;
            }
            base.WriteDefaults(eventArgs);
           
            // The keys mirror the ones ReadDefaults reads.
            cwc.SetValue("withFillings", withFill_);
            cwc.SetValue("withHandrail", withHandrail_);
            cwc.SetValue("poleOptions", poleOptions_);
            cwc.SetValue("useSegmentObject3D", useSegmentObject3D_);
            cwc.SetValue("objFile", objFile);
            cwc.SetValue("finalFile", finalFile);
            cwc.SetValue("distance", distance_);
            cwc.SetValue("distanceToLevel", distanceToLevel_);
            defaultSegment_.WriteDefaults(eventArgs);
            lineProps_.WriteDefaults(eventArgs);

            // Each material is stored under its list position i, and ReadDefaults reads slots
            // through the SegmentMaterials value, so the list order decides which slot a material
            // comes back in. An entry that is not an AECMaterial is stored as null.
            for (int i = 0; i < materials.Count; i++)
            {
                AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, 0, i, materials[i] as AECMaterial));
            }
            // The material store is written before the configuration is persisted; the return
            // value reflects only PersistChanges.
            AECManager.UserMaterials.Write();
            return cwc.Configuration.PersistChanges();
        }


        #endregion

        #region ICyDialogPreviewProvider Members

        /// <summary>
        /// The control that CreatePreviewObject and UpdatePreviewObject draw into; both methods do
        /// nothing while it is null.
        /// </summary>
        public TorvolioPreview Preview3D
        {
            get
            {
                return previewControl;
            }
            set
            {
                previewControl = value;
            }
        }

        /// <summary>
        /// The BaseRailing built for the preview. It stays null until a preview method has run with
        /// a control set.
        /// </summary>
        public object PreviewObject
        {
            get
            {
                return handrail;
            }
        }

        /// <summary>
        /// Erzeugt ein Vorschauobjekt
        /// </summary>
        public void CreatePreviewObject()
        {
            if (previewControl != null)
            {
                if (handrail == null)
                {
                    // The railing is created in the parent's document when the parent is a
                    // BaseObject that has one, otherwise in the active document. Once created, it
                    // is kept and reused.
                    Document targetDocument = Application.ActiveDocument;
                    BaseObject target = this.Parent as BaseObject;
                    if (target != null && target.Document != null)
                    {
                        targetDocument = target.Document;
                    }

                    handrail = new BaseRailing(targetDocument, this);
                }
                // The scene is emptied first so that it shows only this railing.
                previewControl.Scene.ClearScene();
                previewControl.Scene.AddObject(handrail.CreateVisualizationObject());
                previewControl.ShowAll();
            }
        }

        /// <summary>
        /// Updatet das Vorschauobjekt
        /// </summary>
        /// <param name="eventArgs">Die CyDialogChangeEventArgs-Daten</param>
        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            if (previewControl != null)
            {
                // A newly built railing already reflects these settings. An existing one gets them
                // through ApplyDataToObject together with the change args.
                if (handrail == null)
                {
                    Document targetDocument = Application.ActiveDocument;
                    BaseObject target = this.Parent as BaseObject;
                    if (target != null && target.Document != null)
                    {
                        targetDocument = target.Document;
                    }

                    handrail = new BaseRailing(targetDocument, this);
                }
                else
                {
                    handrail.ApplyDataToObject(this, eventArgs);
                }
                // Unlike CreatePreviewObject, this adds GetVisualizationObject and calls Refresh
                // instead of ShowAll.
                previewControl.Scene.ClearScene();
                previewControl.Scene.AddObject(handrail.GetVisualizationObject());
                previewControl.Refresh();
            }
        }
        #endregion

        #region ICloneable Members

        /// <summary>
        /// Goes through the copy constructor, so the clone gets its own template segment and
        /// texture transforms.
        /// </summary>
        public override object Clone()
        {
            return new BaseRailingProperties(this);
        }
        #endregion
      
        #region Serialization

        /// <summary>
        /// Key names must stay the same as in the serialization constructor. poleOptions is written
        /// as the enum value and read back with GetInt32.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("withFillings", withFill_);
            info.AddValue("poleOptions", poleOptions_);
            info.AddValue("withHandrail", withHandrail_);
            info.AddValue("depth", depth);
            info.AddValue("defaultSegment", defaultSegment_);
            info.AddValue("lineProps", lineProps_);
            info.AddValue("texTransformList", texTransformList_);
            info.AddValue("finalFile", finalFile);
            info.AddValue("useSegmentObject3D", useSegmentObject3D_);
            info.AddValue("distance", distance_);
            info.AddValue("distanceToLevel", distanceToLevel_);
            info.AddValue("poleBaseIsOuter", poleBaseIsOuter_);

            info.AddValue("inputPoly", inputPoly_);
            info.AddValue("objFile", objFile);

        }
        #endregion

        #region Eigenschaften
        //Eigenschaften

        public LineProperties LineProps
        {
            get
            {
                return lineProps_;
            }
        }

        /// <summary>
        /// Transformation für die Textur der Pfeiler.
        /// </summary>
        public Transform3D TextureTransformPole
        {
            get
            {
                return texTransformPole_;
            }
        }

        /// <summary>
        /// Transformation für die Textur des Handlauf.
        /// </summary>
        public Transform3D TextureTransformCrossbar
        {
            get
            {
                return texTransformCrossbar_;
            }
        }

        /// <summary>
        /// Material, welches für die untern Teile verwendet wird.
        /// </summary>
        public IAECMaterial BaseMaterial
        {
            // Returns Materials[0], or AECMaterial.Default when the list is empty. When the
            // materials were built in SegmentMaterials order with none skipped, index 0 is the
            // pole material.
            get 
            {
                if (this.Materials.Count > 0)
                {
                    return Materials[0];
                }
                return AECMaterial.Default;
            }
           
        }

        /// <summary>
        /// Material, welches für die obern Teile verwendet wird.
        /// </summary>
        public IAECMaterial TopMaterial
        {
            // Falls back step by step: index 1, then index 0, then AECMaterial.Default. For
            // example, with a single material BaseMaterial and TopMaterial both return it.
            get
            {
                if (this.Materials.Count > 1)
                {
                    return Materials[1];
                }
                if (this.Materials.Count > 0)
                {
                    return Materials[0];
                }
                return AECMaterial.Default;
            }

        }

      

        /// <summary>
        /// The template segment that Depth and the Height and SegmentLength setters work with;
        /// CopyDefaultSegment clones it for copies.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strRailingSegmentPlural")]
        public virtual RailingSegment DefaultSegment
        {
            get { return defaultSegment_; }
            set { defaultSegment_ = value; }
            
        }
        [AssignableProperty(typeof(ResourceHelper), "strWithFillings", AssignablePropertyType.Table)]
        public bool WithFillings
        {
            get { return withFill_; }
            set { withFill_ = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strPoleSettings", AssignablePropertyType.Table)]
        public PoleSettings PoleOptions
        {
            get { return poleOptions_; }
            set { poleOptions_ = value; }
        }

        public bool WithHandrail
        {
            // Returns false for the FollowTerrainTopPlanar plane type whatever the stored flag
            // says. Depth, serialization and the defaults use the stored flag instead.
            get { return withHandrail_ && PlaneType != PathPlaneType.FollowTerrainTopPlanar; }
            set { withHandrail_ = value; }
        }

        /// <summary>
        /// The largest of four depths: the handrail (only if the stored handrail flag is set), the
        /// poles (only with WithPoles), the filling, and the pole base. For example, handrail 0.06,
        /// poles 0.08, filling 0.04 and base 0.12 give 0.12.
        /// </summary>
        public double Depth
        {
            get
            {
                double handrailDepth = withHandrail_ ? defaultSegment_.Handrail.Depth : 0;
                double poleDepth = PoleOptions.HasFlag(PoleSettings.WithPoles) ? defaultSegment_.Pole.Depth : 0;
              
                double fillingDepth = defaultSegment_.Filling.Depth;
                // The base size's y is used only when poles are on, not fixed at the wall, have a
                // base, and that base is deeper than the pole. In every other case the pole depth
                // is used, even when WithPoles is off.
                double poleBaseDepth = PoleOptions.HasFlag(PoleSettings.WithPoles) && !defaultSegment_.Pole.FixedAtWall && defaultSegment_.Pole.WithBase && defaultSegment_.Pole.BaseSize.y > defaultSegment_.Pole.Depth ? defaultSegment_.Pole.BaseSize.y : defaultSegment_.Pole.Depth;
                handrailDepth = (handrailDepth > poleDepth ? handrailDepth : poleDepth);
                handrailDepth = (handrailDepth > fillingDepth ? handrailDepth : fillingDepth);

                return handrailDepth > poleBaseDepth ? handrailDepth : poleBaseDepth;
              
            }
        }

        public override double Height
        {
            get { return height; }
            set
            {
                // The template segment's height is set first, so DefaultSegment must exist before
                // Height is assigned.
                DefaultSegment.Height = value;
                height = value;
            }
        }

        public override double SegmentLength
        {
            get { return base.SegmentLength; }
            set 
            { 
                base.SegmentLength = value;
                // The template grows by the difference between the value read back from base and
                // its current line length. For example, a 1.75 line with the length set to 2.0
                // gives UpdateLength(0.25).
                DefaultSegment?.UpdateLength(SegmentLength- DefaultSegment.SegmentLine.Length);
                                
            }
        }

        /// <summary>
        /// Neither serialized nor copied by CopyTo.
        /// </summary>
        public bool FollowTerrain
        {
            get; set;
        }
        /// <summary>
        /// Copied by CopyTo but not serialized.
        /// </summary>
        public bool OnlyCurrentSegment
        {
            get; set;
        }
        #endregion

        #region Enum
        /// <summary>
        /// Gives the order of the materials list and the slot key ReadDefaults uses for user
        /// materials.
        /// </summary>
        public enum SegmentMaterials
        {
            Pole,
            FillingHori,
            FillingVert,
            Frame,
            Handrail,
            SolidFilling,
            Fastener
        }
        #endregion

        /// <summary>
        /// Erzeugt die Defaultmaterialien.
        /// </summary>
        public override void CreateDefaultMaterials()
        {
            if (materials.Count > 0)
            {
                // Visualization materials are disposed before the list is cleared, so the old
                // entries release them.
                materials.DisposeVisuMaterials();
                materials.Clear();
            }
            // A material the database cannot create is skipped. The list can then hold fewer than
            // seven entries, and later materials move down one index.
            AECMaterial m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingPole"), false, true);
            if (m != null)
            {
                materials.Add(m);
            }
            m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingHoriFilling"), false, true);
            if (m != null)
            {
                materials.Add(m);
            }
            m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingVertFilling"), false, true);
            if (m != null)
            {
                materials.Add(m);
            }
            m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingFillingFrame"), false, true);
            if (m != null)
            {
                materials.Add(m);
            }
            m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingHandrail"), false, true);
            if (m != null)
            {
                materials.Add(m);
            }
            m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingSolid"), false, true);
            if (m != null)
            {
                materials.Add(m);
            }
            m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRailingFastener"), false, true);
            if (m != null)
            {
                materials.Add(m);
            }
            // This semi-transparent material is static and shared by all instances; it is created
            // once, with transparency 0.7, by the first call that finds it missing.
            if (nextSegTranspMat == null)
            {
                nextSegTranspMat = SceneManager.CreateBaseMaterial();
                nextSegTranspMat.Transparency = 0.7;
            }
        }

        public override Transform3DList TextureTransformList
        {
            get { return texTransformList_; }
        }

        public bool UseSegmentObject3D
        {
            get
            {
                return useSegmentObject3D_;
            }
            set
            {
                useSegmentObject3D_ = value;
            }
        }

        /// <summary>
        /// Reading this property can overwrite objFile with DefaultObjFile when the stored name
        /// neither resolves nor exists as a file.
        /// </summary>
        public string ObjFile
        {
            get
            {
                // When the stored name does not resolve through the default search paths, an
                // existing file path is returned as it is. Otherwise the stored name falls back to
                // DefaultObjFile.
                if (IOManager.IORegistry[CyFileType.CyAsciiFile].DefaultPaths.GetAbsolutePath(objFile) == null)
                {
                    try
                    {
                        if (System.IO.File.Exists(objFile))
                        {
                            return objFile;
                        }
                    }
                    catch
                    {

                    }
                    objFile = DefaultObjFile;
                }
                return IOManager.IORegistry[CyFileType.CyAsciiFile].DefaultPaths.GetAbsolutePath(objFile);
            }
            set
            {
                // Stored relative to the default search paths when possible, otherwise as given;
                // the getter resolves it back to an absolute path.
                string relPath = IOManager.IORegistry[CyFileType.CyAsciiFile].DefaultPaths.GetRelativePath(value);
                objFile = relPath ?? value;
            }
        }

        public double Distance
        {
            get
            {
                return distance_;
            }
            set
            {
                distance_ = value;
            }
        }

        public double DistanceToLevel
        {
            get
            {
                return distanceToLevel_;
            }
            set
            {
                distanceToLevel_ = value;
            }
        }

        public virtual Poly3 InputPoly
        {
            get
            {
                return inputPoly_;
            }
        }

        public bool PoleBaseIsOuter
        {
            get
            {
                return poleBaseIsOuter_;
            }
            set
            {
                poleBaseIsOuter_ = value;
            }
        }

        /// <summary>
        /// Kept only in memory: it is not serialized, not copied by CopyTo and not written as a
        /// default.
        /// </summary>
        public double PoleOffset
        {
            get
            {
                return poleOffset_;
            }
            set
            {
                poleOffset_ = value;
            }
        }
        
        public string FinalFile
        {
            get
            {
                // Works like ObjFile, but first strips leading "objects" prefixes from a name that
                // does not resolve. Reading the property can rewrite finalFile.
                if (IOManager.IORegistry[CyFileType.CyAsciiFile].DefaultPaths.GetAbsolutePath(finalFile) == null)
                {
                    try
                    {
                        if (System.IO.File.Exists(finalFile))
                        {
                            return finalFile;
                        }
                    }
                    catch
                    {

                    }

                    // The match ignores case, and seven characters are removed each time. For
                    // example, "objectsobjects\a.cyg" loses the prefix twice and becomes "\a.cyg".
                    // The loop stops once fewer than ten characters are left.
                    while (finalFile.ToLower().StartsWith("objects"))
                    {
                        if (finalFile.Length < 10)
                        {
                            break;
                        }
                        finalFile = finalFile.Remove(0, "objects".Length);
                    }
                    // Still true only when the loop stopped on a short name. That name gets "\*"
                    // in front and is kept only if it ends in ".cyg"; otherwise it is reset to
                    // DefaultFinalFile.
                    if (finalFile.ToLower().StartsWith("objects"))
                    {
                        finalFile = finalFile.Insert(0, @"\*");
                        if (finalFile.EndsWith(".cyg"))
                        {
                            return finalFile;
                        }
                        else
                        {
                            finalFile = DefaultFinalFile;
                        }
                    }
                }
                return IOManager.IORegistry[CyFileType.CyAsciiFile].DefaultPaths.GetAbsolutePath(finalFile);
            }
            set
            {
                // Stored relative to the default search paths when possible, otherwise as given.
                string relPath = IOManager.IORegistry[CyFileType.CyAsciiFile].DefaultPaths.GetRelativePath(value);
                finalFile = relPath ?? value;
            }
        }

        /// <summary>
        /// Copies the railing-specific state into target. PoleOffset, FollowTerrain and the preview
        /// state are not copied.
        /// </summary>
        private void CopyTo(BaseRailingProperties target)
        {
            // The texture transforms are readonly, so their values are copied into the target's
            // own instances.
            target.texTransformPole_.CopyValuesFrom(texTransformPole_);
            target.texTransformCrossbar_.CopyValuesFrom(texTransformCrossbar_);
            ((CyDialogData)target.lineProps_).CopyValuesFrom((CyDialogData)lineProps_);
            target.poleOptions_ = poleOptions_;
            target.withHandrail_ = withHandrail_;
            target.withFill_ = withFill_;
            target.depth = depth;
            target.height = height;
            target.distance_ = distance_;
            target.distanceToLevel_ = distanceToLevel_;
            target.OnlyCurrentSegment = OnlyCurrentSegment;
            // The list is rebuilt with new Transform3D copies, so later edits to one object's
            // transforms do not affect the other.
            if (target.texTransformList_ == null)
            {
                target.texTransformList_ = new Transform3DList();
            }
            else
            {
                target.texTransformList_.Clear();
            }
            foreach (Transform3D transform in texTransformList_)
            {
                target.texTransformList_.Add(new Transform3D(transform));
            }
            // The raw stored strings are copied through the fields, so the path resolution and
            // rewriting done by the property getters does not take place.
            target.objFile = objFile;
            target.finalFile = finalFile;
            target.useSegmentObject3D_ = useSegmentObject3D_;
            target.poleBaseIsOuter_ = poleBaseIsOuter_;
            // The polyline is copied into the target's existing instance rather than shared.
            target.InputPoly.CopyValuesFrom((IGeo3D)inputPoly_);
            CopyDefaultSegment(target);
        }

        /// <summary>
        /// Runs one read and ignores any exception, so a failed key leaves its field unchanged and
        /// the next key is still read.
        /// </summary>
        private static void TryRead(Action read)
        {
            try
            {
                read();
            }
            catch
            {

            }
        }

        /// <summary>
        /// Virtual so that derived classes can change how the template segment is copied. Clone
        /// keeps source and copy independent.
        /// </summary>
        protected virtual void CopyDefaultSegment(BaseRailingProperties target)
        {
            target.defaultSegment_ = defaultSegment_.Clone() as RailingSegment;
        }

        public virtual void CreateDefaultSegment()
        {
            // Uses the depth field rather than the Depth property, because Depth reads from this
            // very segment. The template runs from the origin along +x for SegmentLength.
            defaultSegment_ = new RailingSegment(new Vector3(SegmentLength, depth, Height), new Line3(new Vector3(), new Vector3(SegmentLength, 0, 0)), 0, 0, this, SegmentPosition.Inside);
            if (subType == 1)
            {
                defaultSegment_.Filling.HorizontalGrid.FrameLayout = FrameType.Default;
            }
        }

        /// <summary>
        /// Either builds a new segment for line3 or refreshes the existing one at
        /// Segments[pathIndex][index]. A segment the user has changed is returned as it is.
        /// </summary>
        protected override PathSegment AddPathSegment(Line3 line3, int index, int pathIndex, bool createNew, double width, SegmentPosition segPos = SegmentPosition.Inside)
        {
            RailingSegment segment;
            if (createNew)
            {
                segment = new RailingSegment(new Vector3(line3.Length, depth, height), line3, index, pathIndex, this, segPos);
            }
            else
            {
                segment = (RailingSegment)Segments[pathIndex][index];
                if (!segment.UserChanged)
                {
                    segment.CreateContent(new Vector3(line3.Length, depth, height), this, segPos, index, pathIndex);
                    segment.SegmentLine.CopyValuesFrom((IGeo3D)line3);
                    segment.FlattenLine.CopyValuesFrom((IGeo3D)line3);
                    // Both ends of FlattenLine take the lower z. For example, p1.z 0 and p2.z 0.5
                    // give a flat line at 0; with equal heights nothing changes.
                    if (segment.FlattenLine.p1.z < segment.FlattenLine.p2.z)
                    {
                        segment.FlattenLine.p2.z = segment.FlattenLine.p1.z;
                    }
                    else
                    {
                        segment.FlattenLine.p1.z = segment.FlattenLine.p2.z;
                    }
                }
            }
            return segment;
        }

        protected override void Initialize()
        {
            base.Initialize();
            // Overwrites any earlier segment length with the standard 1.75.
            SegmentLength = segmentStandardLength;
            CreateFace(true);
            // Sub type 1 follows the terrain top planar and has no handrail; with that plane type
            // WithHandrail would read false anyway.
            if (subType == 1)
            {
                planeType = PathPlaneType.FollowTerrainTopPlanar;
                withHandrail_ = false;
            }
            // Comes last so that the template uses the final length, depth, height and sub type.
            CreateDefaultSegment();
        }


        #region Fields

        /// <summary>
        /// Readonly instances whose values are replaced through CopyValuesFrom or the Matrix
        /// setter, never the instances themselves.
        /// </summary>
        readonly Transform3D texTransformPole_ = new Transform3D();
        readonly Transform3D texTransformCrossbar_ = new Transform3D();

        bool withFill_;
        PoleSettings poleOptions_;

        /// <summary>
        /// Starts true, so a stream without the withHandrail key loads with a handrail.
        /// </summary>
        bool withHandrail_ = true;
        protected double depth;
        RailingSegment defaultSegment_;
        readonly LineProperties lineProps_ = new LineProperties();
        protected string objFile = DefaultObjFile;
        protected string finalFile = DefaultFinalFile;

        Preview.TorvolioPreview previewControl;
        BaseRailing handrail;
        /// <summary>
        /// Fallback names for the ObjFile and FinalFile getters and for ReadDefaults.
        /// </summary>
        protected static string DefaultObjFile = @"*\Aussen\Haus\Balkon\Typ01\gel01.cyg";
        protected static string DefaultFinalFile = @"*\Aussen\Haus\Balkon\Typ01\gel01a.cyg";
        bool useSegmentObject3D_ = false;
        Transform3DList texTransformList_ = new Transform3DList();
        double distance_;
        double distanceToLevel_;
        bool poleBaseIsOuter_;
        /// <summary>
        /// Shared by every instance and created in CreateDefaultMaterials.
        /// </summary>
        public static IMaterial nextSegTranspMat;
        const double segmentStandardLength = 1.75;
        /// <summary>
        /// Starts empty; the serialization constructor rebuilds it from Path when it is still empty
        /// after reading.
        /// </summary>
        Poly3 inputPoly_ = new Poly3();
        private double poleOffset_;
        #endregion

    }
}
