/*
 * Holds the roof-style settings that concrete styles build on: the roof sections, a default
 * section and crease, cladding and verge sub-properties, hip/valley rafter and valley board sizes,
 * a kerf depth, a rafter divide type and one texture transform per roof material. Values come in
 * through the serialization constructor, through CopyValuesFrom and the copy constructor (both via
 * CyCopyValuesTo), and through ReadDefaults from a dialog config category plus the user material
 * store. They go out through GetObjectData, CopyValuesTo and WriteDefaults, whose keys mirror the
 * readers. The five display flags are static and shared by every instance. The texture transform
 * list is indexed in step with Materials, and InitAllTransforms and the material-rebuilding
 * methods rely on that pairing.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa.Materials;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu;
using Torvolio.Preview;
using Torvolio.CyCore;
using Torvolio.CyRoof;
using Torvolio.CyNcStruct;
using Torvolio.CyGUI.Base;


namespace Torvolio.CaltaRa.Elements.Roof
{
    //================================================================
    /// <summary>
    /// Base roof style propeties for all RoofStyles.
    /// </summary>
    //================================================================
    [Serializable]
    public abstract class RoofStyleBaseProperties : AECProperties, ICyDialogDefaultsProvider
    {
        #region Enums

        //================================================================
        /// <summary>
        /// Describes surface flags.
        /// </summary>
        //================================================================
        [Flags]
        public enum RoofSurfaceFlags
        {
            /// <summary>
            /// This flags defines a default flags.
            /// </summary>
            All = 0,
            /// <summary>
            /// Only roof surfaces not from dormer.
            /// </summary>
            NoDormer = 0x01,
            /// <summary>
            /// Global coordinates
            /// </summary>
            GlobalCoordinates = 0x02,
            // The callers name these; each has its own value.
            SkipDormers = 1 << 2, UseGlobalCoordinates = 1 << 3,
        }

        #endregion

        #region Private Data

        /// <summary>
        /// These five display flags are static, so setting one through its property or ReadDefaults
        /// changes it for every roof style. They are not saved by GetObjectData or restored by the
        /// serialization constructor.
        /// </summary>
        private static bool _showRoofStructure = true;
        private static bool _showCladdingDetails = true;
        private static bool _showInternalCladding = true;
        private static bool _showPrincipalCornice = true;
        private static bool _showSchematically = false;
        /// <summary>
        /// This is the live list of the style's own sections. RoofSections returns this object
        /// itself, and dormer sections are added only to the copy that GetSections builds.
        /// </summary>
        private RoofSectionList _roofSections = new RoofSectionList();
        /// <summary>
        /// This template section's reference edge runs one unit along X from the origin.
        /// DefaultCrease indexes its first crease, so it throws if this section has no creases.
        /// </summary>
        private RoofSection _defaultSection =
            new RoofSection(new Line3(0, 0, 0, 1, 0, 0));
        private RoofCladdingProperties _claddingProperties =
            new RoofCladdingProperties();
        /// <summary>
        /// ReadDefaults falls back to this same 0.025 when its option is missing. A kerf depth
        /// passed to SetRafterKervDepth is subtracted from the rafter height to place the purlins.
        /// </summary>
        private double _kerfDepth = 0.025;// initial value
        private VergeDetailsProperties _vergeDetailsProperties =
            new VergeDetailsProperties();

        /// <summary>
        /// These initial sizes match the fallbacks in ReadDefaults (0.12 × 0.24 and 0.3 × 0.06).
        /// Vector2 is a reference type, since CyCopyValuesTo uses "as Vector2". The properties
        /// therefore hand out the stored object itself, and ReadDefaults changes its x and y in
        /// place.
        /// </summary>
        private Vector2 _sizeHipValleyRafter = new Vector2(0.12, 0.24);
        private Vector2 _sizeValleyBoard = new Vector2(0.3, 0.06);

        /// <summary>
        /// This stays 0 unless it is set, copied or read back; the serialization constructor treats
        /// its key as optional.
        /// </summary>
        private int _defaultRafterDivideType;
        /// <summary>
        /// Texture transforms are indexed like Materials, one per material, and are exposed as
        /// TextureTransformList.
        /// </summary>
        private Transform3DList _trans3DColl;

        /// <summary>
        /// This field is not serialized, so it is null after deserialization until the Preview3D
        /// setter is used; that setter also hooks the click and pick handlers.
        /// </summary>
        [NonSerialized]
        internal TorvolioPreview _preview3D;
        /// <summary>
        /// This field is not serialized either, so it is null after deserialization until something
        /// assigns it.
        /// </summary>
        [NonSerialized]
        internal AECRoofElement _roofElem;

        #endregion

        #region Constructors

        //==============================================
        protected RoofStyleBaseProperties(Type type, int subType)
            : base(type, subType)
        {
            // The list is sized from the number of RoofMaterial values. InitAllTransforms appends
            // any entries still missing relative to Materials.
            _trans3DColl =
                new Transform3DList(Enum.GetValues(typeof(RoofMaterial)).Length);
        }

		//==============================================
		protected RoofStyleBaseProperties(RoofStyleBaseProperties properties)
            : base(properties)
        {
            // The list must exist before CopyValuesFrom runs. CyCopyValuesTo copies into the
            // destination's existing transform list instead of replacing it, so it would otherwise
            // dereference null.
            _trans3DColl = new Transform3DList(properties._trans3DColl.Count);
            this.CopyValuesFrom(properties);
        }

		//==============================================
		protected RoofStyleBaseProperties(
						SerializationInfo info, StreamingContext value)
            : base(info, value)
        {
            // GetObjectData writes every key read here. GetValue throws when a key is absent, so
            // each of these entries must be present in the stream.
            _sizeHipValleyRafter = (Vector2)
                info.GetValue("sizeHipValleyRafter", typeof(Vector2));
            _sizeValleyBoard = (Vector2)
                info.GetValue("sizeValleyBoard", typeof(Vector2));
            _defaultSection = (RoofSection)
                info.GetValue("DefaultSection", typeof(RoofSection));
            _kerfDepth = (double)
                info.GetValue("DefaultKerfDepth", typeof(double));
            _vergeDetailsProperties = (VergeDetailsProperties)
                info.GetValue("DefaultVergeProps", typeof(VergeDetailsProperties));

            _roofSections = (RoofSectionList)info.GetValue("RoofSections", typeof(RoofSectionList));

            _claddingProperties = (RoofCladdingProperties)
                    info.GetValue("CladdingProps", typeof(RoofCladdingProperties));

            _trans3DColl = (Transform3DList)
                    info.GetValue("trans3DColl", typeof(Transform3DList));

            // This key is found by walking the entries rather than by calling GetValue directly. A
            // stream without it therefore deserializes and leaves the field at 0 instead of
            // throwing.
            SerializationInfoEnumerator enumerator = info.GetEnumerator();
            while (enumerator.MoveNext())
            {
                if (enumerator.Name == "DefaultRafterDivideType")
                {
                    _defaultRafterDivideType =
                        (int)info.GetValue("DefaultRafterDivideType", typeof(int));
                    break;
                }
            }
            // A stored set of exactly 13 materials is padded to the full RoofMaterial count. For
            // each enum value from index 13 on, it appends the database default material named
            // "aecMatRoof" plus the value's name, together with a fresh Transform3D, so materials
            // and transforms stay paired by index. With 15 enum values, indices 13 and 14 are
            // added. Any other count is left as loaded.
            if (Materials.Count == 13)
            {
                Array values = Enum.GetValues(typeof(RoofMaterial));
                for (int i = 13; i < values.Length; i++)
                {
                    object o = values.GetValue(i);
                    string sName = AECManager.MaterialDatabase.GetDefaultMaterialName(
                                                        string.Format("aecMatRoof{0}", o));
                    AECMaterial newMat = AECManager.MaterialDatabase.CreateMaterial(sName, false, true);
                    materials.Add(newMat);
                    TextureTransformList.Add(new Transform3D());
                }
            }
        }

        #endregion

        #region Static Members

        //============================================================
        /// <summary>
        /// if necessary changes depth purlin on rafter major.
        /// </summary>
        //============================================================
        public static void SetRafterKervDepth(
                        RoofStyleBaseProperties styleProp, double kerfDepth)
        {
            // One try wraps the whole loop, so a failure while enumerating skips the remaining
            // sections. Failures inside a single section are already caught by the overload below.
            // Exceptions are only logged at debug level with their stack trace and never reach the
            // caller.
            try
            {
                foreach (RoofSection rs in styleProp.RoofSections)
                {
                    SetRafterKervDepth(rs, kerfDepth);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Debug);
            }
        }

        //============================================================
        /// <summary>
        /// if necessary changes depth purlin on rafter major.
        /// </summary>
        //============================================================
        public static void SetRafterKervDepth(
                                RoofSection roofSection, double kerfDepth)
        {
            try
            {
                // The plumb distance is the first crease's rafter height minus the kerf depth: a
                // height of 0.24 and a kerf depth of 0.025 give 0.215. With no creases the index
                // throws, the exception is logged and nothing changes. A failure partway through
                // leaves the purlins already updated at the new value.
                double rafterDepth = roofSection.RoofCreases[0].Rafter.Height;
                double purlinPlumbDis = rafterDepth - kerfDepth;
                roofSection.InferiorPurlin.PlumbDis = purlinPlumbDis;
                roofSection.RidgePurlin.PlumbDis = purlinPlumbDis;
                // The same distance is applied to the inferior purlin, the ridge purlin and every
                // purlin of every crease, so all purlins in the section share one plumb distance.
                foreach (RoofCrease rc in roofSection.RoofCreases)
                {
                    foreach (TemplatePurlin purlin in rc.Purlins)
                    {
                        purlin.PlumbDis = purlinPlumbDis;
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Debug);
            }
        }

        #endregion

        #region Public Methods

        //==================================================
        /// <summary>
        /// Returns a new list of all sections.
        /// </summary>
        /// <param name="withDormers">get all sections including the dormers</param>
        //==================================================
        public RoofSectionList GetSections(bool withDormers)
        {
            // Despite its name, this variable holds the style's own sections. They are copied into
            // a new list first, so the result always starts with them in their original order. The
            // caller can change the returned list without touching RoofSections, although the
            // section objects themselves are shared.
            RoofSectionList dormerSections = RoofSections;
            RoofSectionList allSections = new RoofSectionList();
            allSections.AddRange(dormerSections);

            // With false, the result holds only the main sections.
            if (withDormers)
            {
                foreach (RoofSection dormerSection in dormerSections)
                {
                    if (dormerSection.dormers != null)
                    {
                        foreach (IBaseObject baseObj in dormerSection.dormers)
                        {
                            // Every entry in dormers is cast directly to BaseDormer, so any other
                            // IBaseObject type in that collection throws InvalidCastException.
                            BaseDormer dormer = (BaseDormer)baseObj;
                            // Each dormer's sections are appended after all main sections,
                            // following section order and then dormer order. Only one level is
                            // expanded: the dormer sections' own dormers are not visited.
                            allSections.AddRange(dormer.RetrieveDormerSections());
                        }
                    }
                }
            }

            return allSections;
        }

        //==============================================
        public void Clear()
        {
            // Only the section list is emptied. The default section, sizes, kerf depth, materials
            // and transforms keep their values.
            _roofSections.Clear();
        }

        //==============================================
        public void CopyValuesTo(CyRoofStyle destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            // The destination is emptied first, so afterwards it holds only what this style
            // supplies.
            destination.Clear();
            // Dormer numbers run on across all sections instead of restarting per section. Two
            // dormers on the first section and one on the second are numbered 1, 2 and 3.
            int nIndex = 1;
            foreach (RoofSection rs in _roofSections)
            {
                // Each converted section is added to the destination before its dormers are
                // copied. Each dormer then receives both the new section and the whole destination
                // style.
                CyRoofSection destrs = new CyRoofSection(rs.ReferenceEdge);
                RoofSection.CopyValuesTo(rs, destrs);
                destination.AddSection(destrs);

                if (rs.dormers != null)
                {
                    foreach (IBaseObject baseObj in rs.dormers)
                    {
                        BaseDormer dormer = (BaseDormer)baseObj;

                        // InitReferenceEdge() is called on each dormer before its values are copied into the
                        // destination section.
                        dormer.InitReferenceEdge();
                        dormer.CopyValuesToCyRoof(destrs, destination, nIndex++);
                    }
                }
            }
        }

        //==============================================
        public Poly3List GetSurfaces()
        {
            // RoofSurfaceFlags.All is 0, meaning no flag is set. This returns every section's
            // surfaces, dormers included, without a level translation matrix.
            return GetSurfaces(RoofSurfaceFlags.All);
        }
        //==============================================
        /// <summary>
        /// Gets a list of all surfaces.
        /// </summary>
        //==============================================
        public Poly3List GetSurfaces(RoofSurfaceFlags surfaceFlags)
        {
            try
            {
                Poly3List allSurfaces = new Poly3List();
                Matrix34 mat = null;

                // Only NoDormer and GlobalCoordinates are tested in this method. SkipDormers and
                // UseGlobalCoordinates carry different bits (4 and 8) and have no effect here.
                IRoofSectionEnumerator roofSecEnum = RoofSections.GetEnumerator();
                while (roofSecEnum.MoveNext())
                {
                    // The translation is built once, from the first section whose parent is an
                    // AECRoofElement. It is then reused for that section and all later ones.
                    // Sections handled before such a parent is found get a null matrix.
                    if (mat == null &&
                        FlagSet.AnyFlagsSet(surfaceFlags, RoofSurfaceFlags.GlobalCoordinates))
                    {
                        AECRoofElement roo = roofSecEnum.Current.ParentObject as AECRoofElement;
                        if (roo != null)
                        {
                           // Global coordinates here only shift along Z by the roof element's
                           // level height, with no X/Y offset or rotation.
                           mat = Matrix34.Translation(0, 0, roo.GetLevelZ());
                        }
                    }

                    Poly3List surfaces = new Poly3List();
                    // Each section's surfaces are collected into their own list first, so the
                    // dormer test below can keep or drop them as one group.
                    ae.RafterGroup.GetRoofSurfaces(mat, roofSecEnum.Current, surfaces);

                    if (FlagSet.AnyFlagsSet(surfaceFlags, RoofSurfaceFlags.NoDormer))
                    {
                        if (surfaces.Count > 0)
                        {
                            // The dormer test looks only at the first surface. If it is a
                            // CyRoofSurface not from a dormer, all of the section's surfaces are
                            // kept. If it comes from a dormer, is not a CyRoofSurface, or the
                            // section produced no surfaces, the whole group is dropped.
                            CyRoofSurface roofSurface = surfaces[0] as CyRoofSurface;
                            if (roofSurface != null && !roofSurface.IsFromDormer)
                            {
                                allSurfaces.AddRange(surfaces);
                            }
                        }
                    }
                    else
                    {
                        allSurfaces.AddRange(surfaces);
                    }
                }

                return allSurfaces;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                // Any exception is logged and yields null rather than an empty list, so callers
                // must check for null.
                return null;
            }
        }

        //==============================================
        public void AdaptRoofSections(int currentSectionIndex, int[] indexList)
        {
            // indexList may include currentSectionIndex itself. That entry is skipped, since the
            // reference section already holds the values being applied.
            RoofSection refSection = RoofSections[currentSectionIndex];

            for (int i = 0; i < indexList.Length; i++)
            {
                if (indexList[i] == currentSectionIndex)
                {
                    continue;
                }
                // Each target gets the reference section's type and a fresh clone of each of its
                // creases, so no crease object is shared between sections. The inferior and ridge
                // purlins held directly on the section are not touched.
                RoofSection roofSection = RoofSections[indexList[i]];
                roofSection.Type = refSection.Type;
                roofSection.RoofCreases.Clear();
                foreach (RoofCrease rc in refSection.RoofCreases)
                {
                    roofSection.RoofCreases.Add(rc.Clone() as RoofCrease);
                }
            }

            // The dialog update is fired once after all targets are changed, even when indexList
            // is empty.
            FireUpdateDialog(null);
        }

        //==============================================
        public void StartFireUpdateDialog()
        {
            // Lets outside code raise the same dialog update with a null argument.
            FireUpdateDialog(null);
        }

        #endregion

        #region Internal

        //=================================================
        /// <summary>
        /// initializes all transformations and set default values
        /// </summary>
        //=================================================
        internal void InitAllTransforms()
        {
            // Brings the transform list in step with Materials. The first Materials.Count
            // transforms are reset, missing ones are appended, and transforms beyond the material
            // count are left as they are. With 15 materials and 13 transforms, indices 0–12 are
            // reset and two new ones are added.
            int countMat = Materials.Count;
            int countTrans = _trans3DColl.Count;
            for (int i = 0; i < countMat; i++)
            {
                if (i < countTrans)
                {
                    _trans3DColl[i].Reset();
                }
                else
                {
                    _trans3DColl.Add(new Transform3D());
                }
            }

            // After the reset, the transforms at indices 9 and 11 get a Z rotation of π/2 (90
            // degrees), each only when the list is long enough to hold that index.
            int value = 9;
            if ((value > 0) && (value < _trans3DColl.Count))
            {
                _trans3DColl[value].Matrix.InitZRotated(Math.PI / 2);
            }

            value = 11;
            if ((value > 0) && (value < _trans3DColl.Count))
            {
                _trans3DColl[value].Matrix.InitZRotated(Math.PI / 2);
            }
        }

        //=================================================
        public override void CreateDefaultMaterials()
        {
            // If already some Materials -> delete.
            if (Materials.Count > 0)
            {
                // The old entries' visual materials are disposed before the list is cleared, not
                // just dropped from it.
                Materials.DisposeVisuMaterials();
                Materials.Clear();
            }

            // Create default Materials.
            Array values = Enum.GetValues(typeof(RoofMaterial));
            // One material is created per RoofMaterial value in enum order, so material index i
            // lines up with transform index i.
            foreach (object o in values)
            {
                string sName = AECManager.MaterialDatabase.GetDefaultMaterialName(
                                                    string.Format("aecMatRoof{0}", o));
                AECMaterial newMat = AECManager.MaterialDatabase.CreateMaterial(sName, false, true);
                Materials.Add(newMat);
            }
            // This brings the transform list back to one reset entry per material, including the
            // two rotated ones. Any transform values set earlier are lost.
            InitAllTransforms();
        }

        //=================================================
        public override Transform3DList TextureTransformList
        {
            // Returns the live list, not a copy. ReadDefaults replaces the field with a new list,
            // so a reference taken before that no longer reflects this instance.
            get { return _trans3DColl; }
        }

        //============================================================
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // With no config category nothing is read, materials included, and false is returned.
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
            {
                return false;
            }

            // Each option below follows one pattern. A present option with a non-null value is
            // cast to bool or double, and a value stored as another type throws
            // InvalidCastException. Otherwise the field's initial value is restored. Because the
            // display flags are static, this changes them for every instance.
            CyConfigOption option = category.Options["showCladdingDetails"];
            if (option != null && option.Value != null)
            {
                _showCladdingDetails = (bool)option.Value;
            }
            else
            {
                _showCladdingDetails = true;
            }

            option = category.Options["showInternalCladding"];
            if (option != null && option.Value != null)
            {
                _showInternalCladding = (bool)option.Value;
            }
            else
            {
                _showInternalCladding = true;
            }

            option = category.Options["showPrincipalCornice"];
            if (option != null && option.Value != null)
            {
                _showPrincipalCornice = (bool)option.Value;
            }
            else
            {
                _showPrincipalCornice = true;
            }

            option = category.Options["showRoofStructure"];
            if (option != null && option.Value != null)
            {
                _showRoofStructure = (bool)option.Value;
            }
            else
            {
                _showRoofStructure = true;
            }

            option = category.Options["showSchematically"];
            if (option != null && option.Value != null)
            {
                _showSchematically = (bool)option.Value;
            }
            else
            {
                _showSchematically = false;
            }

            // The sizes are set through x and y on the existing Vector2 objects, so any code
            // holding the object returned by SizeHipValleyRafter or SizeValleyBoard sees the new
            // values.
            option = category.Options["sizeHipValleyRafterX"];
            if (option != null && option.Value != null)
            {
                _sizeHipValleyRafter.x = (double)option.Value;
            }
            else
            {
                _sizeHipValleyRafter.x = 0.12;
            }

            option = category.Options["sizeHipValleyRafterY"];
            if (option != null && option.Value != null)
            {
                _sizeHipValleyRafter.y = (double)option.Value;
            }
            else
            {
                _sizeHipValleyRafter.y = 0.24;
            }

            option = category.Options["sizeValleyBoardX"];
            if (option != null && option.Value != null)
            {
                _sizeValleyBoard.x = (double)option.Value;
            }
            else
            {
                _sizeValleyBoard.x = 0.3;
            }

            option = category.Options["sizeValleyBoardY"];
            if (option != null && option.Value != null)
            {
                _sizeValleyBoard.y = (double)option.Value;
            }
            else
            {
                _sizeValleyBoard.y = 0.06;
            }


            option = category.Options["DefaultKerfDepth"];
            if (option != null && option.Value != null)
            {
                _kerfDepth = (double)option.Value;
            }
            else
            {
                _kerfDepth = 0.025;
            }

            
            // The transform list is rebuilt as a new object with one entry per RoofMaterial value.
            // Each matrix comes from its option, or is the identity matrix when the option is
            // missing. InitAllTransforms is not called, so its two 90-degree rotations are not
            // applied here.
            _trans3DColl = new Transform3DList();
            for (int i = 0;
                i < Enum.GetValues(typeof(RoofMaterial)).Length; i++)
            {
                Transform3D trans = new Transform3D();
                _trans3DColl.Add(trans);

                // The key is "TextureTransform" plus (RoofMaterial)i, which becomes the enum name
                // when i is a defined value. WriteDefaults builds its keys the same way.
                option = category.Options["TextureTransform" +
                                (RoofMaterial)i];
                // set the appropriate matrix value
                if (option != null && option.Value != null)
                {
                    trans.Matrix = (Matrix4)option.Value;
                }
                else
                {
                    trans.Matrix = Matrix4.identityMatrix;
                }
            }

            // If already some Materials -> delete.
            if (Materials.Count > 0)
            {
                // Materials are rebuilt in enum order so that index i again matches transform i.
                Materials.DisposeVisuMaterials();
                Materials.Clear();
            }

            // local copies
            Array values = Enum.GetValues(typeof(RoofMaterial));
            for (int i = 0; i < values.Length; i++)
            {
                // A user material stored for this style's type description, subtype and index
                // wins. Otherwise the database default for "aecMatRoof" plus the enum name is
                // created, which is the naming CreateDefaultMaterials uses.
                AECMaterial newMat = AECManager.UserMaterials[
                                    UniqueTypeDescription, subType, i];

                if (newMat == null)
                {
                    string sName = "aecMatRoof" + values.GetValue(i);
                    newMat = AECManager.MaterialDatabase.CreateMaterial(
                                            AECManager.MaterialDatabase.
                                                        GetDefaultMaterialName(sName),
                                            false, true);
                }
                Materials.Add(newMat);
            }

            // The sub-properties read their own options from the same event arguments.
            // DefaultCrease is the default section's first crease, so that section needs at least
            // one crease here.
            _claddingProperties.ReadDefaults(eventArgs);
            _vergeDetailsProperties.ReadDefaults(eventArgs);
            _defaultSection.ReadDefaults(eventArgs);
            DefaultCrease.ReadDefaults(eventArgs);

            // Last chance: Create default Materials.
            if (Materials.Count == 0)
            {
                // This runs only when the loop above added nothing. CreateDefaultMaterials also
                // calls InitAllTransforms, which resets the matrices read above.
                CreateDefaultMaterials();
            }
            return true;
        }

        //==============================================
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // A null category skips the options and sub-properties but does not stop the method:
            // the materials are still written to the user material store, and true is returned.
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category != null)
            {
                // These lookups pass true as a second argument, unlike ReadDefaults, and a null
                // result just skips that option. The keys match the ones ReadDefaults reads.
                CyConfigOption option = category.Options["showCladdingDetails", true];
                if (option != null)
                {
                    option.Value = _showCladdingDetails;
                }

                option = category.Options["showInternalCladding", true];
                if (option != null)
                {
                    option.Value = _showInternalCladding;
                }

                option = category.Options["showPrincipalCornice", true];
                if (option != null)
                {
                    option.Value = _showPrincipalCornice;
                }

                option = category.Options["showRoofStructure", true];
                if (option != null)
                {
                    option.Value = _showRoofStructure;
                }

                option = category.Options["showSchematically", true];
                if (option != null)
                {
                    option.Value = _showSchematically;
                }

                option = category.Options["sizeHipValleyRafterX", true];
                if (option != null)
                {
                    option.Value = _sizeHipValleyRafter.x;
                }

                option = category.Options["sizeHipValleyRafterY", true];
                if (option != null)
                {
                    option.Value = _sizeHipValleyRafter.y;
                }

                option = category.Options["sizeValleyBoardX", true];
                if (option != null)
                {
                    option.Value = _sizeValleyBoard.x;
                }

                option = category.Options["sizeValleyBoardY", true];
                if (option != null)
                {
                    option.Value = _sizeValleyBoard.y;
                }

                option = category.Options["DefaultKerfDepth", true];
                if (option != null)
                {
                    option.Value = _kerfDepth;
                }

                // One matrix is written per existing transform, keyed by material enum name as
                // ReadDefaults expects.
                for (int i = 0; i < _trans3DColl.Count; i++)
                {
                    option = category.Options["TextureTransform" +
                                    (RoofMaterial)i, true];

                    if (option != null)
                    {
                        option.Value = _trans3DColl[i].Matrix;
                    }
                }

                _defaultSection.WriteDefaults(eventArgs);
                DefaultCrease.WriteDefaults(eventArgs);
                _vergeDetailsProperties.WriteDefaults(eventArgs);
                _claddingProperties.WriteDefaults(eventArgs);
            }

            // Each material is stored under this style's UniqueTypeDescription, subType and index,
            // the same key ReadDefaults looks up. Write is called once, after all materials are
            // added.
            for (int i = 0; i < Materials.Count; i++)
            {
                AECManager.UserMaterials.Add(
                    new AECMaterialContainerElement(
                            UniqueTypeDescription, subType, i, Materials[i] as AECMaterial));
            }
            AECManager.UserMaterials.Write();

            return true;
        }

        #endregion

        #region Properties

        //==============================================
        public TorvolioPreview Preview3D
        {
            get { return _preview3D; }
            set
            {
                try
                {
                    // Handlers are removed from the old preview before the new one is stored.
                    // Removing with a new delegate for the same target and method unsubscribes the
                    // earlier one, so reassigning the same preview leaves one subscription per
                    // event.
                    if (_preview3D != null)
                    {
                        _preview3D.ObjectClicked -=
                                new PickedEventFunc(this.Preview3D_ObjectClicked);
                        _preview3D.ObjectPicked -=
                                new PickedEventFunc(this.Preview3D_ObjectPicked);
                    }

                    _preview3D = value;
                    if (_preview3D != null)
                    {
                        _preview3D.ObjectClicked +=
                                new PickedEventFunc(this.Preview3D_ObjectClicked);
                        _preview3D.ObjectPicked +=
                                new PickedEventFunc(this.Preview3D_ObjectPicked);
                    }
                }
                catch (Exception ex)
                {
                    // Exceptions are logged at debug level and swallowed. If one occurs after the
                    // field is assigned, the new preview can remain stored without its handlers.
                    Logging.Log(this, "Preview3D", ex, LoggingType.Debug);
                }
            }
        }

        //============================================================
        public override void GetObjectData(
                    SerializationInfo info, StreamingContext context)
        {
            // Use base class and derived class data to create SerializationInfo.
            base.GetObjectData(info, context);
            // Key names must match the serialization constructor. The static display flags, the
            // preview and the roof element are not saved.
            info.AddValue("sizeHipValleyRafter", _sizeHipValleyRafter);
            info.AddValue("sizeValleyBoard", _sizeValleyBoard);
            info.AddValue("DefaultSection", _defaultSection);
            info.AddValue("DefaultKerfDepth", _kerfDepth);
            info.AddValue("DefaultVergeProps", _vergeDetailsProperties);
            info.AddValue("RoofSections", _roofSections);
            info.AddValue("CladdingProps", _claddingProperties);

            info.AddValue("trans3DColl", _trans3DColl);
            // This key is always written, although the serialization constructor treats it as
            // optional.
            info.AddValue("DefaultRafterDivideType", _defaultRafterDivideType);
        }

        //==============================================
        private static void CyCopyValuesTo(
                                    RoofStyleBaseProperties destination,
                                    RoofStyleBaseProperties source)
        {
            // Copies this class's own data from source into destination. Sections are deep-copied:
            // a new RoofSection built on the source's reference edge receives the source's values.
            // The sizes, default section, verge and cladding properties are cloned rather than
            // shared.
            if (destination._roofSections == null)
            {
                destination._roofSections = new RoofSectionList();
            }
            else
            {
                destination._roofSections.Clear();
            }

            // Create a deep copy.
            foreach (RoofSection rs in source._roofSections)
            {
                RoofSection destrs = new RoofSection(rs.ReferenceEdge);
                rs.CopyValuesTo(destrs);
                destination._roofSections.Add(destrs);
            }
            destination._sizeHipValleyRafter =
                                    source._sizeHipValleyRafter.Clone() as Vector2;
            destination._sizeValleyBoard =
                                    source._sizeValleyBoard.Clone() as Vector2;
            destination._defaultSection =
                                    source._defaultSection.Clone() as RoofSection;
            destination._vergeDetailsProperties =
                                    source._vergeDetailsProperties.Clone() as VergeDetailsProperties;
            // The kerf depth goes through its property; the divide type is a plain value copy.
            destination.DefaultKerfDepth = source.DefaultKerfDepth;
            destination._defaultRafterDivideType = source._defaultRafterDivideType;
            
            destination._claddingProperties =
                                    source._claddingProperties.Clone() as RoofCladdingProperties;
            // Transform values are copied into the destination's existing list, so
            // destination._trans3DColl must not be null. Every constructor creates it before any
            // copy.
            destination._trans3DColl.CopyValuesFrom(source._trans3DColl);
        }

        //==============================================
        public override void CopyValuesTo(CyDialogData destination)
        {
            // A null destination throws, and copying to itself does nothing. A destination of any
            // other CyDialogData type is ignored entirely, base values included. Otherwise base
            // values are copied first, then this class's own.
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }

            RoofStyleBaseProperties roofStyleBaseDestination =
                                      destination as RoofStyleBaseProperties;
            if (roofStyleBaseDestination == null)
            {
                return;
            }

            base.CopyValuesTo(destination);
            CyCopyValuesTo(roofStyleBaseDestination, this);
        }

        //==============================================
        public override void CopyValuesFrom(CyDialogData source)
        {
            // Mirrors CopyValuesTo, with the same null, self and type checks, and copies base
            // values before this class's own.
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            if (source == this)
            {
                return;
            }

            RoofStyleBaseProperties roofStyleBaseSource =
                                      source as RoofStyleBaseProperties;
            if (roofStyleBaseSource == null)
            {
                return;
            }

            base.CopyValuesFrom(source);
            CyCopyValuesTo(this, roofStyleBaseSource);
        }

        //==============================================
        internal virtual void Preview3D_ObjectClicked(
                                    object sender, IObjectPickedEventArgs e)
        {
        }

        //==============================================
        internal virtual void Preview3D_ObjectPicked(
                                    object sender, IObjectPickedEventArgs e)
        {
        }

        //==============================================
        public bool ShowRoofStructure
        {
            // The getter and setter use the static field, so the value is shared by every roof
            // style instance. The same holds for the other four Show properties.
            get { return _showRoofStructure; }
            set { _showRoofStructure = value; }
        }

        //==============================================
        public bool ShowCladdingDetails
        {
            get { return _showCladdingDetails; }
            set { _showCladdingDetails = value; }
        }

        //==============================================
        public bool ShowInternalCladding
        {
            get { return _showInternalCladding; }
            set { _showInternalCladding = value; }
        }

        //==============================================
        public bool ShowPrincipalCornice
        {
            get { return _showPrincipalCornice; }
            set { _showPrincipalCornice = value; }
        }

        //==============================================
        public bool ShowSchematically
        {
            get { return _showSchematically; }
            set { _showSchematically = value; }
        }

        //==============================================
        public virtual RoofSectionList RoofSections
        {
            // Returns the live list, not a copy. GetSections, GetSurfaces, AdaptRoofSections and
            // SetRafterKervDepth all read sections through this virtual property.
            get
            {
                return _roofSections;
            }
        }

        //==============================================
        public RoofCladdingProperties CladdingProps
        {
            get { return _claddingProperties; }
            set { _claddingProperties = value; }
        }

        //==============================================
        public double DefaultKerfDepth
        {
            get { return _kerfDepth; }
            set { _kerfDepth = value; }
        }

        //==============================================
        public int DefaultRafterDivideType
        {
            // This value is copied by CyCopyValuesTo and serialized, but the dialog defaults
            // neither read nor write it.
            get { return _defaultRafterDivideType; }
            set { _defaultRafterDivideType = value; }
        }

        //==============================================
        public RoofSection DefaultSection
        {
            get { return _defaultSection; }
            set { _defaultSection = value; }
        }

        //==============================================
        public RoofCrease DefaultCrease
        {
            get
            {
                // Returns the first crease of the current default section and throws if that
                // section has none. ReadDefaults and WriteDefaults both go through here.
                return DefaultSection.RoofCreases[0];
            }
        }

        //==============================================
        public VergeDetailsProperties DefaultVergeProps
        {
            // This property is read-only, but CyCopyValuesFrom replaces the field with a clone. A
            // reference taken earlier stops matching this instance after a copy.
            get { return _vergeDetailsProperties; }
        }

        //==============================================
        public Vector2 SizeHipValleyRafter
        {
            // Returns the stored object itself, so changing its x or y changes this style. An
            // object passed to the setter stays shared with its caller, and ReadDefaults then
            // changes it for both.
            get { return _sizeHipValleyRafter; }
            set { _sizeHipValleyRafter = value; }
        }

        //==============================================
        public Vector2 SizeValleyBoard
        {
            get { return _sizeValleyBoard; }
            set { _sizeValleyBoard = value; }
        }

        #endregion
    }
}
