/*
 * Dialog page that shows and edits the current segment of a PathConstructionProperties object: its
 * description and length can be edited, while pitch and heading are only displayed.
 * UpdateDialogData re-reads the object from Data on each call and, guarded by updatingDialogData,
 * either fills the controls or writes the description and applies a changed length.
 * UpdateLocationPoints applies that length change at one end of the segment line, chosen by
 * EditType, and copies the line into the matching point of the segmented path.
 */
#region Using

using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;

#endregion

namespace Torvolio.PlugIns.Terrain.PathConstruction
{
    public partial class SegmentPropertiesPage : CyUserDialogPage
    {
        #region Fields

        private UltraGroupBox gbCoordinates;
        private IContainer components;
        private Label Label2;
        private UltraTextEditor ucName;
        private Label lblModel;
        private Label Label3;
        private NumericEditor numLength;
        private NumericEditor numHeading;
        private Label Label1;
        private NumericEditor numPitch;
        private object LocationPoints;
        private PathConstructionProperties properties;

        #endregion

        #region Constructors

        public SegmentPropertiesPage()
            : this(false)
        {
        }

        private BaseObjectCollList LocationPoints_podr = new BaseObjectCollList();

        /// <summary>
        /// With preInitialize, only size and caption come from resources; PostInitialize builds the
        /// controls later.
        /// </summary>
        public SegmentPropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
                preInitialized = true;

                ResourceManager resources =
                    new ResourceManager(typeof(SegmentPropertiesPage));

                preInitSize = (Size)(resources.GetObject("$this.Size"));
                preInitText = resources.GetString("$this.Text");
            }
            else
            {
                InitializeComponent();
            }
        }

        #endregion

        #region Methods

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            properties = Data as PathConstructionProperties;
            if (properties != null)
            {
                LocationPoints = properties.CurrentSegment;
            }

            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
                return UpdateDialogDataResult.None;
            // Every exit path clears the flag again, including the error return.
            updatingDialogData = true;
            // Data is re-read on every call, so the page always edits the object currently in
            // Data.
            properties = Data as PathConstructionProperties;
            if (properties == null)
            {
                updatingDialogData = false;
                return UpdateDialogDataResult.Error;
            }
            UpdateDialogDataResult result;
            // True writes the controls into the segment; the description is copied before the
            // length is applied.
            if (updateDialogData)
            {
                properties.CurrentSegment.Description = ucName.Text;
                UpdateLocationPoints();
                result = UpdateDialogDataResult.DataToControls;
            }
            else
            {
                // Pitch and heading are only shown; neither branch writes them back.
                ucName.Text = properties.CurrentSegment.Description;
                numLength.Value = properties.CurrentSegment.SegmentLine.Length;
                numPitch.Value = properties.CurrentSegment.VertAngle;
                numHeading.Value = properties.CurrentSegment.HoriAngle;
                result = UpdateDialogDataResult.ControlsToData;
            }
            updatingDialogData = false;
            return result;
        }

        private void UpdateLocationPoints()
        {
            // Difference between the entered and the current length, taken before Extend changes
            // the line. For example, 10 edited to 12 gives 2, and 12 edited to 9 gives -3.
            double extension = numLength.Value - properties.CurrentSegment.SegmentLine.Length;
            PathSegment currentSegment = properties.CurrentSegment;

            // For EndToStart the change goes into Extend's first argument and point Index is
            // updated. Otherwise it goes into the second argument and point Index + 1 is updated.
            if (properties.EditType == MeasurePosition.EndToStart)
            {
                properties.CurrentSegment.SegmentLine.Extend(extension, 0.0);
                properties.SegmentedPath[currentSegment.PathIndex].Points[currentSegment.Index].CopyValuesFrom(properties.CurrentSegment.SegmentLine);
            }
            else
            {
                properties.CurrentSegment.SegmentLine.Extend(0.0, extension);
                properties.SegmentedPath[currentSegment.PathIndex].Points[currentSegment.Index + 1].CopyValuesFrom(properties.CurrentSegment.SegmentLine);
            }
        }

        protected override void OnDialogPageChanged(object sender, EventArgs e)
        {
            base.OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Builds the controls for a page created with preInitialize, after the base step.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();

            InitializeComponent();
        }

        #endregion
    }
}
