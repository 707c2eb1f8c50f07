using System;
using System.Collections.Generic;

using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey.Resources;

namespace Torvolio.PlugIns.QuantitySurvey.Export
{
    /// <summary>
    /// Report data for the facade-areas template, one entry per building.
    /// </summary>
    public class QuantitySurveyReportDataFacades : ReportData
    {
        public QuantitySurveyReportDataFacades(List<Facade.BuildingFacadesCollectionItem> buildingsFacadesCollectionItems)
        {
            // Without an active document no template is loaded and the building list stays null.
            if (Application.ActiveDocument == null)
            {
                return;
            }
            this.InitializeTemplateFile(Strings.strFacadeAreasTemplateFile);

            this.BuildingsFacadesCollectionItems = buildingsFacadesCollectionItems;
        }

        /// <summary>
        /// Used by Clone; the base copies its own state, then CopyTo adds PrintDoc.
        /// </summary>
        private QuantitySurveyReportDataFacades(QuantitySurveyReportDataFacades source)
            : base(source)
        {
            source.CopyTo(this);
        }

        #region public Properties

        public bool PrintDoc { get; set; }

        /// <summary>
        /// Not copied by CopyTo, so a clone has a null list.
        /// </summary>
        public List<Facade.BuildingFacadesCollectionItem> BuildingsFacadesCollectionItems { get; set; }
        #endregion

        #region public methods

        /// <summary>
        /// Add dialog pages to the <see cref="QuantitySurveyReportDataFacades"/>.
        /// </summary>
        /// <param name="args">The dialog page args.</param>
        /// <returns>Wheter the dialog pages were added to the <see cref="QuantitySurveyReportDataFacades"/>.</returns>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            // Null args add no page and return false.
            if (args == null)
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
        /// Copies the values of <see cref="QuantitySurveyReportDataFacades"/> to the destination.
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
            var downcastedDestination = destination as QuantitySurveyReportDataFacades;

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
            return new QuantitySurveyReportDataFacades(this);
        }
        #endregion
       
        #region private methods

        /// <summary>
        /// Copies the state of the current instance to the given target.
        /// </summary>
        /// <param name="target">The Object where the copy should be put in.</param>
        private void CopyTo(QuantitySurveyReportDataFacades target)
        {
            // Only PrintDoc is carried over.
            target.PrintDoc = this.PrintDoc;
        }
        #endregion
    }
}
