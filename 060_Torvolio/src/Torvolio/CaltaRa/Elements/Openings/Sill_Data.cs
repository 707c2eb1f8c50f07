/*
 * Describes the window sills on both sides of an opening and turns them into 3D solids. SillData
 * holds one sill's shape settings: type, thickness, front angle, extensions, texture transform and
 * offset. It loads and saves them as configuration defaults and builds a closed top-view profile
 * for a given niche depth. SillProperties owns one SillData for the inside and one for the
 * outside, plus a material list whose index 0 serves the inside and index 1 the outside. Its
 * CreateSolids reduces the opening contour to an axis for each side, sweeps that side's profile
 * along it, offsets the results through the wall depth, trims them at mitre planes and appends
 * them to the caller's list.
 */
using System;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CaltaRa.Materials;
using System.Runtime.Serialization;

namespace Torvolio.CaltaRa.Elements.Openings
{
    #region SillData

    /// <summary>
    /// Serialized layout version 1 adds TexTransform and PosOffset. Angle is in radians with π/2
    /// meaning a vertical front, and CreateProfile only uses the part above π/2.
    /// </summary>
    [Serializable, ClassVersion(1)]
    public class SillData : CyDialogData, ICyDialogDefaultsProvider
    {

        /// <summary>
        /// The setters do no range checks; CreateProfile uses the values exactly as given.
        /// </summary>
        public double Thickness { get { return m_thickness; } set { m_thickness = value; } }
        public double Angle { get { return m_angle; } set { m_angle = value; } }
        public double ExtendDepth { get { return m_extendDepth; } set { m_extendDepth = value; } }
        public double ExtendRight { get { return m_extendRight; } set { m_extendRight = value; } }
        public double ExtendLeft { get { return m_extendLeft; } set { m_extendLeft = value; } }
        public bool FrontOrthogonalToTop { get { return m_frontOrthogonalToTop; } set { m_frontOrthogonalToTop = value; } }
        public bool BottomUsesAngle { get { return m_bottomUsesAngle; } set { m_bottomUsesAngle = value; } }
        public SillType Type { get { return m_type; } set { m_type = value; } }
        
        /// <summary>
        /// These expose only getters because the objects are created once and kept in readonly
        /// fields, so loading defaults and copying change their contents in place instead of
        /// replacing them.
        /// </summary>
        public Transform3D TextureTransform { get { return m_texTransform; } }
        public Vector3 PositionalOffset { get { return m_posOffset; } }


        #region Constructors / Destructors

        /// <summary>
        /// The values match the Massive/None branch of the typed constructor, but the type is None,
        /// so CreateProfile returns no profile until Type is changed.
        /// </summary>
        public SillData()
        {
            m_type = SillType.None;
            m_thickness = 3 * 0.01;
            m_angle = Math.PI / 2; //Vertical
            m_extendDepth = 3 * 0.01;
            m_extendLeft = 3 * 0.01;
            m_extendRight = 3 * 0.01;
            m_bottomUsesAngle = false;
            m_frontOrthogonalToTop = false;
            DataVersion = 1;
            m_texTransform = new Transform3D();
            m_posOffset = new Vector3();
        }

        /// <summary>
        /// Massive and None share the 0.03 thickness and the vertical angle, while Profile gets
        /// 0.04 and a steeper angle. The remaining fields are set the same way for every type.
        /// </summary>
        public SillData(SillType type)
        {
            m_type = type;

            switch (type)
            {
                case SillType.Massive:
                case SillType.None:
                    {
                        m_thickness = 3*0.01;
                        m_angle = Math.PI / 2; //Vertical
                        break;
                    }
                case SillType.Profile:
                    {
                        m_thickness = 4*0.01;
                        m_angle = 1.6755160819145565; //96DegAngle
                        break;
                    }
            }

            m_extendDepth = 3 * 0.01;
            m_extendLeft = 3 * 0.01;
            m_extendRight = 3 * 0.01;
            m_bottomUsesAngle = false;
            m_frontOrthogonalToTop = false;
            DataVersion = 1;
            m_texTransform = new Transform3D();
            m_posOffset = new Vector3();
        }

        /// <summary>
        /// The transform and offset must exist before DoCopyValuesTo runs, because it copies into
        /// the destination's existing objects instead of assigning new ones.
        /// </summary>
        public SillData(SillData source)
            : base(source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            m_texTransform = new Transform3D();
            m_posOffset = new Vector3();
            source.DoCopyValuesTo(this);
        }

        #endregion

        #region (De)Serilaization

