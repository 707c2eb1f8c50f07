/*
 * Reads and writes typed default values in configuration categories, and adds small helpers for
 * roof and document elements: detaching an element from its parent, switching off view updates,
 * building roof surface polygons and asking event listeners about position numbers. The ReadDef
 * overloads assign the ref argument on every path, using the stored option value when one exists
 * and the given default otherwise, while the WriteDef overloads store a value under a name. The
 * helpers that touch elements log an exception's stack trace and return null or do nothing, rather
 * than throwing.
 */
using System;
using Torvolio.CyGUI.Base;
using System.Windows;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Elements.Roof;
using FenviVan.MelvaTix.Elements.Roof;

namespace FenviVan.MelvaTix.Elements.Common
{
    public class BatiUtils
    {

        #region defaults
        //-----------------------------------------------------
        public static void ReadDef(CyConfigCategory configCategory, string name, string defVal, ref string val)
        {
            // A missing option and an option without a value both fall back to defVal, so val is
            // set on every path. There is no catch here, so a failing cast reaches the caller.
            CyConfigOption xOption = configCategory.Options[name];

            if (xOption != null && xOption.Value != null)
            {
                val = (string)xOption.Value;
            }
            else
            {
                val = defVal;
            }
        }

        /// <summary>
        /// If the option holds a boxed int or a string instead of a double, the unboxing cast
        /// throws InvalidCastException rather than converting the value.
        /// </summary>
        public static void ReadDef(CyConfigCategory configCategory, string name, double defVal, ref double val)
        {
            CyConfigOption xOption = configCategory.Options[name];

            if (xOption != null && xOption.Value != null)
            {
                val = (double)xOption.Value;
            }
            else
            {
                val = defVal;
            }
        }
        //-------------------------------------------------------
        public static void ReadDef(CyConfigCategory configCategory, string name, int defVal, ref int val)
        {
            CyConfigOption xOption = configCategory.Options[name];

            if (xOption != null && xOption.Value != null)
            {
                val = (int)xOption.Value;
            }
            else
            {
                val = defVal;
            }
        }

        //-------------------------------------------------------
        public static void ReadDef(CyConfigCategory configCategory, string name, bool defVal, ref bool val)
        {
            CyConfigOption xOption = configCategory.Options[name];

            if (xOption != null && xOption.Value != null)
            {
                val = (bool)xOption.Value;
            }
            else
            {
                val = defVal;
            }
        }

        //----------------------------------------------------------
        public static void WriteDef(CyConfigCategory configCategory, string name, string defVal)
        {
            // The second indexer argument appears to request the option's creation. The value is
            // written whenever the option is available, including a newly created or empty option.
            CyConfigOption xOption = configCategory.Options[name, true];
            if (xOption != null)
            {
                xOption.Value = defVal;
            }
        }
        /// <summary>
        /// The double, bool and int overloads work like the string one, and they store the value
        /// boxed as the same type that the matching ReadDef overload casts back to.
        /// </summary>
        public static void WriteDef(CyConfigCategory configCategory, string name, double defVal)
        {
            CyConfigOption xOption = configCategory.Options[name, true];
            if (xOption != null)
            {
                xOption.Value = defVal;
            }
        }

        public static void WriteDef(CyConfigCategory configCategory, string name, bool defVal)
        {
            CyConfigOption xOption = configCategory.Options[name, true];
            if (xOption != null)
            {
                xOption.Value = defVal;
            }
        }
        //-------------------------------------------------------
        public static void WriteDef(CyConfigCategory configCategory, string name, int defVal)
        {
            CyConfigOption xOption = configCategory.Options[name, true];
            if (xOption != null)
            {
                xOption.Value = defVal;
            }
        }
        //-------------------------------------------------------
        #endregion defaults
        //-------------------------------------------------------

        public static void RomoveFromParentObject(AECElement ele)
        {
            // The element is removed only when its parent is an AECElement and the element is
            // found among that parent's children. Any other parent, or none, leaves it alone. Any
            // exception, including one from a null ele, is logged and swallowed, so the caller
            // gets no sign of failure.
            try
            {
                AECElement xParent = ele.Parent as AECElement;
                if (xParent != null  && xParent.Children.IndexOf(ele) >= 0)
                {
                    xParent.RemoveChildElement(ele, false);
                }
            }

            catch (Exception Exept)
            {
                Logging.Log(null, Exept.StackTrace, LoggingType.Error);
            }
        }
        public static bool GetDisableAllViewMans(Document doc)
        {
            // Passes the AccumulateUpdates flag to the document and returns its boolean result
            // unchanged.
            return doc.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates );
        }
        //---------------------------------------
        public static Poly3List CreateSufacePolys(BaseRoofShape roof)
        {
            try
            {
                if (roof == null)
                {
                    return null;
                }

                // Get building roof polygons
                bool bOldRoofSchematic = roof.RoofProps.ShowSchematically;
                // The surfaces are rebuilt with schematic display switched on, and the roof's own
                // setting is restored before the polygons are read. A null roof or any exception
                // gives null.
                roof.RoofProps.ShowSchematically = true;
                roof.RebuildSurfaces(false);
                roof.RoofProps.ShowSchematically = bOldRoofSchematic;

                return roof.Roof.GetRoofPolygons();
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }
        //-----------------------------------------------------
        public static bool AskForChangeExistPosNumbers(Document desDoc)
        {

            // Listeners of the insert-base-object event can answer through returnedData. No answer
            // (null) counts as yes, a boxed true is yes, and anything else, such as false or an
            // object that is not a bool, returns false.
            AECEventArgs xArg = new AECEventArgs(desDoc, eAECEventArgsDescription.eCheckObjectForPosNumbers);
            AECEvents.FireOnInsertBaseObject(null, xArg);

            if (xArg.returnedData == null)
            {
                return true;
            }
            else if (xArg.returnedData != null && xArg.returnedData is bool && (bool)xArg.returnedData == true)
            {
                return true;
            }
            return false;
        }
    }
}
