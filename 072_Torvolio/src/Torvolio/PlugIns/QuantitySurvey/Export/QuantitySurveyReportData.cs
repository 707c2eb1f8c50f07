using System;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using System.Collections.Generic;
using Torvolio.PlugIns.QuantitySurvey.Resources;

namespace Torvolio.PlugIns.QuantitySurvey.Export
{
    /// <summary>
    /// Report data for quantity lists; the report type selects which template is loaded.
    /// </summary>
    public class QuantitySurveyReportData : ReportData
    {
        public enum ReportType
        {
            All,
            FloorAreas,
            WallAndCeilingAreas,
            FacadeAreas
        }

        public QuantitySurveyReportData(ReportType typeOfReport, PrintSelection printSelection)
        {
            // Set before the document check, so the print selection is kept even without an active
            // document.
            this.PrintSelection = printSelection;

            // Without an active document no template is loaded and QuantitySurveyList stays null.
            if (Application.ActiveDocument == null)
            {
                return;
            }

            // Facade areas use the same template file as the multi-building facade report.
            switch(typeOfReport)
            {
                case ReportType.All:
                    this.InitializeTemplateFile(Strings.strReportQuantityTemplateFile);
                    break;
                case ReportType.FloorAreas:
                    this.InitializeTemplateFile(Strings.strFloorAreasTemplateFile);
                    break;
                case ReportType.WallAndCeilingAreas:
                    this.InitializeTemplateFile(Strings.strWallAndCeilingAreasTemplateFile);
                    break;
                case ReportType.FacadeAreas:
                    this.InitializeTemplateFile(Strings.strFacadeAreasTemplateFile);
                    break;
                default:
                    // An undefined enum value cast to ReportType is rejected.
                    throw new ArgumentOutOfRangeException("typeOfReport", typeOfReport, null);
            }
            // Each instance starts with an empty list for the caller to fill.
            this.QuantitySurveyList = new List<BuildingQuantityInformation>();
        }

        /// <summary>
        /// Used by Clone; PrintSelection and QuantitySurveyList are not copied here.
        /// </summary>
        private QuantitySurveyReportData(QuantitySurveyReportData source)
            : base(source)
        {
            source.CopyTo(this);
        }

        #region public Properties

        public bool PrintDoc { get; set; }

        public PrintSelection PrintSelection { get; set; }

        /// <summary>
        /// A public field, not a property, so callers may replace the list.
        /// </summary>
        public List<BuildingQuantityInformation> QuantitySurveyList;

        #endregion



        #region public methods

        /// <summary>
        /// Add dialog pages to the <see cref="QuantitySurveyReportData"/>.
        /// </summary>
        /// <param name="args">The dialog page args.</param>
        /// <returns>Wheter the dialog pages were added to the <see cref="QuantitySurveyReportData"/>.</returns>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            // Null args add no page and return false.
            if(args == null)
            {
                return false;
            }
            
            ReportDataPage page = new ReportDataPage();
            page.ListImage = ResourceHelper.LoadBitmap("imgExport32");
            page.TreeImage = ResourceHelper.LoadBitmap("imgExport16");
            page.SetDataReference(this);

            // The page goes under the parent node when one is given, else at the container's top
            // level.
            if (args.ParentPageNode != null)
            {
                args.ParentPageNode.PageNodes.Add(page);
            }
            else
            {
                args.PageContainer.PageNodes.Add(page);
            }

            return true;
        }

        /// <summary>
        /// Copies the values of <see cref="QuantitySurveyReportData"/> to the destination.
        /// </summary>
        /// <param name="destination">The destination.</param>
        /// <exception cref="BaseArgumentNullException">Value for parameter 'destination' must be not null.</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // Copying to itself does nothing, and a destination of another type is ignored without
            // an error.
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (destination == this)
            {
                return;
            }
            var downcastedDestination = destination as QuantitySurveyReportData;

            if (downcastedDestination == null)
            {
                return;
            }

            // Base values are copied before this type's own values.
            base.CopyValuesTo(downcastedDestination);

            this.CopyTo(downcastedDestination);
        }

        /// <summary>
        /// Returns a clone of the current object.
        /// </summary>
        /// <returns>A copy of the current object.</returns>
        public override object Clone()
        {
            return new QuantitySurveyReportData(this);
        }
        #endregion

        #region private methods

        /// <summary>
        /// Copies the state of the current instance to the given target.
        /// </summary>
        /// <param name="target">The Object where the copy should be put in.</param>
        private void CopyTo(QuantitySurveyReportData target)
        {
            // Only PrintDoc is carried over, not the selection or the list.
            target.PrintDoc = this.PrintDoc;
        }
        #endregion
    }
}