        /// <summary>
        /// Values are read under the same names GetObjectData writes; GetValue throws when a name
        /// is missing, so renaming a key breaks loading of stored data.
        /// </summary>
        protected SillData(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            m_type = (SillType)info.GetValue("Type", typeof(SillType));
            m_thickness = (double)info.GetValue("Thickness", typeof(double));
            m_angle = (double)info.GetValue("Angle", typeof(double));
            m_extendDepth = (double)info.GetValue("ExtendDepth", typeof(double));
            m_extendLeft = (double)info.GetValue("ExtendLeft", typeof(double));
            m_extendRight = (double)info.GetValue("ExtendRight", typeof(double));
            m_bottomUsesAngle = (bool)info.GetValue("BottomUsesAngle", typeof(bool));
            m_frontOrthogonalToTop = (bool)info.GetValue("FrontOrthogonalToTop", typeof(bool));
            // Data stored with a DataVersion below 1 has no TexTransform or PosOffset entries, so
            // fresh objects are created instead of being read.
            if (DataVersion >= 1)
            {
                m_texTransform = (Transform3D)info.GetValue("TexTransform", typeof(Transform3D));
                m_posOffset = (Vector3)info.GetValue("PosOffset", typeof(Vector3));
            }
            else
            {
                m_texTransform = new Transform3D();
                m_posOffset = new Vector3();
            }
        }

        #endregion

        #region CyDialogData Overrides

        /// <summary>
        /// Copying onto itself does nothing and non-SillData destinations are rejected. The base
        /// CopyValuesTo is not called here, so only the fields in DoCopyValuesTo are transferred.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }

            SillData dest = destination as SillData;
            if (dest == null)
            {
                throw new BaseArgumentException("Parameter has not type 'SillData'.", "destination");
            }

            this.DoCopyValuesTo(dest);
        }

        #endregion

        #region ICyDialogDefaultsProvider Members

        /// <summary>
        /// Each option overrides its field only when it is present and non-null; otherwise the
        /// field keeps its current value. Type is not part of the defaults. Returns false only when
        /// no category is given.
        /// </summary>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory cat = eventArgs.ConfigCategory;

            if (cat == null)
            {
                return false;
            }

