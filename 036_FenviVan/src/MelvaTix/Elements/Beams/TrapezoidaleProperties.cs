/*
 * Holds the beam properties for the trapezoidal element: a FreeTimber beam that defaults to 0.30
 * height and 0.06 width. Its copy, clone, serialization and dialog-copy paths all defer to
 * BaseNcBeamProperties for the stored values. CopyValuesTo and CopyValuesFrom check the other
 * object first, then run the base copy and then setProperties. ReadDefaults and WriteDefaults run
 * the base handling and report only whether a config category was supplied. GetCrosssectionInfo
 * works out where the local axis origin of the first solid lies within the Width by Height
 * cross-section and returns a matching reference-point index and translation.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CyCore;


using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Dialogs;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using FenviVan.MelvaTix.Elements.Roof.Cladding;

namespace FenviVan.MelvaTix.Elements.Beams
{
    #region class TrapezoidaleProperties
    /// <summary>
    /// Summary description for TrapezoidaleProperties.
    /// </summary>
    [Serializable()]
    public class TrapezoidaleProperties : BaseNcBeamProperties,
      ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        #region Konstruktoren/Destruktoren
        public TrapezoidaleProperties(Type baseObjectType, bool createDefaultMaterials)
          : base(baseObjectType, eNcBeamTypes.FreeTimber, createDefaultMaterials)
        {
            // These defaults are set after the base constructor, so they override any size the
            // base applied; they also fix h2 = 0.03 and hw = 0.15 in GetCrosssectionInfo.
            Height = .30;
            Width = .06;
        }

        public TrapezoidaleProperties(TrapezoidaleProperties source)
          : base(source)
        {
            // Runs the dialog copy on top of the base copy; source is never this here, so the
            // validation passes for any non-null TrapezoidaleProperties.
            CopyValuesFrom(source);
        }

        /// <summary>
        /// Unlike the single-argument copy constructor, this one calls no CopyValuesFrom and relies
        /// on the base copy alone.
        /// </summary>
        public TrapezoidaleProperties(TrapezoidaleProperties source, NcNode ncNode)
          : base(source, ncNode)
        {

        }
        #endregion


        #region Serialisierung
        protected TrapezoidaleProperties(SerializationInfo info, StreamingContext context)
          : base(info, context)
        {
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }
        #endregion


        #region ICloneable Member
        /// <summary>
        /// Gibt eine Kopie dieser Instanz der Klasse <see cref="TrapezoidaleProperties"/> zurück.
        /// </summary>
        /// <returns>
        /// Eine Kopie dieser Instanz der Klasse <see cref="TrapezoidaleProperties"/>.
        /// </returns>
        public override object Clone()
        {
            return new TrapezoidaleProperties(this);
        }
        #endregion


        #region CyDialogData Member
        private static void setProperties(TrapezoidaleProperties destination, TrapezoidaleProperties source, bool copyAll)
        {
        }

        private static void setProperties(TrapezoidaleProperties destination, TrapezoidaleProperties source)
        {
            setProperties(destination, source, true);
        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            // Copying onto itself is a no-op and returns before the type check.
            if (destination == this)
            {
                return;
            }
            TrapezoidaleProperties trapedialogData = destination as TrapezoidaleProperties;

            if (trapedialogData == null)
            {
                throw new BaseArgumentException("Parameter has not type 'TrapezoidaleProperties'.", "destination");
            }

            // The base values are copied before the trapezoid-specific step, and only after the
            // type check has passed, so a wrong-typed destination is left untouched.
            base.CopyValuesTo(destination);
            setProperties(trapedialogData, this);
        }


        public override void CopyValuesFrom(CyDialogData source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            if (source == this)
            {
                return;
            }
            TrapezoidaleProperties trapedialogData = source as TrapezoidaleProperties;
            if (trapedialogData == null)
            {
                throw new BaseArgumentException("Parameter has not type 'TrapezoidaleProperties'.", "source");
            }

            base.CopyValuesFrom(source);
            setProperties(this, trapedialogData);
        }
        #endregion


        #region Defaultmethoden
        /// <summary>
        /// Lesen Default-Einstellungen aus einem 'CyConfigurationFile'.
        /// </summary>
        /// <param name="eventArgs"></param>
        /// <returns></returns>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                // Basis-Methode aufrufen
                base.ReadDefaults(eventArgs);
                CyConfigCategory configCategory = eventArgs.ConfigCategory;

                // A missing category yields false, but only after the base has already read its
                // defaults.
                if (configCategory == null)
                {
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                // Any exception is logged with its stack trace and turned into false rather than
                // passed on to the dialog.
                Logging.Log(this, ex.StackTrace, LoggingType.Fehler);
                return false;
            }
        }

        /// <summary>
        /// Schreiben von Default-Einstellungen in 'CyConfigurationFile '.
        /// </summary>
        /// <param name="eventArgs"></param>
        /// <returns></returns>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                // Basis-Methode aufrufen
                base.WriteDefaults(eventArgs);

                // As in ReadDefaults, the base write has already run when false is returned for a
                // missing category.
                if (eventArgs.ConfigCategory == null)
                {
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Fehler);
                return false;
            }
        }
        #endregion



        #region zu ueberschreiben ...
        /// <summary>
        /// Berechnet Position des Steg-Referenzpunktes (Axis-Crosssection-Referenz), in Abhängigkeit
        /// von der Lage der Localen Koordinatenachse innerhalb des 'BaseNcBeamObj's.
        /// </summary>
        /// <param name="refPoint"></param>
        /// <param name="localAxisMatrix"></param>
        /// <returns></returns>
        public override bool GetCrosssectionInfo(out int refPoint, out Matrix34 localAxisMatrix)
        {
            // The out values start as -1 and null, and they stay that way when the first solid is
            // not spline-based or an exception is caught.
            refPoint = -1;
            localAxisMatrix = null;
            try
            {
                SolidPolyAlongSpline splineSolid = Bough.Solids[0] as SolidPolyAlongSpline;

                if (splineSolid != null)
                {
                  double tol = .0001;
                  Vector3 localAxisPos = this.Bough.Solids[0].Matrix.Origin;
                  // h2 is half of Width and is compared with y; hw is half of Height and is
                  // compared with z, so with defaults the corners lie at y = ±0.03 and z = ±0.15.
                  double h2 = .5 * Width;
                  double hw = .5 * Height;

                    // The nine checks are separate ifs, so a later match overwrites an earlier
                    // one; with Width 0, an origin at y = 0, z = 0 matches 0, then 8, then 6, and
                    // ends as 6.
                    if (Util.NearEqual(localAxisPos.y, 0, tol) && Util.NearEqual(localAxisPos.z, 0, tol))
                    {
                        refPoint = 0;
                    }
                    if (Util.NearEqual(localAxisPos.y, -h2, tol) && Util.NearEqual(localAxisPos.z, -hw, tol))
                    {
                        refPoint = 2;
                    }
                    // Origin at y = 0.03, z = -0.15 with the default size falls here and gives
                    // refPoint 1.
                    if (Util.NearEqual(localAxisPos.y, h2, tol) && Util.NearEqual(localAxisPos.z, -hw, tol))
                    {
                        refPoint = 1;
                    }
                    if (Util.NearEqual(localAxisPos.y, h2, tol) && Util.NearEqual(localAxisPos.z, hw, tol))
                    {
                        refPoint = 4;
                    }
                    if (Util.NearEqual(localAxisPos.y, -h2, tol) && Util.NearEqual(localAxisPos.z, hw, tol))
                    {
                        refPoint = 3;
                    }
                    if (Util.NearEqual(localAxisPos.y, 0, tol) && Util.NearEqual(localAxisPos.z, -hw, tol))
                    {
                        refPoint = 5;
                    }
                    if (Util.NearEqual(localAxisPos.y, h2, tol) && Util.NearEqual(localAxisPos.z, 0, tol))
                    {
                        refPoint = 8;
                    }
                    if (Util.NearEqual(localAxisPos.y, 0, tol) && Util.NearEqual(localAxisPos.z, hw, tol))
                    {
                        refPoint = 7;
                    }
                    if (Util.NearEqual(localAxisPos.y, -h2, tol) && Util.NearEqual(localAxisPos.z, 0, tol))
                    {
                        refPoint = 6;
                    }
                    // The translation is built from the origin's y and z even when no position
                    // matched; x is always zero.
                    localAxisMatrix = Matrix34.Translation(0, localAxisPos.y, localAxisPos.z);
                    // Returns true only when the origin hit one of the nine positions within
                    // 0.0001; any other offset returns false with refPoint -1.
                    return refPoint >= 0;
                }
                return false;
            }
            catch (Exception ex)
            {
                // Reached, for example, when Bough has no solids; whatever the out values held
                // before the throw is returned together with false.
                Logging.Log(this, ex.StackTrace, LoggingType.Fehler);
                return false;
            }
        }

        #endregion


    }
    #endregion
}
