/*
 * Holds the cross-section data for corrugated-sheet beams on top of the shared NC beam properties.
 * The type-checked copy methods guard against null, self and foreign types, and then run the base
 * copy and the local Copy step. Defaults are read and written through the base class.
 * GetCrosssectionInfo classifies where the bough's spline origin sits within the Width by Height
 * rectangle and returns a matching reference point number and offset matrix.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyGUI.Dialogs;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using System.Diagnostics;



using Torvolio.CyNcStruct.Solids;

using Torvolio.CySolid;
using Torvolio.CyVisu.Public;


namespace FenviVan.MelvaTix.Elements.Beams
{
    /// <summary>
    /// Dialog data defining the CrossSection of NC beams.
    /// </summary>
    [Serializable]
    public class CorrugatedProperties : BaseNcBeamProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        #region Constructors
        /// <summary>
        /// The constructor creates corrugated sheet properties.
        /// </summary>
        public CorrugatedProperties(Type baseObjectType, bool createDefaultMaterials)
            : base(baseObjectType, eNcBeamTypes.FreeTimber, createDefaultMaterials)
        {
            // Starting size for new instances. The base is always built with the FreeTimber beam
            // type.
            this.Height = 0.300;
            this.Width = 0.060;
        }

        /// <summary>
        /// The base copy constructor runs first, and then CopyValuesFrom repeats the copy through
        /// the type-checked path.
        /// </summary>
        public CorrugatedProperties(CorrugatedProperties source)
            : base(source)
        {
            this.CopyValuesFrom(source);
        }

        public CorrugatedProperties(CorrugatedProperties source, NcNode ncNode)
            : base(source, ncNode) { }

        protected CorrugatedProperties(System.Runtime.Serialization.SerializationInfo a, System.Runtime.Serialization.StreamingContext b)
            : base(a, b) { }
        #endregion

        #region CyBaseObjectObject implementation

        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        #endregion

        #region ICyProvideCopy + ICyProvideCopy<CyDialogData>

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>A deep copy.</returns>
        public override System.Object Clone()
        {
            return new CorrugatedProperties(this);
        }

        #region --------------- Copy values --------------------------------

        /// <summary>
        /// Copies the values to.
        /// </summary>
        /// <param name="destination">The destination.</param>
        /// <param name="clearFirst">if set to <c>true</c> [clear first].</param>
        private static void Copy(CorrugatedProperties destination, CorrugatedProperties source, bool clearFirst)
        {
        }

        /// <summary>
        /// Copies the values to.
        /// </summary>
        /// <param name="destination">The destination.</param>
        private static void Copy(CorrugatedProperties destination, CorrugatedProperties source)
        {
            // Always passes clearFirst as true.
            Copy(destination, source, true);
        }
        /// <summary>
        /// Copies the values of the instance to another instance of the same type.
        /// </summary>
        /// <param name="destination">The destination.</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // Null throws, copying to itself does nothing, and a destination that is not a
            // CorrugatedProperties throws.
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (destination == this)
            {
                return;
            }

            // A wrong type yields null here and is reported by the check below.
            CorrugatedProperties casted = destination as CorrugatedProperties;
            if (casted == null)
            {
                throw new BaseArgumentException("Parameter has not type \'CorrugatedProperties\'.", "destination");
            }

            // Base values are copied before the type-specific Copy step.
            base.CopyValuesTo(destination);
            CorrugatedProperties.Copy(casted, this);
        }

        /// <summary>
        /// Copies the values of an instance of the same type to this instance.
        /// </summary>
        /// <param name="source">The source.</param>
        public override void CopyValuesFrom(CyDialogData source)
        {
            // Same guards as CopyValuesTo, applied to the source.
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            if (source == this)
            {
                return;
            }

            CorrugatedProperties copyFrom = source as CorrugatedProperties;

            if (copyFrom == null)
            {
                throw new BaseArgumentException("Parameter has not type \'CorrugatedProperties\'.", "source");
            }

            base.CopyValuesFrom(source);
            CorrugatedProperties.Copy(this, copyFrom);
        }
        #endregion

        #endregion

        #region ICyDialogDefaultsProvider
        /// <summary>
        /// Returns true only when the event args carry a configuration category after the base
        /// read. Exceptions are logged and give false.
        /// </summary>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                base.ReadDefaults(eventArgs);
                return eventArgs.ConfigCategory != null;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
                return false;
            }
        }

        /// <summary>
        /// Mirrors ReadDefaults for writing: true only when a configuration category is present,
        /// and false after a logged exception.
        /// </summary>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                base.WriteDefaults(eventArgs);
                return eventArgs.ConfigCategory != null;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
                return false;
            }
        }
        #endregion


        /// <summary>
        /// Gets the cross-section info.
        /// </summary>
        /// <param name="refPoint">The reference point.</param>
        /// <param name="localAxisMatrix">The local axis matrix.</param>
        /// <returns></returns>
        public override bool GetCrosssectionInfo(out int refPoint, out Matrix34 localAxisMatrix)
        {
            // The defaults make the failure result: refPoint -1 and a null matrix, unless a spline
            // origin is found and classified.
            refPoint = -1;
            localAxisMatrix = null;

            try
            {
                // Only a first bough solid of type SolidPolyAlongSpline can be classified.
                // Anything else returns false.
                SolidPolyAlongSpline boughSpline = this.Bough.Solids[0] as SolidPolyAlongSpline;

                if (boughSpline != null)
                {
                    double EPS = 0.0001;
                    Vector3 origin = boughSpline.Matrix.Origin;

                    // Example with the default size 0.060 by 0.300: halfW = 0.03 and halfH = 0.15,
                    // so an origin at y = 0.03, z = -0.15 gives refPoint 1, and y = 0, z = 0.15
                    // gives 7.
                    double halfW = 0.5 * this.Width;
                    double halfH = 0.5 * this.Height;

                    // Each test compares within 0.0001. When Width or Height is near zero, several
                    // tests can match, and the last one that matches wins.
                    if (Util.NearEqual(origin.y, 0, EPS) && Util.NearEqual(origin.z, 0, EPS)) refPoint = 0;

                    if (Util.NearEqual(origin.y, -halfW, EPS) && Util.NearEqual(origin.z, -halfH, EPS)) refPoint = 2;
                    if (Util.NearEqual(origin.y, +halfW, EPS) && Util.NearEqual(origin.z, -halfH, EPS)) refPoint = 1;
                    if (Util.NearEqual(origin.y, +halfW, EPS) && Util.NearEqual(origin.z, +halfH, EPS)) refPoint = 4;
                    if (Util.NearEqual(origin.y, -halfW, EPS) && Util.NearEqual(origin.z, +halfH, EPS)) refPoint = 3;

                    if (Util.NearEqual(origin.y, 0, EPS) && Util.NearEqual(origin.z, -halfH, EPS)) refPoint = 5;
                    if (Util.NearEqual(origin.y, +halfW, EPS) && Util.NearEqual(origin.z, 0, EPS)) refPoint = 8;
                    if (Util.NearEqual(origin.y, 0, EPS) && Util.NearEqual(origin.z, +halfH, EPS)) refPoint = 7;
                    if (Util.NearEqual(origin.y, -halfW, EPS) && Util.NearEqual(origin.z, 0, EPS)) refPoint = 6;

                    // The matrix is set from the origin's y and z even when no point matched, but
                    // the result is then false.
                    localAxisMatrix = Matrix34.Translation(0, origin.y, origin.z);

                    return refPoint >= 0;
                }

                return false;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.ERROR);
                return false;
            }
        }
    }
}
