/*
 * Collects the power symbols of the active document's environment and builds a tree of buildings,
 * stories and rooms for the report writer. Symbols in a room are grouped by name, with one item
 * for each distinct name. Write stops with NoData, without a report, when there is no environment
 * or when no room holds any symbol. Otherwise it hands the tree to the base writer as its generic
 * export list and asks for an export file. Only then does the base class write the report.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.PlugIns.PowerPlan.Properties;

namespace Torvolio.PlugIns.PowerPlan.Export
{
    /// <summary>
    /// Writes the power plan of the active project: per building, story and room the power
    /// symbols of the room, counted per kind, handed as a tree to the report.
    /// </summary>
    public class PowerPlanExportWriter : AECReportWriter
    {
        public PowerPlanExportWriter(ReportData data)
            : base(data, false)
        {
        }

        public override ExportError Write(ExportMode exportMode)
        {
            BEnvironment env = AECManager.GetEnvironment(CyCore.Application.ActiveDocument);
            if (env == null)
                return ExportError.NoData;

            List<PowerSymbol> symbols = env.Document.FindBaseObjectsByType<PowerSymbol>(true);
            List<BuildingInfo> buildings = new List<BuildingInfo>();
            int itemCount = 0;
            foreach (BBuilding building in env.Buildings)
            {
                BuildingInfo buildingInfo = new BuildingInfo(building.Props.ObjectName);
                foreach (BStory story in building.Stories)
                {
                    StoryInfo storyInfo = new StoryInfo(story.Props.ObjectName);
                    foreach (BRoom room in story.Rooms)
                    {
                        RoomInfo roomInfo = new RoomInfo(room.Props.ObjectName);
                        // A symbol is matched against each room whose guid it references. A symbol
                        // that references two rooms is therefore listed in both and adds two to
                        // itemCount, and a symbol that references no room is left out of the
                        // report.
                        foreach (PowerSymbol symbol in symbols.FindAll(s => s.ReferencedGuids.Contains(room.ObjectGuid)))
                        {
                            string name = GetItemName(symbol);
                            // Grouping is by the name from GetItemName. For example, two unnamed
                            // Socket2 symbols in one room give one item: the first adds a new
                            // PowerItem and the second raises that item's Count.
                            PowerItem item = roomInfo.PowerItems.Find(i => i.Description == name);
                            if (item != null)
                                item.Count++;
                            else
                                roomInfo.PowerItems.Add(new PowerItem(name));
                            itemCount++;
                        }
                        storyInfo.Rooms.Add(roomInfo);
                    }
                    buildingInfo.Stories.Add(storyInfo);
                }
                buildings.Add(buildingInfo);
            }

            // Rooms without symbols still stay in the tree. The export stops only when no symbol
            // was found in any room at all.
            if (itemCount == 0)
            {
                MessageBox.Show(Resources.strNoPowerItems);
                return ExportError.NoData;
            }
            // The list is set before the export file is chosen, so it is already in place when the
            // base Write reads it.
            genericExportList = buildings;
            if (!GetExportFile())
                return ExportError.ExportFileNotSet;
            return base.Write(exportMode);
        }

        /// <summary>
        /// The symbol's name, else the name of its kind.
        /// </summary>
        private static string GetItemName(PowerSymbol symbol)
        {
            string name = symbol.Props?.ObjectName;
            // A null Props or an empty name falls back to the kind's enum name, such as "Socket2",
            // so unnamed symbols of one kind are counted together.
            return string.IsNullOrEmpty(name) ? symbol.PowerSymbolType.ToString() : name;
        }
    }
}
