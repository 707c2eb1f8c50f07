/*
 * Property page that shows one facade in a front view with its facade and opening areas, plus a
 * print button. On init it wraps the facade's display list in a front-view object, inserts it into
 * the view, formats both areas in the room-area unit, and titles the group with the facade name.
 * Print renders the view into a new bitmap stored on the facade data and builds single-facade
 * report data and a writer. It shows the report dialog and writes one-to-one only on OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.PlugIns.QuantitySurvey.Export;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;

namespace Torvolio.PlugIns.QuantitySurvey.Facade
{
    /// <summary>
    /// The page belongs to the aec document properties dialog. It provides a
    /// graphical view of a facade together with its calculated areas.
    /// </summary>
    public sealed partial class FacadePropertiesPage : CyUserDialogPage
    {
        public FacadePropertiesPage()
        {
            this.InitializeComponent();
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // The flag blocks re-entry while an exchange is running; it is set and cleared within
            // this call.
            if (this.updatingDialogData)
            {
                return UpdateDialogDataResult.DataNotYetExchanged;
            }
            if (!(this.Data is FacadeProperties))
            {
                return UpdateDialogDataResult.DataUnusable;
            }
            this.updatingDialogData = true;
            UpdateDialogDataResult retVal;
            // No values are copied in either direction; the result only reports which direction
            // succeeded.
            if (updateDialogData)
            {
                retVal = UpdateDialogDataResult.DataSuccessfullyApplied;
            }
            else
            {
                retVal = UpdateDialogDataResult.DataSuccessfullyRetrieved;
            }
            this.updatingDialogData = false;
            return retVal;
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            var data = this.Data as FacadeProperties;
            if (data != null)
            {
                var defaultFrontViewObject = new DefaultFrontViewObject(Torvolio.CyCore.Application.ActiveDocument);
                defaultFrontViewObject.DisplayList = data.GetDisplayList();
                var itemsToInsert = new BaseList<IFrontViewRepresentable>();
                itemsToInsert.Add(defaultFrontViewObject);
                fvFacade.Insert(itemsToInsert, true);

                lblCalculatedFacadeArea.Text = Resources.Strings.strArea + ": " + TransformFormatStringWithUnit(data.FacadeArea, UnitType.RoomArea, true);
                lblCalculatedOpeningsArea.Text = Resources.Strings.strArea + ": " + TransformFormatStringWithUnit(data.OpeningsArea, UnitType.RoomArea, true);

                groupBox1.Text = Resources.Strings.strFacadeView + data.FacadeWallInfos.FacadeName;
            }
        }

        private string TransformFormatStringWithUnit(double valueToFormat, UnitType unitTypeToFormatWith, bool appendUnitType)
        {
            try
            {
                // The unit at the room-area index is cloned before formatting. Any exception, such
                // as a missing unit entry, falls back to two decimals without a unit: 12.5 becomes
                // 12.50 with the current culture's separator.
                return ((Unit)GlobalConfig.Units[(int)unitTypeToFormatWith].Clone()).FormatValue(valueToFormat, appendUnitType);
            }
            catch (Exception)
            {
                return valueToFormat.ToString("0.00");
            }
        }

        private void BtnPrintClick(object sender, EventArgs e)
        {
            FacadeProperties data = this.Data as FacadeProperties;
            if (data != null)
            {
                // The old bitmap is disposed after the new one is assigned. The view's client area
                // is drawn into a fixed 333 by 307 bitmap.
                var previousPicture = data.FacadePicture;
                data.FacadePicture = new Bitmap(333, 307);
                if (previousPicture != null)
                {
                    previousPicture.Dispose();
                }
                this.fvFacade.DrawToBitmap(data.FacadePicture, this.fvFacade.ClientRectangle);

                QuantitySurveyReportDataSingleFacade reportData = new QuantitySurveyReportDataSingleFacade(data) { PrintDoc = true };

                // The writer is built before the dialog, so it captures the picture now; PrintDoc
                // makes Write require an export file in one-to-one mode.
                QuantitySurveyReportWriterSingleFacade writer = new QuantitySurveyReportWriterSingleFacade(reportData, true);
                if (reportData.ShowDialog() == DialogResult.OK)
                {
                    writer.Write(Torvolio.CyCore.Export.ExportMode.OneToOne);
                }
            }
        }
    }
}
