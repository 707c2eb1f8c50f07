/*
 * Holds the dialog settings for the 2D symbol list report: on top of the inherited report data it
 * keeps one search option that picks which part of the project is scanned. The option travels
 * along every copy path the base type offers: the copy constructor and Clone, CopyValuesTo, binary
 * serialization and the stored dialog defaults, each using the key "SearchOptions". AddDialogPages
 * hands this same instance to the settings page, so the page edits the object that the report
 * writer later reads.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.ItemList2D.Resources;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Serialization;
using Torvolio.PrilaZo.IO;

namespace Torvolio.PlugIns.ItemList2D.Export
{
    // Enumeration der Einzelkomponentenwahl
    public enum ItemList2DSearchOptions
    {
        /// <summary>
        /// Write compares the option with the literal 0 for the whole-document scan, so All has to
        /// keep the value 0.
        /// </summary>
        All = 0,
        Buildings,
        CurrentBuilding,
        CurrentStory,
        SelectedObjects,
        Terrain,
        User
    }

    [Serializable]
    public class ItemList2DReportData : ReportData
    {
        // Enumeration der Einzelkomponentenwahl
        private ItemList2DSearchOptions m_SearchOptions;

        // Beim Neu-Aufruf des Dialoges die Standarddateinamen setzen
        public ItemList2DReportData()
        {
            // A new instance starts from the template file named in the plugin's string resources,
            // and the search option keeps its default value, All.
            InitializeTemplateFile(ResourceHelper.GetString("strTemplateFile"));
        }

        public ItemList2DReportData(ItemList2DReportData source)
            : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source", "Trying to initialize a 'ItemList2DReportData' object using a null reference.");

            // Membervariablen initialiseren
            source.CopyMembersTo(this);
            m_SearchOptions = source.m_SearchOptions;
        }

        // Serialisierungskonstruktor
        protected ItemList2DReportData(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // This reads back the value that GetObjectData stores under the same key, so both
            // sides must use the same key name for stored objects to load.
            m_SearchOptions = (ItemList2DSearchOptions)info.GetValue("SearchOptions", typeof(ItemList2DSearchOptions));
        }

        public ItemList2DSearchOptions SearchOptions
        {
            get { return m_SearchOptions; }
            set { m_SearchOptions = value; }
        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            // Copying onto itself does nothing, and the base copy is skipped as well.
            if (destination == this)
                return;

            ItemList2DReportData destinationData = destination as ItemList2DReportData;
            // Any other type is rejected before the base copy runs, so a mismatched destination is
            // left unchanged.
            if (!(destination is ItemList2DReportData))
                throw new BaseArgumentException("Parameter 'destination' is not of type 'ItemList2DReportData'.");

            base.CopyValuesTo(destination);

            // Membervariabeln kopieren
            destinationData.m_SearchOptions = this.m_SearchOptions;
        }

        /// <summary>
        /// The new page is added under the given parent node when there is one, and otherwise at
        /// the top of the page container. Without args, no page is added and the method returns
        /// false.
        /// </summary>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null)
                return false;

            // Schnittstellenseite erzeugen
            ItemList2DReportDataPage dialogPageForm = new ItemList2DReportDataPage();
            // Sidebar/button-images init
            dialogPageForm.ListImage = ResourceHelper.LoadBitmap("imgItemList32");
            dialogPageForm.TreeImage = ResourceHelper.LoadBitmap("imgItemList");
            // ReportData-Objekt in diese Seite integrieren
            dialogPageForm.SetDataReference(this);

            // Seite bei der Webseitenverwaltung an gewohnter Stelle anmelden
            if (args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(dialogPageForm);
            else
                args.PageContainer.PageNodes.Add(dialogPageForm);

            return true;
        }

        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Kofiguration
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory == null)
                return false;

            // A missing entry falls back to All. The option is read before the base defaults, and
            // a null category returns false without touching either.
            m_SearchOptions = configCategory.GetValue<ItemList2DSearchOptions>("SearchOptions", ItemList2DSearchOptions.All);

            // Basisklasse
            return base.ReadDefaults(eventArgs);
        }

        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Kofiguration
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (configCategory == null)
                return false;

            // This uses the same key that ReadDefaults reads, so a written default is picked up
            // the next time the defaults are read.
            configCategory.SetValue("SearchOptions", m_SearchOptions);

            // Basisklasse
            return base.WriteDefaults(eventArgs);
        }

        public override object Clone()
        {
            // Cloning goes through the copy constructor, so both the base values and the search
            // option are copied.
            return new ItemList2DReportData(this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("SearchOptions", m_SearchOptions);
        }

        private void CopyMembersTo(ItemList2DReportData destination)
        {
            destination.m_SearchOptions = m_SearchOptions;
        }

    }
}
