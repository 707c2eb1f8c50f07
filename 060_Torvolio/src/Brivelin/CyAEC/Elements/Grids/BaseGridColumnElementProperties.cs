/*
 * Properties for a grid column element, built on the array properties base with no fields of its
 * own. Copying and cloning run the base copy first and then a column step that copies nothing.
 * Border slot 0 is exposed as the read-only BorderLeft and slot 1 as the writable BorderRight. Its
 * dialog-page hook raises the adding and added events and adds no pages itself.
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
    /// Eigenschaften eines STB-Spaltenelements.
    /// </summary>
    [Serializable]
    public class BaseGridColumnElementProperties : BaseGridArrayElementProperties
    {
        /// <summary>
        /// Konstruktor.
        /// </summary>
        /// <param name="source">Die zu kopierenden Eigenschaften.</param>
        public BaseGridColumnElementProperties(BaseGridColumnElementProperties source)
            : base(source)
        {
            // Runs after base(source) has copied the shared array settings; the column step has an
            // empty body.
            source.CopyColumnSpecificSettings(this);
        }

        /// <summary>
        /// Konstruktor.
        /// </summary>
        /// <param name="type">Elementtyp.</param>
        public BaseGridColumnElementProperties(Type type, int subType)
            : base(type, subType)
        {
        }

        /// <summary>
        /// Konstruktor.
        /// </summary>
        public BaseGridColumnElementProperties()
            : base(typeof(BaseGridElement), 0)
        {
        }

        #region Serialization
        /// <summary>
        /// Konstruktor zum deserialisieren.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected BaseGridColumnElementProperties
            (
            SerializationInfo info,
            StreamingContext context
            )
            : base(info, context)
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
            // before the column step below runs.
            base.CopyValuesTo(destination);

            BaseGridColumnElementProperties d = (BaseGridColumnElementProperties)destination;

            if (default(BaseGridColumnElementProperties) == d)
                throw new BaseArgumentException
                    (
                    "Parameter has not type 'BaseGridColumnElementProperties'.",
                    "destination"
                    );

            // The column step has an empty body, so all copied data comes from the base call
            // above.
            this.CopyColumnSpecificSettings(d);
        }

        /// <summary>
        /// Erstellt einen Klon des Objektes.
        /// </summary>
        /// <returns>Klon.</returns>
        public override object Clone()
        {
            // Clones through the copy constructor so the result is a
            // BaseGridColumnElementProperties and not the base type.
            return new BaseGridColumnElementProperties(this);
        }
        #endregion

        #region Parameters
        /// <summary>
        /// Fügt der angegebenen Parameterdialog-Seiten-Sammlung benötigte
        /// Eigenschaftsseiten hinzu.
        /// </summary>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            // Both events receive the same args object. No pages are added between the two events,
            // and returning true tells the caller the request was handled, unlike the base
            // version, which returns false.
            AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);

            FireAddingDialogPages(e);

            FireAddedDialogPages(e);

            return true;
        }
        #endregion

        #region Implementation

        private void CopyColumnSpecificSettings(BaseGridColumnElementProperties destination)
        {
        }

        #endregion
        #region Properties


        /// <summary>
        /// Read-only view of border slot 0; it can be changed only through Borders.
        /// </summary>
        public double BorderLeft { get { return Borders[0]; } }
        public double BorderRight
        {
            // Reads the field directly while BorderLeft goes through the Borders property; both
            // reach the same array.
            get { return this.borders[1]; }
            set { borders[1] = value; }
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
