/*
 * Settings for the DIN 277 room book export. On top of the selected room GUIDs and dialog flag
 * kept by RoomBookExportData, it keeps two display switches, ShowVolume and ShowArea, both true by
 * default. The switches follow every path the settings take: copy construction and CopyValuesTo
 * through the private CopyTo, binary serialization under data version 1, and configuration
 * defaults under the keys ShowVolume and ShowArea. AddDialogPages attaches a RoomBookDin277Page
 * bound to this object, which reads and writes the switches through the public properties.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Quantities;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.Quantities.Export
{
    [Serializable]
    [ClassVersion(1)]
    public class RoomBookDIN277ExportData : RoomBookExportData
    {
        /// <summary>
        /// Field initializers also run before the deserialization constructor body, so data of
        /// version 0 leaves both switches true.
        /// </summary>
        private bool showVolume = true;
        private bool showArea = true;

        public RoomBookDIN277ExportData()
            : base()
        {
            // New instances start at data version 1 and use the template file named by the
            // strDIN77TemplateFile resource.
            DataVersion = 1;
            InitializeTemplateFile(ResourceHelper.GetString("strDIN77TemplateFile"));
        }
        public RoomBookDIN277ExportData(RoomBookDIN277ExportData source)
            : base(source)
        {
            // The base copy constructor takes over the room GUIDs and dialog flag; this line adds
            // the two switches.
            source.CopyTo(this);
        }
        protected RoomBookDIN277ExportData(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // The switches are read only when the stored data version is above 0; if reading
            // fails, for instance when an entry is absent, both fall back to true.
            if (DataVersion > 0)
            {
                try
                {
                    showVolume = info.GetBoolean("ShowVolume");
                    showArea = info.GetBoolean("ShowArea");
                }
                catch
                {
                    showVolume = true;
                    showArea = true;
                }


            }
        }

        /// <summary>
        /// Goes through the copy constructor, so the clone gets a new room GUID list of its own.
        /// </summary>
        public override object Clone()
        {
            return new RoomBookDIN277ExportData(this);
        }

        /// <summary>
        /// Returns false only for null args; with showDialog off it reports success without adding
        /// a page. The page goes under ParentPageNode when one is given, otherwise at the top of
        /// PageContainer.
        /// </summary>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null) return false;
            if (!showDialog) return true;

            RoomBookDin277Page rbPage = new RoomBookDin277Page();
            rbPage.SetDataReference(this);

            rbPage.ListImage = ResourceHelper.LoadBitmap("imgDin277Export32");
            rbPage.TreeImage = null;
            rbPage.Text = ResourceHelper.GetString("strRoomBookDIN277");
            if (args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(rbPage);
            else
                args.PageContainer.PageNodes.Add(rbPage);

            return true;
        }

        /// <summary>
        /// DataVersion is set to 1 before the base data is written, matching the version test in
        /// the deserialization constructor.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            DataVersion = 1;
            base.GetObjectData(info, context);
            info.AddValue("ShowVolume", showVolume);
            info.AddValue("ShowArea", showArea);
        }

        /// <summary>
        /// Without a config category nothing is read and false is returned; keys that are absent
        /// yield true.
        /// </summary>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory c = eventArgs.ConfigCategory;
            if (c == null) return false;
            base.ReadDefaults(eventArgs);
            showVolume = c.GetValue<bool>("ShowVolume", true);
            showArea = c.GetValue<bool>("ShowArea", true);
            return true;
        }

        /// <summary>
        /// The result is the outcome of persisting the configuration, so a failed save returns
        /// false even though the values were set.
        /// </summary>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory c = eventArgs.ConfigCategory;
            if (c == null) return false;
            base.WriteDefaults(eventArgs);
            c.SetValue("ShowVolume", showVolume);
            c.SetValue("ShowArea", showArea);
            return c.Configuration.PersistChanges();
        }

        /// <summary>
        /// Copying onto itself does nothing, and a null destination or one of another type throws.
        /// The base part copies the shared data first, then CopyTo adds the switches.
        /// </summary>
        public override void CopyValuesTo(CyGUI.Base.CyDialogData destination)
        {
            if (destination == null) throw new BaseArgumentNullException("destination");
            if (destination == this) return;
            RoomBookDIN277ExportData rbd = destination as RoomBookDIN277ExportData;
            if (rbd == null) throw new BaseArgumentException("Parameter 'destination' is not of type 'RoomBookExportData'.");


            base.CopyValuesTo(rbd);
            CopyTo(rbd);
        }

        public bool ShowVolume
        {
            get
            {
                return showVolume;
            }
            set
            {
                showVolume = value;
            }
        }

        public bool ShowArea
        {
            get
            {
                return showArea;
            }
            set
            {
                showArea = value;
            }
        }

        /// <summary>
        /// Copies only the two switches; base fields are handled by the base class.
        /// </summary>
        private void CopyTo(RoomBookDIN277ExportData rbd)
        {
            rbd.showArea = showArea;
            rbd.showVolume = showVolume;
        }
    }




}
