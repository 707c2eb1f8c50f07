/*
 * Builds the 2D symbol list. Write reads the search option from the report data and collects
 * symbols from one scope: the whole document, every building, the current building, the current
 * story or the current selection. It groups the symbols by the logical name that GetLogicalName
 * reads from each symbol's file. Each group holds a name and the number of symbols that share it,
 * and the number of groups is also added as an export variable named after the scope. The grouped
 * list goes to the inherited export list before the base Write is called to finish the export.
 */
using System;

using Torvolio.CaltaRa;
using Torvolio.CyCore.Export;
using System.Collections.Generic;

//Torvolio.CyCore Elemente
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CaltaRa.Model;

//Torvolio.CyUtil Elemente
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Serialization;
using Torvolio.PlugIns.ItemList2D.Resources;

namespace Torvolio.PlugIns.ItemList2D.Export
{
	public class ItemList2DReportWriter : AECReportWriter
	{
        /// <summary>
        /// The data object passed here is the one that Write reads back through Props.
        /// </summary>
        public ItemList2DReportWriter(ReportData data)
            : base(data, false)
        {
        }

        /// <summary>
        /// Reports die Infos aus dem Projekt raus
        /// </summary>
        /// <param name="exportMode"></param>
        /// <returns></returns>
        public override ExportError Write(ExportMode exportMode)
        {
            // If the cast fails, reportData is null; no branch then runs and an empty list is
            // exported.
            ItemList2DReportData reportData = this.Props as ItemList2DReportData;
            // One list is shared by whichever branch runs. Entries are unique by logical name, and
            // Count adds up their occurrences.
            List<ItemList2DExportInfo> reportList = new List<ItemList2DExportInfo>();
            //Initalisieren der Environment
            BEnvironment env = AECManager.GetEnvironment(Application.ActiveDocument);
            // Without an environment this returns NoData before anything is written or
            // any export file is asked for.
            if (env != null)
            {
                if (reportData != null)
                {
                    // The value 0 is All. Each branch tests a different single value, so at most
                    // one of them collects symbols.
                    if (reportData.SearchOptions == 0)
                    {
                        foreach (BSymbol elem in env.Document.FindBaseObjectsByType<BSymbol>(true, null, false))
                        {
                            // Each occurrence loads its symbol file again through GetLogicalName,
                            // even when its name has already been counted.
                            string logicalName = GetLogicalName(elem);

                            // prüfen, ob es das Symbol schon mal gab
                            ItemList2DExportInfo existingSymbol = reportList.Find(delegate (ItemList2DExportInfo info) { return info.Name == logicalName; });
                            // Grouping example: symbols whose files give the names A, A and B end
                            // as A with Count 2 and B with Count 1. Find scans the whole list each
                            // time, so the work grows with the number of symbols times the number
                            // of distinct names. A null name matches other null names and forms
                            // one group.
                            if (existingSymbol != null)
                                existingSymbol.Count++;
                            else
                            {
                                ItemList2DExportInfo exportInfo = new ItemList2DExportInfo();
                                exportInfo.Name = logicalName;
                                exportInfo.Count = 1;
                                reportList.Add(exportInfo);
                            }
                        }

                        // The variable holds the number of distinct names, 2 in the example above,
                        // not the number of symbols.
                        this.ExportVariables.Add("Komplett", reportList.Count);
                    }

                    if (reportData.SearchOptions == ItemList2DSearchOptions.Buildings)
                    {
                        foreach (BBuilding building in env.Buildings)
                        {
                            // The symbol list is rebuilt for each building, but reportList is not,
                            // so a name found in several buildings is summed into one entry.
                            List<BSymbol> symbolList = new List<BSymbol>();
                            foreach (BStory story in building.Stories)
                            {
                                // Only entries that are BFoil are searched; other base objects in
                                // the story's foil list are skipped.
                                foreach (IBaseObject foilBase in story.Foils.BaseObjectList)
                                {
                                    BFoil foil = foilBase as BFoil;
                                    if (foil != null)
                                    {
                                        // alle Symbole der Folie holen
                                        foreach (BSymbol symbol in story.Document.FindBaseObjectsByType<BSymbol>(true, foil, true))
                                        {
                                            symbolList.Add(symbol);
                                        }
                                    }
                                }
                            }

                            foreach (BSymbol elem in symbolList)
                            {
                                string logicalName = GetLogicalName(elem);

                                // prüfen, ob es das Symbol schon mal gab
                                ItemList2DExportInfo existingSymbol = reportList.Find(delegate (ItemList2DExportInfo info) { return info.Name == logicalName; });
                                if (existingSymbol != null)
                                    existingSymbol.Count++;
                                else
                                {
                                    ItemList2DExportInfo exportInfo = new ItemList2DExportInfo();
                                    exportInfo.Name = logicalName;
                                    exportInfo.Count = 1;
                                    reportList.Add(exportInfo);
                                }
                            }
                        }

                        // This is added once after all buildings, with the count of distinct names
                        // over all of them.
                        this.ExportVariables.Add("Alle Gebäude", reportList.Count);
                    }


                    if (reportData.SearchOptions == ItemList2DSearchOptions.CurrentBuilding)
                    {
                        List<BSymbol> symbolList = new List<BSymbol>();
                        // With no current building nothing is collected and, unlike the other
                        // scopes, no export variable is added.
                        if (env.CurrentBuilding != null)
                        {
                            foreach (BStory story in env.CurrentBuilding.Stories)
                            {
                                foreach (IBaseObject foilBase in story.Foils.BaseObjectList)
                                {
                                    BFoil foil = foilBase as BFoil;
                                    if (foil != null)
                                    {
                                        // alle Symbole der Folie holen
                                        foreach (BSymbol symbol in story.Document.FindBaseObjectsByType<BSymbol>(true, foil, true))
                                        {
                                            symbolList.Add(symbol);
                                        }
                                    }
                                }
                            }
                            foreach (BSymbol elem in symbolList)
                            {
                                string logicalName = GetLogicalName(elem);

                                // prüfen, ob es das Symbol schon mal gab
                                ItemList2DExportInfo existingSymbol = reportList.Find(delegate (ItemList2DExportInfo info) { return info.Name == logicalName; });
                                if (existingSymbol != null)
                                    existingSymbol.Count++;
                                else
                                {
                                    ItemList2DExportInfo exportInfo = new ItemList2DExportInfo();
                                    exportInfo.Name = logicalName;
                                    exportInfo.Count = 1;
                                    reportList.Add(exportInfo);
                                }
                            }

                            this.ExportVariables.Add("Aktuelles Gebäude", reportList.Count);
                        }
                    }

                    if (reportData.SearchOptions == ItemList2DSearchOptions.CurrentStory)
                    {
                        List<BSymbol> symbolList = new List<BSymbol>();
                        // Both the current building and its current story must exist; otherwise
                        // the list stays empty, and the variable below is still added with 0.
                        if (env.CurrentBuilding != null && env.CurrentBuilding.CurrentStory != null)
                        {
                            foreach (IBaseObject foilBase in env.CurrentBuilding.CurrentStory.Foils.BaseObjectList)
                            {
                                BFoil foil = foilBase as BFoil;
                                if (foil != null)
                                {
                                    // alle Symbole der Folie holen
                                    foreach (BSymbol symbol in env.CurrentBuilding.CurrentStory.Document.FindBaseObjectsByType<BSymbol>(true, foil, true))
                                    {
                                        symbolList.Add(symbol);
                                    }
                                }
                            }
                        }

                        foreach (BSymbol elem in symbolList)
                        {
                            string logicalName = GetLogicalName(elem);

                            // prüfen, ob es das Symbol schon mal gab
                            ItemList2DExportInfo existingSymbol = reportList.Find(delegate (ItemList2DExportInfo info) { return info.Name == logicalName; });
                            if (existingSymbol != null)
                                existingSymbol.Count++;
                            else
                            {
                                ItemList2DExportInfo exportInfo = new ItemList2DExportInfo();
                                exportInfo.Name = logicalName;
                                exportInfo.Count = 1;
                                reportList.Add(exportInfo);
                            }
                        }

                        this.ExportVariables.Add("Aktuelle Etage", reportList.Count);
                    }

                    if (reportData.SearchOptions == ItemList2DSearchOptions.SelectedObjects)
                    {
                        // The whole document is searched, and a symbol is kept only if the active
                        // document's selection contains it, so selected objects that are not
                        // symbols add nothing.
                        foreach (BSymbol elem in env.Document.FindBaseObjectsByType<BSymbol>(true, null, true))
                        {
                            if (Application.ActiveDocument.SelectedObjects.Contains(elem))
                            {
                                string logicalName = GetLogicalName(elem);

                                // prüfen, ob es das Symbol schon mal gab
                                ItemList2DExportInfo existingSymbol = reportList.Find(delegate (ItemList2DExportInfo info) { return info.Name == logicalName; });
                                if (existingSymbol != null)
                                    existingSymbol.Count++;
                                else
                                {
                                    ItemList2DExportInfo exportInfo = new ItemList2DExportInfo();
                                    exportInfo.Name = logicalName;
                                    exportInfo.Count = 1;
                                    reportList.Add(exportInfo);
                                }
                            }
                        } 
                        this.ExportVariables.Add("Selektiert", reportList.Count);
                    }


                    if(reportData.SearchOptions== ItemList2DSearchOptions.Terrain) { }

 

                }
            }
            else 
            {   
                return ExportError.IllegalArgument;             
            }
            // The grouped list is handed to the inherited field before the base Write runs,
            // whatever the mode.
            genericExportList = reportList;

            // Only the export (printer) mode asks for the export file here. Without one, the write stops before
            // any output.
            if (exportMode == ExportMode.Silent)
            {
                if (!GetExportFile())
                    return ExportError.ExportFileNotSet;
            }


            return base.Write(exportMode);
        }

        private string GetLogicalName(BSymbol symbol)
        {
            // The loader is picked from the symbol registry by the extension of the symbol's file
            // name. If there is no loader, or it is not a SymbolLoader, the method returns null.
            SymbolLoader loader = IOManager.IORegistry[CyFileType.Symbol].FindLoaderByExtension(symbol.FileName) as SymbolLoader;
            if (loader != null)
            {
                // The file name is resolved against the registry's default paths and then loaded.
                // The name is read from the loader after the load, so every call reloads the file.
                loader.Load(IOManager.IORegistry[CyFileType.Symbol].DefaultPaths.GetAbsolutePath(symbol.FileName));
                return loader.LogicalName;
            }
            return null;
        }

	}
}
