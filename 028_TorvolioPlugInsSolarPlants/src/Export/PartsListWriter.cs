/*
 * Builds a parts-list report from the solar modules in the active document and from the plants
 * chosen in the export settings. The constructor rebuilds the solar data, counts module panels per
 * distinct plant section, computes the yields, and registers the yield, reimbursement and version
 * values as report variables. The second constructor also adds a parts list for plants of the
 * handler. Write keeps only the plants whose ID is selected, numbers their items and hands them to
 * the base writer; for a report export it first asks for the target file. A private helper renders
 * a view to a portrait image.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Reflection;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Settings;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Export
{
    internal class PartsListWriter : AECReportWriter
    {
        #region Constructor / Destructor

        /// <summary>
        /// Any exception during setup is logged and swallowed, so the writer is still created but
        /// may lack some export variables.
        /// </summary>
        public PartsListWriter(PartsListExportProps reportData, BaseSolarData solarData) : base(reportData, false)
        {
            try
            {
                solarData.Rebuild();
                var solarProps = solarData.Props;
                // Negative Y is passed to every PlantSection as the project's up direction.
                var globalUpProject = new Vector3(Vector3.negativeUnitY);

                //Alle Modulfelder in eine Liste laden
                var solarPanels = new List<BaseSolarPanel>();
                // Scans only the objects nested one level inside foils of the document group,
                // keeping panels whose properties are set and whose panel type is SolarModule.
                foreach (IBaseObject baseObject in Application.ActiveDocument.DocumentGroup.BaseObjectList)
                {
                    var foil = baseObject as BFoil;

                    if (foil != null)
                    {
                        foreach (IBaseObject obj in foil.BaseObjectList)
                        {
                            var solarPanel = obj as BaseSolarPanel;
                            if (solarPanel != null && solarPanel.SolarPanelProps != null &&
                                solarPanel.SolarPanelProps.PanelType == BaseRoofPanelProperties.RoofPanelType.SolarModule)
                                solarPanels.Add(solarPanel);
                        }
                    }
                }

                var plantSections = new List<PlantSection>();
                foreach (var solarPanel in solarPanels)
                {
                    var modulePlantSection = new PlantSection(solarProps, solarPanel, globalUpProject);

                    // IndexOf matches by equality, so panels with equal sections share one entry,
                    // whose NumberOfModules grows by one for each further panel. For example,
                    // three panels of which two are equal give two entries.
                    int idx = plantSections.IndexOf(modulePlantSection);
                    if (idx < 0)
                        plantSections.Add(modulePlantSection);
                    else
                    {
                        plantSections[idx].NumberOfModules++;
                    }
                }

                // Computes the yield figures that are read from solarProps below, so the variables
                // are added only after this call.
                solarData.Compute(false);

                this.CreateProjectData();
                #region Rentabilitätsformularvariabeln hinzufügen

                // Reimbursement values are scaled by the presentation factor of unitCurr; without
                // that unit the factor stays 1 and the token falls back to the euro sign.
                double factorCurr= 1;
                var unitCurr = GlobalConfig.Units[14];
                if (unitCurr != null)
                    factorCurr = unitCurr.PresentationDescription.Factor;

                ExportVariables.Add(Strings.strReportRegionalSolarYields, solarProps.RegionalSolarYields);
                ExportVariables.Add(Strings.strReportModuleArea, solarProps.ModuleArea);
                ExportVariables.Add(Strings.strReportNumberOfModules, solarProps.NumberOfModules);
                ExportVariables.Add(Strings.strReportSumPeakPower, solarProps.SumPeakPower);
                ExportVariables.Add(Strings.strReportPeakPowerPerSquareMeter, solarProps.PeakPowerPerSquareMeter);
                ExportVariables.Add(Strings.strReportEnergyPerSquareMeter, solarProps.EnergyPerSquareMeter);
                ExportVariables.Add(Strings.strReportEnergyPerYear, solarProps.EnergyPerYear);
                ExportVariables.Add(Strings.strReportReimbursementPerYear, solarProps.ReimbursementPerYear * factorCurr);
                ExportVariables.Add(Strings.strReportReimbursementPerSquareMeter, solarProps.ReimbursementPerSquareMeter * factorCurr);
                ExportVariables.Add(Strings.strReportReimbursementAverage, solarProps.ReimbursementAverage * factorCurr);
                ExportVariables.Add(Strings.strReportCurrencyToken, unitCurr != null ? unitCurr.PresentationDescription.Token : "€");
                // Version of the assembly that contains this writer.
                ExportVariables.Add(Strings.strProgramVersion, Assembly.GetExecutingAssembly().GetName().Version.ToString());
                #endregion
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
            }

        }

        public PartsListWriter(PartsListHandler handler, PartsListExportProps reportData, BaseSolarData solarData) : this(reportData, solarData)
        {
            // Starts at 1, so the first entry of the handler's plant list is never added. Plants
            // are put into PlantsToExport by ID.
            for (int i = 1; i < handler.PlantList.Count; i++)
            {
                PlantListItem plantListItem = handler.PlantList[i];
                // Each built parts list is both listed and selected, so Write exports all of them
                // unless the selection is changed.
                var plant = handler.BuildPartsList(plantListItem.Guid);
                reportData.PlantsList.Add(plant);
                reportData.PlantsToExport.Add(plant.ID);
            }
        }
        #endregion

        #region public

        /// <summary>
        /// Returns OwnerNotPresent when the settings are not PartsListExportProps and Abort when
        /// the file request fails; otherwise it returns the base writer's result.
        /// </summary>
        public override ExportError Write(ExportMode exportMode)
        {
            var partsListProps = Props as PartsListExportProps;
            if (partsListProps == null)
                return ExportError.OwnerNotPresent;

            List<PlantPartsList> exportPLants = new List<PlantPartsList>();

            // Keeps the order of PlantsList and exports a plant only if its ID is in
            // PlantsToExport.
            foreach (PlantPartsList pl in partsListProps.PlantsList)
            {
                if (partsListProps.PlantsToExport.Contains(pl.ID))
                    exportPLants.Add(pl);
            }

            foreach (PlantPartsList plantPartsList in exportPLants)
            {
            
                // Positions restart at 1 for each plant: a plant with three items gets 1, 2 and 3,
                // and the next plant starts again at 1.
                int currentPos = 1;
                foreach (PlantPartsListItem partsList in plantPartsList.ItemList)
                {
                    partsList.Position = currentPos++;
                }
            }

            // The selected plants are stored in genericExportList before base.Write runs.
            this.genericExportList = exportPLants;

            // The file request happens only for report exports with SelectExportFile; other modes
            // go straight to the base writer.
            if ((exportMode == ExportMode.ExportReport) &&
                partsListProps.SelectExportFile &&
                !GetExportFile())
                return ExportError.Abort;

            return base.Write(exportMode);
        }

        #endregion

        #region private

        /// <summary>
        /// Erzeugt Abbild der Fläche in der aktiven Ansicht, die zum Export verwendet werden soll
        /// </summary>
        /// <param name="actView">Ansicht, die abgebildet werden soll</param>
        /// <returns>Bild</returns>
        private Image CreateImageFromView(IView actView)
        {
            // Fallback size, used when the view map is not a ViewMapGeo.
            int width = 1200;
            int height = 900;

            var viewMap = actView.ViewMap as ViewMapGeo;
            if (viewMap != null)
            {
                width = viewMap.ViewForm.ClientRectangle.Width;
                height = viewMap.ViewForm.ClientRectangle.Height;
            }

            Image fileImage = null;
            var renderSettings = new RenderSettings();
            renderSettings.CurrentFileFormat = ImageFormat.Jpeg;
            renderSettings.ImageWidth = width;
            renderSettings.ImageHeight = height;

            var viewMap2D = actView.ViewMap as ViewMap2D;
            // The 2D path draws into a new 32-bit ARGB bitmap of the view size; a zero width or
            // height skips it.
            if (viewMap2D != null && renderSettings.ImageWidth != 0 &&
                renderSettings.ImageHeight != 0)
            {
                fileImage = new Bitmap(renderSettings.ImageWidth, renderSettings.ImageHeight,
                    PixelFormat.Format32bppArgb);
                viewMap2D.DrawAllToImage(fileImage);
            }
            else
            {
                var viewMap3D = actView.ViewMap as ViewMap3D;

                if (viewMap3D != null)
                {
                    // The camera is built from clones of the view's current position, target and
                    // up vector, plus its projection mode and field of view.
                    var viewPoint = viewMap3D.ExtractViewPoint();
                    var camNode = SceneManager.CreateCameraNode();
                    camNode.Position = (Vector3) viewPoint.Position.Clone();
                    camNode.Target = (Vector3) viewPoint.Target.Clone();
                    camNode.Up = (Vector3) viewPoint.Up.Clone();
                    camNode.Ortho = viewPoint.Ortho;
                    camNode.FieldOfView = viewPoint.FieldOfView;

                    fileImage = viewMap3D.Renderer.RenderToImage(
                        viewMap3D.SceneGraph,
                        camNode,
                        width,
                        height);
                }
            }

            var imageMap = fileImage as Bitmap;
            // When nothing was rendered, a blank 32 by 32 bitmap is returned.
            if (imageMap == null)
                return new Bitmap(32, 32);

            // Portrait images are returned as they are; a square image is rotated too, because the
            // test is strictly less than.
            if (imageMap.Width < imageMap.Height)
                return imageMap;

            //Wenn das Bild ein Querformat hat, dann drehen wir es ins Hochformat
            var rotBitmap = new Bitmap(imageMap.Height, imageMap.Width);

            // Turns the image 90 degrees clockwise: pixel (x, y) goes to (H-1-y, x), where H is
            // the source height. In a 4 by 3 image the top-left pixel lands at (2, 0), the
            // top-right corner of the 3 by 4 result.
            for (int y = 0; y < imageMap.Height; y++)
            {
                for (int x = 0; x < imageMap.Width; x++)
                {
                    rotBitmap.SetPixel(rotBitmap.Width-1-y, x, imageMap.GetPixel(x, y));
                }
            }
            // The source bitmap is disposed, and the caller owns the returned one.
            imageMap.Dispose();

            return rotBitmap;
        }
        #endregion
    }
}
