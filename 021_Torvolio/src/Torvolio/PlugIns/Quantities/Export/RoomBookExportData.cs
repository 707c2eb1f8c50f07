/*
 * Abstract base for room book export settings. On top of the report settings of ReportData, it
 * keeps the GUIDs of the rooms chosen for export and a flag that decides whether a dialog page is
 * shown. Copy construction and CopyValuesTo both go through the private CopyTo, which gives the
 * destination its own GuidCollList built from the source. Serialization stores the GUID list under
 * RoomGuids; showDialog is not written, so a deserialized object starts with it false.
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
    public abstract class RoomBookExportData : Torvolio.CyCore.Export.ReportData
    {
        #region Private Fields
        /// <summary>
        /// Edited through the dialog page's tree; the report includes only rooms whose GUID is
        /// listed here.
        /// </summary>
        protected GuidCollList roomGuids;
        /// <summary>
        /// When false, the DIN 277 settings add no dialog page.
        /// </summary>
        protected bool showDialog;
        #endregion // Private Fields



        #region Constructors

        protected RoomBookExportData()
            : base()
        {
            // New settings start with an empty room selection.
            roomGuids = new GuidCollList();
        }
        protected RoomBookExportData(RoomBookExportData source)
            : base(source)
        {
            // A null source throws; otherwise the dialog flag and room list are taken over.
            if (source == null) throw new BaseArgumentNullException("source", "Trying to initialize a 'RoomBookExportData' object using a null reference.");
            source.CopyTo(this);
        }

        protected RoomBookExportData(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Read back under the same key that GetObjectData writes.
            roomGuids = (GuidCollList)info.GetValue("RoomGuids", typeof(GuidCollList));
        }

        #endregion // Constructors


        #region Public Methods

        /// <summary>
        /// Copy all members to the destination.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // Copying onto itself does nothing, and a null destination or one of another type
            // throws; base report data is copied before the room data.
            if (destination == null) throw new BaseArgumentNullException("destination");
            if (destination == this) return;

            RoomBookExportData destinationRBED = destination as RoomBookExportData;
            if (destinationRBED == null)
                throw new BaseArgumentException("Parameter 'destination' is not of type 'RoomBookExportData'.");

            base.CopyValuesTo(destinationRBED);

            CopyTo(destinationRBED);
        }

        #endregion // Public Methods


        #region Public Properties

        internal GuidCollList RoomGuids
        {
            get { return this.roomGuids; }
            set { this.roomGuids = value; }
        }

        internal bool ShowDialog
        {
            get { return this.showDialog; }
            set { this.showDialog = value; }
        }

        #endregion // Public Properties


        #region Private Methods

        private void CopyTo(RoomBookExportData destination)
        {
            destination.showDialog = showDialog;

            // Without a source list the destination keeps its current list; otherwise it gets a
            // new list built from the source GUIDs, so the two objects do not share one list
            // instance.
            if (roomGuids != null)
            {
                destination.roomGuids = new GuidCollList(roomGuids);
            }
        }


        /// <summary>
        /// Returns false without a config category, otherwise defers to ReportData; this class
        /// reads no keys of its own.
        /// </summary>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory c = eventArgs.ConfigCategory;
            if (c == null) return false;
            return base.ReadDefaults(eventArgs);
        }

        /// <summary>
        /// Returns false without a config category, otherwise defers to ReportData; this class
        /// writes no keys of its own.
        /// </summary>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory c = eventArgs.ConfigCategory;
            if (c == null) return false;
            return base.WriteDefaults(eventArgs);
        }

        /// <summary>
        /// Base report data is written first, then the room GUID list.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("RoomGuids", roomGuids);
        }
        #endregion // Private Methods
    }
}
