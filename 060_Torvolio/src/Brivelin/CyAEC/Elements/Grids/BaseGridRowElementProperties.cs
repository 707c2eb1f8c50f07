/*
 * Properties for a grid row element, built on the array properties base with no fields of its own.
 * Unlike the column class, its parameterless constructor passes BaseGridRowElement as the element
 * type. Copying and cloning run the base copy first and then a row step that copies nothing.
 * Border slot 0 is exposed as the read-only BorderBottom and slot 1 as the writable BorderTop. The
 * dialog-page hook raises the adding and added events and adds no pages.
 */
using System;
using System.Runtime.Serialization;
using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyAEC.Elements.Profile;
using Brivelin.CyAEC.Properties;
using Brivelin.CyCatalog;
using Brivelin.CyCore;
using Brivelin.CyCore.Grids;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.Parameters;
using Brivelin.CyGUI.Parameters.Dialogs;
using Brivelin.CyGUI.Parameters.Pages;
using Brivelin.CyMath;
using Brivelin.CyMath.Factories;
using Brivelin.BridaRen.Projects.Constructs;
using Brivelin.CyPlugIn;
using Brivelin.CyRoof;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.CyVisu.GeometryTypes;
using Brivelin.CyVisu.Interfaces;
using Brivelin.CyGUI;
using Brivelin.CyVisu.Materials;
using Brivelin.CyAEC.Elements.Structure;
using Brivelin.CyCatalog.Profiles;
using Brivelin.BridaRen.Projects.GridElements;
using Brivelin.CyVisu.Public;
using Brivelin.CyAEC.Materials;
using Brivelin.CyVisu.GeometryTypes.Components;
using Brivelin.CyGUI.Controls;

namespace Brivelin.CyAEC.Elements.Grids
{
    /// <summary>
    /// Eigenschaften eleiem STB-Reihenelement.
    /// </summary>
    [Serializable]
    public class BaseGridRowElementProperties : BaseGridArrayElementProperties
    {
        /// <summary>
        /// Konstruktor.
        /// </summary>
        /// <param name="source">Die zu kopierenden Eigenschaften.</param>
        public BaseGridRowElementProperties(BaseGridRowElementProperties source)
            : base(source)
        {
            // Runs after base(source) has copied the shared array settings; the row step has an
            // empty body.
            source.CopyRowSpecificSettings(this);
        }

        /// <summary>
        /// Konstruktor.
        /// </summary>
        /// <param name="type">Elementtyp.</param>
        public BaseGridRowElementProperties(Type type, int subType)
            : base(type, subType)
        {
        }

        /// <summary>
        /// Konstruktor.
        /// </summary>
        public BaseGridRowElementProperties()
            : base(typeof(BaseGridRowElement), 0)
        {
        }

        #region Serialization
        /// <summary>
        /// Konstruktor zum deserialisieren.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected BaseGridRowElementProperties
        (
            SerializationInfo info,
            StreamingContext context
        ) : base(info, context)
        {
        }
        #endregion

        #region Values
        /// <summary>
        /// Kopiert die Werte in die Zielklasse.
        /// </summary>
        /// <param name="destination">Zielklasse.</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            #region Validate arguments.
            if (default(CyDialogData) == destination)
                throw new BaseArgumentNullException("destination");
            if (destination == this) return;
            #endregion

            // The base call repeats the argument checks and copies the shared array settings
            // before the row step runs.
            base.CopyValuesTo(destination);

            BaseGridRowElementProperties d = (BaseGridRowElementProperties)destination;

            if (default(BaseGridRowElementProperties) == d)
                throw new BaseArgumentException
                (
                    "Parameter has not type 'BaseGridRowElementProperties'.",
                    "destination"
                );

            // The row step has an empty body, so all copied data comes from the base call above.
            CopyRowSpecificSettings(d);
        }
        /// <summary>
        /// Erstellt einen Klon des Objektes.
        /// </summary>
        /// <returns>Klon.</returns>
        public override object Clone()
        {
            // Clones through the copy constructor so the result keeps the row type.
            return new BaseGridRowElementProperties(this);
        }
        #endregion

        #region Parameters
        /// <summary>
        /// Fügt der angegebenen Parameterdialog-Seiten-Sammlung benötigte
        /// Eigenschaftsseiten hinzu.
        /// </summary>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            // Both events receive the same args object, with no pages added between them.
            // Returning true reports the request as handled, unlike the base version, which
            // returns false.
            AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);

            FireAddingDialogPages(e);

            FireAddedDialogPages(e);

            return true;
        }
        #endregion

        #region Implementation

        private void CopyRowSpecificSettings(BaseGridRowElementProperties destination)
        {
            
        }

        #endregion

        #region Properties

        /// <summary>
        /// Read-only view of border slot 0; it can be changed only through Borders.
        /// </summary>
        public double BorderBottom { get { return Borders[0]; } }

        /// <summary>
        /// Reads and writes slot 1 of whatever array Borders currently holds, so replacing Borders
        /// changes what this property sees.
        /// </summary>
        public double BorderTop
        {
            get { return Borders[1]; }
            set { Borders[1] = value; }
        }
        #endregion

        #region BaseCatalogElement overrides

        /// <summary>
        /// Returns false without a config category; otherwise the base loads the line and fill
        /// defaults.
        /// </summary>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            if (eventArgs.ConfigCategory == null)
                return false;

            return base.ReadDefaults(eventArgs);
        }

        /// <summary>
        /// Returns false without a config category; otherwise the base saves the line and fill
        /// defaults.
        /// </summary>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            if (eventArgs.ConfigCategory == null)
                return false;

            return base.WriteDefaults(eventArgs);
        }

        #endregion

    }
}