            //Thickness
            CyConfigOption opt = cat.Options["Thickness"];
            if ((opt != null) && (opt.Value != null))
            {
                this.m_thickness = (double)opt.Value;
            }
            //Angle
            opt = cat.Options["Angle"];
            if ((opt != null) && (opt.Value != null))
            {
                this.m_angle = (double)opt.Value;
            }
            //ExtendDepth
            opt = cat.Options["ExtendDepth"];
            if ((opt != null) && (opt.Value != null))
            {
                this.m_extendDepth = (double)opt.Value;
            }
            //ExtendLeft
            opt = cat.Options["ExtendLeft"];
            if ((opt != null) && (opt.Value != null))
            {
                this.m_extendLeft = (double)opt.Value;
            }
            //ExtendRight
            opt = cat.Options["ExtendRight"];
            if ((opt != null) && (opt.Value != null))
            {
                this.m_extendRight = (double)opt.Value;
            }
            //BottomUsesAngle
            opt = cat.Options["BottomUsesAngle"];
            if ((opt != null) && (opt.Value != null))
            {
                this.m_bottomUsesAngle = (bool)opt.Value;
            }
            //FrontOrthogonalToTop
            opt = cat.Options["FrontOrthogonalToTop"];
            if ((opt != null) && (opt.Value != null))
            {
                this.m_frontOrthogonalToTop = (bool)opt.Value;
            }
            //TextureTransform
            opt = cat.Options["TexTransform"];
            // Unlike the scalar options, a missing texture transform resets to the identity matrix
            // and a missing offset resets to the zero vector, instead of keeping the current
            // value.
            if ((opt != null) && (opt.Value != null))
            {
                this.m_texTransform.Matrix = (Matrix4)opt.Value;
            }
            else
            {
                m_texTransform.Matrix = Matrix4.identityMatrix;
            }
            //PositionalOffset
            opt = cat.Options["PosOffset"];
            if ((opt != null) && (opt.Value != null))
            {
                this.m_posOffset.CopyValuesFrom((Vector3)opt.Value);
            }
            else
            {
                m_posOffset.CopyValuesFrom(Vector3.zeroVector);
            }
            return true;
        }

        /// <summary>
        /// Writes the same keys ReadDefaults reads, passing true to the option indexer. It returns
        /// what PersistChanges reports, so each call persists the configuration on its own.
        /// </summary>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory cat = eventArgs.ConfigCategory;

            if (cat == null)
            {
                return false;
            }

            //Thickness
            CyConfigOption opt = cat.Options["Thickness", true];
            if (opt != null)
            {
                opt.Value = this.m_thickness;
            }
            //Angle
            opt = cat.Options["Angle", true];
            if (opt != null)
            {
                opt.Value = this.m_angle;
            }
            //ExtendDepth
            opt = cat.Options["ExtendDepth", true];
            if (opt != null)
            {
                opt.Value = this.m_extendDepth;
            }
            //ExtendLeft
            opt = cat.Options["ExtendLeft", true];
            if (opt != null)
            {
                opt.Value = this.m_extendLeft;
            }
            //ExtendRight
            opt = cat.Options["ExtendRight", true];
            if (opt != null)
            {
                opt.Value = this.m_extendRight;
            }
            //BottomUsesAngle
            opt = cat.Options["BottomUsesAngle", true];
            if (opt != null)
            {
                opt.Value = this.m_bottomUsesAngle;
            }
            //FrontOrthogonalToTop
            opt = cat.Options["FrontOrthogonalToTop", true];
            if (opt != null)
            {
                opt.Value = this.m_frontOrthogonalToTop;
            }
            //TextureTransform
            opt = cat.Options["TexTransform", true];
            if (opt != null)
            {
                opt.Value = this.m_texTransform.Matrix;
            }
            //PositionalOffset
            opt = cat.Options["PosOffset", true];
            if (opt != null)
            {
                opt.Value = this.m_posOffset;
            }
            return cat.Configuration.PersistChanges();
        }

        #endregion

        #region ICloneable Overrides

        public override object Clone()
        {
            return new SillData(this);
        }

        #endregion

        #region ISerializable Overrides

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // DataVersion is set before the base call so the stored version matches the layout
            // written below, which always includes TexTransform and PosOffset.
            DataVersion = 1;
            base.GetObjectData(info, context);
            info.AddValue("Type", m_type);
            info.AddValue("Thickness", m_thickness);
            info.AddValue("Angle", m_angle);
            info.AddValue("ExtendDepth", m_extendDepth);
            info.AddValue("ExtendLeft", m_extendLeft);
            info.AddValue("ExtendRight", m_extendRight);
            info.AddValue("BottomUsesAngle", m_bottomUsesAngle);
            info.AddValue("FrontOrthogonalToTop", m_frontOrthogonalToTop);
            info.AddValue("TexTransform", m_texTransform);
            info.AddValue("PosOffset", m_posOffset);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Creates the profile of the sill looking down from above.
        /// Others methods create the 3D geometry by sweeping this profile along the window elements.
        /// </summary>
        /// <param name="depth">Niche depth of the opening</param>
        /// <returns>Returns the profile from above</returns>
        public Poly3 CreateProfile(double depth)
        {
            // Depths under 0.001 need no sill, and null is also returned for SillType.None, so
            // callers must check for null.
            if (depth < 0.001)
            {
                return null; //NoSillRequired 
            }

            Poly3 profile = null;
            Vector3 vec = new Vector3();
            // deltaAngle is how far the front leans past vertical; angles at or below π/2 clamp to
            // 0 and give a straight front. For the 96° Profile default it is 6°.
            double deltaAngle = Math.Max(m_angle - Math.PI / 2, 0);

            switch (m_type)
            {
                // Example with depth 0.2, thickness 0.03, extendDepth 0.03 and a vertical angle:
                // the points are (0,0), (0.03,0), (0.03,0.23) and, from the else branch, (0,0.23).
                // That is a 0.03 by 0.23 rectangle, with x across the thickness and y along the
                // depth.
                case SillType.Massive:
                    {
                        profile = new Poly3();
                        profile.Closed = true;
                        //P1
                        profile.Points.Add(new Vector3(vec));
                        //P2
                        profile.Points.Add(new Vector3(m_thickness + Util.Tan(deltaAngle) * (depth + m_extendDepth), 0, 0));
                        //P3
                        profile.Points.Add(new Vector3(m_thickness, depth + m_extendDepth, 0));
                        // A slanted bottom is built only for a leaning front with BottomUsesAngle.
                        // ff is the depth lost over the sill thickness. When the front is
                        // orthogonal to the top and ff reaches extendDepth, the corner is cut: P4
                        // becomes (0, depth+extendDepth−ff) and P5 is dropped. Otherwise P4 moves
                        // left by tan(δ)·extendDepth and P5 closes the outline at (0, depth).
                        if (!Util.NearZero(deltaAngle) && m_bottomUsesAngle)                        
                        {
                            //Only needed if angle is bigger than vertical.
                            double ff = Util.Tan(deltaAngle) * m_thickness; //Front Thickness
                            bool cut = false;
                            if (m_frontOrthogonalToTop && ff >= m_extendDepth)
                            {
                                cut = true;
                            }
                            //P4
                            vec.y += depth;
                            vec.y += m_extendDepth;
                            if (m_frontOrthogonalToTop)
                            {
                                vec.y -= ff;
                            }
                            if (!cut)
                            {
                                vec.x -= Util.Tan(deltaAngle) * m_extendDepth;
                            }
                            profile.Points.Add(new Vector3(vec));
                            //P5
                            if (!cut)
                            {
                                profile.Points.Add(new Vector3(0, depth, 0));
                            }
                            
                        }
                        else
                        {
                            // A straight bottom needs one closing point at y = depth +
                            // extendDepth, lowered by tan(δ)·thickness when a leaning front is
                            // orthogonal to the top.
                            vec.y += depth;
                            vec.y += m_extendDepth;
                            if (!Util.NearZero(deltaAngle) && m_frontOrthogonalToTop)
                            {
                                vec.y -= (Util.Tan(deltaAngle) * m_thickness);
                            }
                            profile.Points.Add(new Vector3(vec));
                        }
                        // Points can coincide in this case; for example, with zero thickness and a
                        // vertical front, P3 and P4 are both (0, depth+extendDepth).
                        profile.RemoveDuplicates();
                        break;
                    }
                // Builds a thin L-shaped section. With a vertical angle, depth 0.2, extendDepth
                // 0.03 and thickness 0.04, the points are (0,0), (0.003,0), (0.003,0.2315),
                // (−0.037,0.2315), (−0.037,0.2285), (0,0.2285). That gives a 0.003 leg along the
                // depth and a 0.003 lip across the thickness at its end.
                case SillType.Profile:
                    {
                        profile = new Poly3();
                        profile.Closed = true;
                        //Main Profile
                        //P1
                        vec.x = Util.Tan(deltaAngle) * (depth + m_extendDepth);
                        profile.Points.Add(new Vector3(vec));
                        //P2
                        vec.x += 3 * 0.001 / Util.Cos(deltaAngle);
                        profile.Points.Add(new Vector3(vec));
                        //P3
                        vec.y = depth + m_extendDepth + 1.5 * 0.001;
                        // Shifting x by tan(δ)·y keeps P3 on the same slanted line as P2, so the
                        // outer face of the leg leans with the angle.
                        vec.x -= Util.Tan(deltaAngle)*vec.y;
                        profile.Points.Add(new Vector3(vec));
                        //P4
                        vec.x -= m_thickness;
                        profile.Points.Add(new Vector3(vec));
                        //P5
                        vec.y = depth + m_extendDepth - 1.5 * 0.001;
                        profile.Points.Add(new Vector3(vec));
                        //P6
                        vec.x = Util.Tan(deltaAngle) * (depth + m_extendDepth);
                        // P6 lies on the inner slanted face through P1, with x =
                        // tan(δ)·(depth+extendDepth−y); at P5's height that is tan(δ)·0.0015.
                        vec.x -= Util.Tan(deltaAngle) * vec.y;

                        profile.Points.Add(new Vector3(vec));

                        break;
                    }

                case SillType.None:
                    {
                        break;
                    }
            }

            return profile;
        }

        #endregion

        #region private Methods
        /// <summary>
        /// Scalar fields are assigned directly, while the transform and offset are written into the
        /// destination's existing objects through CopyValuesTo instead of by reference assignment.
        /// </summary>
        private void DoCopyValuesTo(SillData destination)
        {
            destination.m_type = this.m_type;
            destination.m_thickness = this.m_thickness;
            destination.m_angle = this.m_angle;
            destination.m_extendDepth = this.m_extendDepth;
            destination.m_extendLeft = this.m_extendLeft;
            destination.m_extendRight = this.m_extendRight;
            destination.m_bottomUsesAngle = this.m_bottomUsesAngle;
            destination.m_frontOrthogonalToTop = this.m_frontOrthogonalToTop;
            this.m_texTransform.CopyValuesTo(destination.m_texTransform);
            this.m_posOffset.CopyValuesTo(destination.m_posOffset);
        }

        #endregion
        
        #region private Const

         /// <summary>
        /// New Profile smallest Depth 1mm
        /// </summary>
        private const double m_minDepth = 0.001;
        /// <summary>
        /// Profile Sill Depth 3mm
        /// </summary>
        private const double m_profileSize = 0.003;
        
        #endregion      
  
        #region private Members
        private SillType m_type;
        private double m_thickness;
        private double m_angle;
        private double m_extendDepth;
        private double m_extendLeft;
        private double m_extendRight;
        private bool m_bottomUsesAngle;
        private bool m_frontOrthogonalToTop;
        /// <summary>
        /// Readonly: both objects are assigned only in constructors, and all other code changes
        /// their contents.
        /// </summary>
        private readonly Transform3D m_texTransform;
        private readonly Vector3 m_posOffset;

        #endregion

    } // ENDCLASS SillData
    #endregion

    #region SillProperties
    /// <summary>
    /// Owns the inside and outside SillData and the two sill materials, and turns them into solids
    /// for an opening.
    /// </summary>
    [Serializable]
    public class SillProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewUpdater
    {
        #region Construction/Destruction
        /// <summary>
        /// The inside starts as a Massive sill and the outside as a Profile sill.
        /// </summary>
        public SillProperties(Type baseObjectType, int subType) : base(baseObjectType, subType)
        {
            inside = new SillData(SillType.Massive);
            outside = new SillData(SillType.Profile);
        }

        public SillProperties(SillProperties source) : base(source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            // Each side gets its own new SillData built from the source's data.
            inside = new SillData(source.inside);
            outside = new SillData(source.outside);
        }

        #endregion

        #region (De)Serilaization
        protected SillProperties(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            inside = (SillData)info.GetValue("Inside", typeof(SillData));
            outside = (SillData)info.GetValue("Outside", typeof(SillData));
        }

        #endregion

        #region CyDialogData Overrides

        /// <summary>
        /// Base values are copied first; then each SillData copies into the destination's existing
        /// inside and outside objects.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }

            SillProperties dest = destination as SillProperties;
            if (dest == null)
            {
                throw new BaseArgumentException("Parameter has not type 'SillProperties'.", "destination");
            }

            base.CopyValuesTo(destination);
            inside.CopyValuesTo(dest.inside);
            outside.CopyValuesTo(dest.outside);
        }

        #endregion	

        #region ICyDialogDefaultsProvider Members

        /// <summary>
        /// Each side reads from its own "Inside" or "Outside" sub-category.
        /// eventArgs.ConfigCategory is switched to that sub-category and not set back, so after the
        /// call it refers to the last sub-category found. Returns true even when no category was
        /// given.
        /// </summary>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory cat = eventArgs.ConfigCategory;

            //Inside
            if (cat != null)
            {
                CyConfigCategory subCat = cat.Categories["Inside", false];
                if (subCat != null)
                {
                    eventArgs.ConfigCategory = subCat;
                    inside.ReadDefaults(eventArgs);
                }
                
                //Outside
                subCat = cat.Categories["Outside", false];
                if (subCat != null)
                {
                    eventArgs.ConfigCategory = subCat;
                    outside.ReadDefaults(eventArgs);
                }
            }
            // Materials are looked up only when the list is empty, by this type's description with
            // keys (0,0) for the inside and (0,1) for the outside, matching what WriteDefaults
            // stores.
            if (this.Materials.Count == 0)
            {
                AECMaterial insideMaterial = AECManager.UserMaterials[this.UniqueTypeDescription, 0, 0];
                if (insideMaterial != null)
                {
                    this.Materials.Add(insideMaterial);
                }

                AECMaterial outsideMaterial = AECManager.UserMaterials[this.UniqueTypeDescription, 0, 1];
                if (outsideMaterial != null)
                {
                    this.Materials.Add(outsideMaterial);
                }
            }

            // create default materials if none found
            if (this.Materials.Count == 0)
            {
                this.CreateDefaultMaterials();
            }
            return true;
        }

        /// <summary>
        /// Stores each side under an "Inside" or "Outside" sub-category and materials 0 and 1 under
        /// keys (0,0) and (0,1). It returns true whatever the sub-writes report, and each
        /// SillData.WriteDefaults persists the configuration itself.
        /// </summary>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory cat = eventArgs.ConfigCategory;

            if (cat == null)
            {
                return false;
            }

            //Inside
            CyConfigCategory subCat = cat.Categories["Inside", true];
            if (subCat != null)
            {
                eventArgs.ConfigCategory = subCat;
                inside.WriteDefaults(eventArgs);
            }
            //Outside
            subCat = cat.Categories["Outside", true];
            if (subCat != null)
            {
                eventArgs.ConfigCategory = subCat;
                outside.WriteDefaults(eventArgs);
            }
            if (this.Materials.Count > 0)
            {
                AECManager.UserMaterials.Add(new AECMaterialContainerElement(this.UniqueTypeDescription, 0, 0, this.Materials[0] as AECMaterial));
            }
            if (this.Materials.Count > 1)
            {
                AECManager.UserMaterials.Add(new AECMaterialContainerElement(this.UniqueTypeDescription, 0, 1, this.Materials[1] as AECMaterial));
            }
            // The user material store is written once, after both entries are added, and only when
            // at least one material exists.
            if (this.Materials.Count > 0)
            {
                AECManager.UserMaterials.Write();
            }
            return true;
        }
        #endregion
        
        #region ICyDialogPageProvider Members
        /// <summary>
        /// Adds no pages itself; the adding and then the added event receive the same args object.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

            FireAddingDialogPages(eventArgs);

            FireAddedDialogPages(eventArgs);

            return true;
        }

        #endregion

        #region ICyDialogPreviewUpdater Members
        /// <summary>
        /// Implementation of Interface ICyDialogPreviewUpdater
        /// </summary>
        public ICyDialogPreviewProvider PreviewProvider
        {
            get { return m_PreviewProvider; }
            set { m_PreviewProvider = value; }
        }

        /// <summary>
        /// Implementation of Interface ICyDialogPreviewUpdater
        /// </summary>
        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            // Nothing happens unless a provider with a 3D view and a preview object exists and
            // that object is an AECElement. In that case the element takes this data, and the
            // scene is cleared, given the element's new visualization and refreshed, in that
            // order.
            if ((m_PreviewProvider != null) && (m_PreviewProvider.Preview3D != null) && (m_PreviewProvider.PreviewObject != null))
            {
                AECElement element = m_PreviewProvider.PreviewObject as AECElement;
                if (element == null)
                {
                    return;
                }
                element.ApplyDataToObject(this, eventArgs);

                m_PreviewProvider.Preview3D.Scene.ClearScene();
                m_PreviewProvider.Preview3D.Scene.AddObject(element.GetVisualizationObject());
                m_PreviewProvider.Preview3D.Refresh();
            }
            return;
        }
        #endregion

        #region ICloneable Overrides

        public override object Clone()
        {
            return new SillProperties(this);
        }

        #endregion

        #region ISerializable Overrides

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("Inside", inside);
            info.AddValue("Outside", outside);
        }

        #endregion

        #region Wrapper

        [AssignableProperty(typeof(ResourceHelper), "strSillInside", AssignablePropertyType.Node)]
        public SillData Inside
        {
            get { return inside; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strSillOutside", AssignablePropertyType.Node)]
        public SillData Outside
        {
            get { return outside; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMaterialInside", AssignablePropertyType.CyMaterial)]
        public IAECMaterial InsideMaterial
        {
            get
            {
                // Falls back to AECMaterial.Default when the list is empty; OutsideMaterial does
                // the same when the list has fewer than two entries.
                if (this.Materials.Count > 0)
                {
                    return (IAECMaterial)this.Materials[0];
                }
                return AECMaterial.Default;
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strMaterialOutside", AssignablePropertyType.CyMaterial)]
        public IAECMaterial OutsideMaterial
        {
            get 
            {
                if (this.Materials.Count > 1)
                {
                    return (IAECMaterial)this.Materials[1];
                }
                return AECMaterial.Default;
            }
        }

        #endregion

        #region Methods
        /// <summary>
        /// Replaces any existing materials. Their visualization materials are disposed before the
        /// list is cleared, then the inside and outside defaults are added in that order, so they
        /// land at index 0 and 1 when both are created.
        /// </summary>
        public override void CreateDefaultMaterials()
        {

            if (this.Materials.Count > 0)
            {
                this.Materials.DisposeVisuMaterials();
                this.Materials.Clear();
            }
            AECMaterial insideMaterial = (AECMaterial)AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatSillInside"), false, true);
            if (insideMaterial != null)
            {
                this.Materials.Add(insideMaterial);
            }
            AECMaterial outsideMaterial = (AECMaterial)AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatSillOutside"), false, true);
            if (outsideMaterial != null)
            {
                this.Materials.Add(outsideMaterial);
            }
        }

        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();

            // create default materials when none were reconstructed
            if (this.Materials.Count == 0)
            {
                // Materials are created only when none were reconstructed and at least one sill is
                // not None; their visualization materials are instantiated right away.
                if (inside.Type != SillType.None || outside.Type != SillType.None)
                {
                    this.CreateDefaultMaterials();
                    this.Materials.InstantiateVisuMaterials(true);
                }
            }
        }

        /// <summary>
        /// Builds up to two solids and appends them to solids, outer first; nothing is added when
        /// both sills are None. insideMatID and outsideMatID are used for every face of the
        /// respective sweep.
        /// </summary>
        public void CreateSolids(CySolid.Collections.SolidCollList solids, BaseOpening opening, BaseOpeningProperties openingProps, BaseOpeningElementContour elementContour, int insideMatID, int outsideMatID)
        {
            // validate
            if (solids == null)
            {
                throw new BaseArgumentNullException("solids");
            }
            if (opening == null)
            {
                throw new BaseArgumentNullException("opening");
            }
            if (openingProps == null)
            {
                throw new BaseArgumentNullException("openingProps");
            }
            if (elementContour == null)
            {
                throw new BaseArgumentNullException("elementContour");
            }
            if (inside.Type == SillType.None && outside.Type == SillType.None)
            {
                return;
            }

            // common variables

            BaseOpeningElementContour elementContourShape = (BaseOpeningElementContour)elementContour.Clone();
            // The contour is cloned first so that scaling it to the opening's width and height
            // leaves the caller's contour untouched.
            elementContourShape.ScaleTo(opening.Width, opening.Height);
                 
            Poly2 polyInner = elementContourShape.GetPolygon();
            // Counter-clockwise winding is required by AdjustContourForSill, which picks edges by
            // their x direction.
            polyInner.Winding = Util.WindingRule.CounterClockwise;
            if (!Util.NearZero(opening.RefNormalRotation))
            {
                polyInner.Rotate(opening.RefNormalRotation);
            }
            // polyOuter copies the contour before any adjustment, so both sides start from the
            // same shape and are then extended by their own sill's ExtendRight and ExtendLeft.
            Poly2 polyOuter = new Poly2(polyInner);

            // Profiles
            this.AdjustContourForSill(polyInner, true);
            // A rabbet trims the axis of one side by RabbetRight and RabbetLeft: an outside rabbet
            // trims the inner axis, an inside rabbet the outer one.
            if (openingProps.RabbetType == RabbetType.Outside)
            {
                polyInner.Extend(-openingProps.RabbetRight, -openingProps.RabbetLeft);
            }

            this.AdjustContourForSill(polyOuter, false);
            if (openingProps.RabbetType == RabbetType.Inside)
            {
                polyOuter.Extend(-openingProps.RabbetRight, -openingProps.RabbetLeft);
            }

            // Poly3
            Poly3 axisInner = polyInner.Raise(Util.AxisType.Y, Plane.planeXZ);
            // Each axis is left open so the sweep follows its edge without closing back to the
            // start.
            axisInner.Closed = false;
            Poly3 axisOuter = polyOuter.Raise(Util.AxisType.Y, Plane.planeXZ);
            axisOuter.Closed = false;

            // Extend
            if (openingProps.MitreInfoLeft != null)
            {
                // With a left mitre both axes are lengthened through Extend(0,1), and with a right
                // mitre through Extend(1,0); the mitre planes below trim the excess.
                // Rect2ExtendRight does nothing unless the axis has exactly one edge.
                Rect2ExtendRight(axisInner, 0, 1);
                Rect2ExtendRight(axisOuter, 0, 1);
            }
            if (openingProps.MitreInfoRight != null)
            {
                Rect2ExtendRight(axisInner, 1, 0);
                Rect2ExtendRight(axisOuter, 1, 0);
            }

            // Solids

            // Outside
            Solid solidOuter = null;
            // The outer sill uses the outside niche depth (false) and the inner sill the inside
            // one (true). A null profile, for SillType.None or a depth under 0.001, skips that
            // solid.
            Poly3 profileOuter = this.outside.CreateProfile(opening.GetNicheDepth(false));
            if (profileOuter != null)
            {
                solidOuter = new Solid();
                profileOuter.Rotate(Vector3.zeroVector, Vector3.unitZ, Math.PI); //Vector3 is global; Sweep need profile with Y from/to Vectorline, when profile be driven inside of 3D model
                solidOuter.Sweep(profileOuter, axisOuter, outsideMatID, outsideMatID, outsideMatID, outsideMatID);
                // Moves the outer solid along y to half the parent depth minus the rabbet depth.
                solidOuter.Translate(0.0, (0.5 * opening.ParentDepth - openingProps.RabbetDepth), 0.0);
            }

            // Inside
            Solid solidInner = null;
            double nichtDepth = opening.GetNicheDepth(true);
            Poly3 profileInner = this.inside.CreateProfile(nichtDepth);           
            if (profileInner != null)
            {
                solidInner = new Solid();
                // The bounding box is taken before mirroring so that any negative minimum can be
                // restored after the mirrored profile is moved to the origin. For a profile with
                // minimum x −0.037, mirroring in y leaves x unchanged, so the x shift is 0.037 −
                // 0.037 = 0 and only y is normalised.
                BBox3 bBox = profileInner.GetBBox();
                Vector3 moveVector = profileInner.GetCenter();
                Matrix4 mirror = Matrix4.Mirror(new Plane(Vector3.unitY, moveVector));
                profileInner.Transform(mirror); //For direction and Angle of Extend (Right, Left)
                profileInner.Revert(); //Look's right, when profile be driven outside of 3D model
                
                // Check BBox.min, if BBox to move normal values   
                Vector3 newBBoxVector = -profileInner.GetBBox().min;
                if (bBox.min.x < 0)
                {
                    newBBoxVector.x += bBox.min.x;
                }
                if (bBox.min.y < 0)
                {
                    newBBoxVector.y += bBox.min.y;
                }
                profileInner.Translate(newBBoxVector);
                
                profileInner.Rotate(Vector3.zeroVector, Vector3.unitZ, Math.PI); //Vector3 is global; Sweep need profile with Y from/to Vectorline, when profile be driven inside of the 3D model

                solidInner.Sweep(profileInner, axisInner, insideMatID, insideMatID, insideMatID, insideMatID);
                // Beyond the outer offset, the inner solid is moved further along y by the element
                // thickness, the inside niche depth and the inside sill's ExtendDepth.
                solidInner.Translate(0.0, (0.5 * opening.ParentDepth - openingProps.RabbetDepth - elementContour.ElementThickness - nichtDepth - ((SillData)inside).ExtendDepth), 0.0);
            }

            // Mitre
            Line2 axis = null;
            // The mitre axis is computed only when at least one side has a mitre; its p1 positions
            // the left plane and its p2 the right one.
            if(openingProps.MitreInfoLeft != null || openingProps.MitreInfoRight != null)
            {
                axis = Wall.WallMitreInfo.GetAxisWithMitre(openingProps.MitreInfoLeft, openingProps.MitreInfoRight, opening.Width, opening.ParentDepth, openingProps.RabbetDepth);
            }

            // Left
            if (openingProps.MitreInfoLeft != null && axis != null)
            {
                Wall.WallMitreInfo wMiter = new Wall.WallMitreInfo(openingProps.MitreInfoLeft);
                wMiter.PosAxis.CopyValuesFrom(Vector3.zeroVector);
                wMiter.PosAxis.x = axis.p1.x;
                wMiter.PosAxis.y = axis.p1.y;
                Plane mitreplane = wMiter.CreateMitrePlane(true);
                
                // Both solids are cut by the same plane; CutSolid skips null solids and keeps the
                // original when the plane misses it.
                CutSolid(ref solidInner, mitreplane);
                CutSolid(ref solidOuter, mitreplane);
            }

            // Right
            if (openingProps.MitreInfoRight != null && axis != null)
            {
                Wall.WallMitreInfo wMiter = new Wall.WallMitreInfo(openingProps.MitreInfoRight);
                wMiter.PosAxis.CopyValuesFrom(Vector3.zeroVector);
                wMiter.PosAxis.x = axis.p2.x;
                wMiter.PosAxis.y = axis.p2.y;
                Plane mitreplane = wMiter.CreateMitrePlane(false);

                CutSolid(ref solidInner, mitreplane);
                CutSolid(ref solidOuter, mitreplane);
            }

            // Texture transforms
            if (solidOuter != null)
            {
                // The texture matrix is built from the first two axis points, so each axis must
                // keep at least two points.
                solidOuter.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(axisOuter.Points[0], axisOuter.Points[1]);
                solids.Add(solidOuter);
            }

            if (solidInner != null)
            {
                solidInner.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(axisInner.Points[0], axisInner.Points[1]);
                solids.Add(solidInner);
            }
        }

        #region Private methods
        
        /// <summary>
        /// Keeps only the edges whose x decreases from p1 to p2, rebuilds the polygon from them,
        /// then extends it by this side's ExtendRight and ExtendLeft. For the counter-clockwise
        /// rectangle (0,0),(1,0),(1,1),(0,1), only the edge (1,1)→(0,1) has dx &lt; 0, so the
        /// polygon becomes that one edge. With no such edge the polygon stays as it was,
        /// unextended.
        /// </summary>
        private void AdjustContourForSill(Poly2 polyInner, bool isInside)
        {
            #region Make Rectangle with normal 2D values, when has Extend 3D values (Right, Left)

            if (polyInner.EdgeCount < 1)
            {
                return;
            }

            Line2List lines = polyInner.GetEdges(); //Fit Profile, because the profile is scaled to window normal and thikness. When the contour be greater than window normal
            Line2List isRectangle = new Line2List();
            for (int i = 0; i < lines.Count; i++)
            {
                if (((lines[i].p2.x - lines[i].p1.x) < 0)) 
                {
                    isRectangle.Add(lines[i]);
                }
            }
            Poly2 poly = new Poly2(isRectangle);
            if (poly.EdgeCount > 0)
            {
                polyInner.CopyValuesFrom(poly); 
                if (isInside)
                {
                    polyInner.Extend(((SillData)inside).ExtendRight, ((SillData)inside).ExtendLeft);
                }
                else
                {
                    polyInner.Extend(((SillData)outside).ExtendRight, ((SillData)outside).ExtendLeft);
                }
            }
            #endregion
        }

        /// <summary>
        /// Acts only on a polyline with exactly one edge: the edge is lengthened through
        /// Line3.Extend(length1, length2) and written back into the first two points.
        /// </summary>
        private static void Rect2ExtendRight(Poly3 poly, double length1, double length2)
        {
            if (poly.EdgeCount != 1)
            {
                return;
            }

            Line3 line = poly.GetEdge(0);

            line.Extend(length1, length2);

            poly.Points[0].CopyValuesFrom(line.p1);
            poly.Points[1].CopyValuesFrom(line.p2);
        }

        /// <summary>
        /// Splits the solid by the plane and keeps part B; part A is always discarded, so which
        /// side survives depends on the plane's orientation. A null solid is left as it is.
        /// </summary>
        private static void CutSolid(ref Solid solid, Plane cutPlane)
        {
            if(solid == null)
            {
                return;
            }

            // The copy must be made before Split and Dispose, because it is the only way to
            // restore the solid when part B comes back empty.
            Solid solidToBeCut = new Solid(solid);
            Solid solidA = new Solid();
            Solid solidB = new Solid();
            solid.Split(cutPlane, solidA, solidB, -1);
            solid.Dispose();
            solidA.Dispose();

            if (!solidB.IsEmpty)
            {	// cut successfully
                solidToBeCut.Dispose();
                solid = solidB;
            }
            else	// does not intersect
            {	// undo
                solidB.Dispose();
                solid = solidToBeCut;
            }
        }

        #endregion private methods

        #region private Members

        /// <summary>
        /// Sill Data inside of Space
        /// </summary>
        protected SillData inside;
        /// <summary>
        /// Sill Data outside of Space
        /// </summary>
        protected SillData outside;
        
        /// <summary>
        /// UpdatePreviewObject does nothing while this is null.
        /// </summary>
        private ICyDialogPreviewProvider m_PreviewProvider;
 
        #endregion

        #endregion
    } // ENDCLASS SillProperties

    #endregion
} // ENDNAMESPACE
