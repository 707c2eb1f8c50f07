/*
 * Holds the profile of a steel girder (series, size, width and height) together with its surface
 * materials. The values travel in three ways: binary serialization under fixed keys, the
 * CopyValuesFrom/CopyValuesTo pair that copies the base data first and then the four fields
 * through InnerCopy, and ReadDefaults/WriteDefaults, which store series, size and the first
 * material in a configuration category and the user material store. GetCrosssectionInfo maps the
 * offset of the first solid's origin to one of nine reference points of the section rectangle.
 * Width and Height are overwritten by BaseSteelGirder.ChangeCrossSection from the section polygon.
 */
using System;
using System.Text;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Configuration;
using System.Drawing.Design;
using Infragistics.Win;
using Torvolio.CyGUI.Base;
using Torvolio.Preview;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Materials;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.SteelWork;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace FenviVan.MelvaTix.Elements.Beams
{
    [Serializable]
    public class BaseSteelGirderProperties : AECNcNodeElementProperties, ICyDialogPageProvider,
        ICyDialogDefaultsProvider
    {
        #region constructors

        /// <summary>
        /// Konstruktor zum Festlegen des 
        /// Objekttyps und somit auch der Preview-Parameter.
        /// </summary>
        /// <param name="baseObjectType">Typ des Objekttyps</param>
        public BaseSteelGirderProperties(Type baseObjectType, int subType,
            bool createDefaultMaterials)
            : base(baseObjectType, subType, createDefaultMaterials)
        {
            // Default materials are created here only on request; ReadDefaults may still create
            // them later if no material is present by then.
            if (createDefaultMaterials)
            {
                this.CreateDefaultMaterials();
            }
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source"></param>
        public BaseSteelGirderProperties(BaseSteelGirderProperties source)
            : base(source)
        {
            // Copies the base data and the four profile fields; a copy from the object itself is a
            // no-op.
            this.CopyValuesFrom(source);
            if (source.Parent != null)
            {
                // When the source belongs to a girder, that girder's Bough is cloned with
                // Clone(null) and assigned to this object's Parent, so this object's Parent has to
                // be a BaseSteelGirder in that case.
                BaseSteelGirder bStdGirder1 = source.Parent as BaseSteelGirder;
                if (bStdGirder1!=null)
                {
                    (this.Parent as BaseSteelGirder).Bough =
                        (bStdGirder1 as BaseSteelGirder).Bough.Clone(null) as NcNode;
                }
            }
        }

        #endregion

        #region serialization

        protected BaseSteelGirderProperties(SerializationInfo a, StreamingContext b)
            :
            base(a, b)
        {
            // The keys and their letter case must match GetObjectData exactly; none of the four
            // values has a fallback, so a stream that lacks any of them cannot be read.
            this.aecSeries = (string)a.GetValue("Series", typeof(string));
            this.aecSize = (string)a.GetValue("Size", typeof(string));
            this.aecWidth = (double)a.GetValue("width", typeof(double));
            this.aecHeight = (double)a.GetValue("height", typeof(double));
        }


        public override void GetObjectData(SerializationInfo info,
            StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("Series", this.aecSeries);
            info.AddValue("Size", this.aecSize);
            info.AddValue("width", this.aecWidth);
            info.AddValue("height", this.aecHeight);
        }
        #endregion

        #region conversion

        /// <summary>
        /// Duplicate current object.
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            return new BaseSteelGirderProperties(this);
        }


        /// <summary>
        /// Copy all attributes from specified object.
        /// </summary>
        static private void InnerCopy(BaseSteelGirderProperties a, 
            BaseSteelGirderProperties b)
        {
            // The first argument is the target: CopyValuesTo passes the other object first and
            // CopyValuesFrom passes this object first.
            a.aecSeries = b.aecSeries;
            a.aecSize = b.aecSize;
            a.aecHeight = b.aecHeight;
            a.aecWidth = b.aecWidth;
        }

        /// <summary>
        /// Copy all settings to the specified object.
        /// </summary>
        /// <param name="destination">Destination this object copies to.</param>
        /// <exception cref="BaseArgumentNullException">Destination parameter is
        /// null reference.</exception>
        /// <exception cref="BaseArgumentException">Destination parameter has not
        /// BaseSteelGirderProperties type.</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // A null target throws, this object as target is a no-op, and a target of another type
            // throws before anything is copied.
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            // Comparing reference is suitable because it is faster than
            // comparing deeply objects.
            if (destination == this)
            {
                // This has to be returned in order to avoid unlimited recursion.
                // ReSharper disable once RedundantJumpStatement
                return;
            }

            BaseSteelGirderProperties otherProps = destination as BaseSteelGirderProperties;
            if (otherProps == null)
            {
                throw new BaseArgumentException("Parameter has not type " +
                "'BaseSteelGirderProperties'.", "destination");
            }

            // copy CyDialogData properties.
            base.CopyValuesTo(destination);

            // Copy own properties here.
            InnerCopy(otherProps, this);
        }

        /// <summary>
        /// Copy all settings from the specified object.
        /// </summary>
        /// <param name="source">Source the properties are copied from.</param>
        /// <exception cref="BaseArgumentNullException">Source parameter is null
        /// reference.</exception>
        /// <exception cref="BaseArgumentException">Source parameter has not
        /// 'BaseSteelGirderProperties' type.</exception>
        public override void CopyValuesFrom(CyDialogData source)
        {
            // The same checks in the other direction: null throws, the object itself is a no-op,
            // and a wrong type throws before the base data is copied.
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            // Comparing references is suitable because it is much faster than
            // comparing deeply objects.
            if (source == this)
            {
                // This has to be returned in order to avoid unlimited recursion.
                // ReSharper disable once RedundantJumpStatement
                return;
            }

            BaseSteelGirderProperties otherProps = source as BaseSteelGirderProperties;
            if (otherProps == null)
            {
                throw new BaseArgumentException("Parameter has not type " +
                    "'BaseSteelGirderProperties'.", "source");
            }

            // copy CyDialogData properties.
            base.CopyValuesFrom(source);

            // Copy own properties here.
            InnerCopy(this, otherProps);
        }

        #endregion

        #region dialog pages

        /// <summary>
        /// Adds the object's dialog pages to the specified
        /// ICyPropertyBrowserPageCollection.
        /// </summary>
        /// <param name="args">The arguments used to collect dialog pages.</param>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
            this.FireAddingDialogPages(eventArgs);
            this.FireAddedDialogPages(eventArgs);
            return true;
        }


        #endregion // dialog pages
        /// <summary>
        /// Defaults used until a copy, deserialization or ReadDefaults replaces them; width and
        /// height are in the same units as the section polygon's bounding box.
        /// </summary>
        private string aecSeries = "HEA";
        private string aecSize = "100";
        private double aecWidth = 0.100;
        private double aecHeight = 0.09600;

        private void aecPreview_PreviewBegin(object sender, IObjectPickedEventArgs e)
        {

        }

        private void aecPreview_PreviewEnd(object sender, IObjectPickedEventArgs e)
        {

        }
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // The base defaults are read first; the result of that call does not affect the value
            // returned here.
            base.ReadDefaults(eventArgs);

            bool success = true;
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category != null)
            {
                CyConfigOption cnfOpt = category.Options["Series"];
                if (cnfOpt != null && cnfOpt.Value != null)
                {
                    this.aecSeries = (string)cnfOpt.Value;
                }
                else
                {
                    // A missing or empty Series option falls back to "HEA", and a missing Size
                    // option falls back to "96x100".
                    this.aecSeries = "HEA";
                }
                cnfOpt = category.Options["Size"];
                if (cnfOpt != null && cnfOpt.Value != null)
                {
                    this.aecSize = (string)cnfOpt.Value;
                }
                else
                {
                    this.aecSize = "96x100";
                }
                // read steel surface materials

                AECMaterial mat =
                    AECManager.UserMaterials[category.ItemName,
                    this.BaseObjectSubType, (int)0];
                // If no user material is stored for this item name and subtype, a default steel
                // material is added next to any existing materials; a stored material instead
                // replaces all existing ones after their visualization materials are disposed.
                if (mat == null)
                {
                    mat = AECManager.MaterialDatabase.CreateMaterial(
                        AECManager.MaterialDatabase.GetDefaultMaterialName(
                        "aecMatSteel"), false, true);
                    this.materials.Add(mat);
                }
                else
                {
                    if (this.materials.Count > 0)
                    {
                        this.materials.DisposeVisuMaterials();
                        this.materials.Clear();
                    }
                    this.materials.Add(mat);
                }
            }
            else
            {
                success = false;
            }

            // Ensures at least one material after reading, also when the category is missing and
            // false is returned.
            if (this.materials.Count == 0)
            {
                this.CreateDefaultMaterials();
            }
            
            return success;
        }

        
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.WriteDefaults(eventArgs);

            bool success = true;
            
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category != null)
            {
                // write steel girder type

                CyConfigOption cnfOpt = category.Options["Series", true];
                // Series and size are written whether or not the options already held a value.
                if (cnfOpt != null)
                {
                    // Series and size are written as plain strings, in the form ReadDefaults reads
                    // them back.
                    cnfOpt.Value = this.aecSeries;
                }

                cnfOpt = category.Options["Size", true];
                if (cnfOpt != null)
                {
                    cnfOpt.Value = this.aecSize;
                }

                // Stores only the first material under the item name, subtype and 0 used by
                // ReadDefaults, so at least one material must exist when this runs.
                AECManager.UserMaterials.Add(
                    new AECMaterialContainerElement(
                    category.ItemName, this.BaseObjectSubType,
                    (int)0, this.materials[0] as AECMaterial));

                AECManager.UserMaterials.Write();
            }
            else
            {
                success = false;
            }
            
            return success;
        }

        public override bool GetCrosssectionInfo(out int refPoint, out Matrix34 localAxisMatrix)
        {
            refPoint = -1;
            localAxisMatrix = null;
            try
            {
                SolidPolyAlongSpline poly = this.Bough.Solids[0]
                    as SolidPolyAlongSpline;
                if (poly != null)
                {
                    // The 0.0001 tolerance is in section units; with the default size (width
                    // 0.100, height 0.096) the half sizes are 0.05 and 0.048, and an origin of y =
                    // 0.05, z = -0.048 gives reference point 1.
                    double eps = 0.0001;
                    Vector3 origin = poly.Matrix.Origin;

                    double widthT = this.Width * 0.5;
                    double heightT = this.Height * 0.5;

                    // The checks run in sequence and a later match overwrites an earlier one; this
                    // matters only when a half size is within eps of zero, where for example y = 0
                    // matches both the centre and the side points.
                    if (Util.NearEqual(origin.y, 0d, eps) && Util.NearEqual(origin.z, 0d, eps))
                    {
                        refPoint = 0;
                    }
                    if (Util.NearEqual(origin.y, -widthT, eps) && Util.NearEqual(origin.z, -heightT, eps))
                    {
                        refPoint = 2;
                    }
                    if (Util.NearEqual(origin.y, widthT, eps) && Util.NearEqual(origin.z, -heightT, eps))
                    {
                        refPoint = 1;
                    }
                    if (Util.NearEqual(origin.y, widthT, eps) && Util.NearEqual(origin.z, heightT, eps))
                    {
                        refPoint = 4;
                    }
                    if (Util.NearEqual(origin.y, -widthT, eps) && Util.NearEqual(origin.z, heightT, eps))
                    {
                        refPoint = 3;
                    }
                    if (Util.NearEqual(origin.y, 0d, eps) && Util.NearEqual(origin.z, -heightT, eps))
                    {
                        refPoint = 5;
                    }
                    if (Util.NearEqual(origin.y, widthT, eps) && Util.NearEqual(origin.z, 0d, eps))
                    {
                        refPoint = 8;
                    }
                    if (Util.NearEqual(origin.y, 0d, eps) && Util.NearEqual(origin.z, heightT, eps))
                    {
                        refPoint = 7;
                    }
                    if (Util.NearEqual(origin.y, -widthT, eps) && Util.NearEqual(origin.z, 0d, eps))
                    {
                        refPoint = 6;
                    }
                    // The matrix holds the origin's y and z offsets even when no reference point
                    // matched; in that case the method still returns false and refPoint stays -1.
                    localAxisMatrix = Matrix34.Translation(0, origin.y, origin.z);
                    return (refPoint >= 0);
                }
                return false;
            }
            catch (Exception ex)
            {
                // On any exception refPoint is -1, localAxisMatrix is null and the result is
                // false.
                Logging.Log(this, ex.StackTrace, LoggingType.Debug);
                return false;
            }
        }
        /// <summary>
        /// 
        /// </summary>
        /// <value></value>
        public string Series
        {
            // Setting Series or Size does not change any geometry;
            // BaseSteelGirder.ChangeCrossSection reads these values when it rebuilds the section.
            get { return this.aecSeries; }
            set { this.aecSeries = value; }
        }

        
        /// <summary>
        /// 
        /// </summary>
        /// <value></value>
        public string Size
        {
            get { return this.aecSize; }
            set { this.aecSize = value; }
        }
        public override void CreateDefaultMaterials()
        {
            // Existing materials are disposed and removed first, so after this call the list holds
            // at most the new steel material, or nothing if the material could not be created.
            if (this.materials.Count > 0)
            {
                this.materials.DisposeVisuMaterials();
                this.materials.Clear();
            }

            string mname = ResourceHelper.GetString("aecMatSteel");
            AECMaterial mat = AECManager.MaterialDatabase.CreateMaterial(mname, false, true);
            if (mat != null)
            {
                this.materials.Add(mat);
            }
        }
    }
}
