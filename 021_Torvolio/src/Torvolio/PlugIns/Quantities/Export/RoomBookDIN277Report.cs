/*
 * Builds the data list for a room book report from the active document and hands it to the base
 * report writer. Write picks the shape of the list by the concrete settings type. For
 * RoomBookWoFlVExportData it is a flat list of ApartmentInfo entries; for RoomBookDIN277ExportData
 * it is a list of BuildingInfo with their stories and rooms, plus the two display switches as
 * export variables. Only rooms whose GUID is in the settings' RoomGuids take part. Without an
 * environment it stops with NoEnvironment; in Export mode a cancelled file choice yields
 * CancelByUser before base.Write runs.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Quantities;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using System;
using System.Collections.Generic;

namespace Torvolio.PlugIns.Quantities.Export
{
    internal class RoomBookDIN277Report : AECReportWriter
    {
        internal RoomBookDIN277Report(RoomBookExportData data, bool Gui) : base(data, Gui) { }

        public override ExportError Write(ExportMode exportMode)
        {
            // Stays null when Data is missing or is another settings type, and genericExportList
            // is then set to null.
            object exportList = null;
            RoomBookExportData Data = Props as RoomBookExportData;
            BEnvironment env = AECManager.GetEnvironment(CyCore.Application.ActiveDocument);
            List<ApartmentInfo> aptInfos = new List<ApartmentInfo>();

            if (env != null)
            {
                if (Data != null)
                {
                    if (Data is RoomBookWoFlVExportData)
                    {
                        List<ApartmentInfo> bldAptInfos = new List<ApartmentInfo>();

                        // Each building gets a collector entry, named after the building, for
                        // selected rooms that belong to no apartment.
                        foreach (BBuilding building in env.Buildings)
                        {
                            ApartmentInfo bldAptInfo = new ApartmentInfo(building.Props.ObjectName, 0, 0, building.Apartments.Count, building.Props.ObjectName, true);
                            // Every apartment yields one entry, even when none of its rooms is
                            // selected.
                            foreach (BApartment apt in building.Apartments)
                            {
                                ApartmentProperties aptProps = apt.Properties.GetTypedObject(typeof(ApartmentProperties)) as ApartmentProperties;
                                // Both counts are passed as 0 for every apartment.
                                int numOfParents = 0;
                                int numOfChildren = 0;
                                // An apartment without ApartmentProperties counts as enclosed.
                                bool enclosed = true;
                                if (aptProps != null)
                                {
                                    enclosed = aptProps.IsEnclosed;
                                }

                                ApartmentInfo aptInfo = new ApartmentInfo(apt.Props.ObjectName, numOfParents, numOfChildren, building.Apartments.Count, building.Props.ObjectName, enclosed);
                                foreach (BRoom room in apt.Props.Rooms)
                                {
                                    if (Data.RoomGuids.Contains(room.ObjectGuid))
                                    {
                                        RoomInfo roomInfo = new RoomInfo(room);
                                        aptInfo.RoomList.Add(roomInfo);
                                    }
                                }

                                aptInfos.Add(aptInfo);
                            }

                            // Only rooms with no apartment are taken from the stories here, so no
                            // room lands both in an apartment entry and in the collector.
                            foreach (BStory story in building.Stories)
                            {
                                foreach (BRoom room in story.Rooms)
                                {
                                    if (room.Props.Apartment == null && Data.RoomGuids.Contains(room.ObjectGuid))
                                    {
                                        RoomInfo roomInfo = new RoomInfo(room);
                                        bldAptInfo.RoomList.Add(roomInfo);

                                    }
                                }
                            }

                            // The collector entry is kept only when it holds at least one room.
                            if (bldAptInfo.RoomList.Count > 0)
                            {
                                bldAptInfos.Add(bldAptInfo);
                            }

                        }//end of for each building
                        // Collector entries of all buildings follow after all apartment entries;
                        // for buildings B1 and B2 the order is B1's apartments, B2's apartments,
                        // then B1's collector and B2's collector.
                        aptInfos.AddRange(bldAptInfos);
                        exportList = aptInfos;
                    }
                    else if (Data is RoomBookDIN277ExportData)
                    {
                        List<BuildingInfo> buildingList = new List<BuildingInfo>();
                        foreach (BBuilding building in env.Buildings)
                        {
                            // The building area and formula come from the usable-area result of
                            // the whole building, whichever rooms are selected.
                            CyCore.Quantities.AreaResult resultBuilding = building.GetAreaResult(BRoom.AreaType.Usable);
                            BuildingInfo buildingInfo = new BuildingInfo(building.Props.ObjectName, resultBuilding.Formula, resultBuilding.Area);
                            foreach (BStory story in building.Stories)
                            {
                                StoryInfo storyInfo = new StoryInfo(story);
                                var normalRooms = new List<RoomInfo>();
                                // Selected rooms are grouped by boundary type so that BoundBy
                                // rooms come first, then ScaleBy, then BoundByAndScaleBy; rooms
                                // with any other boundary type are left out.
                                var zwischs = new List<RoomInfo>();
                                var specialShapes = new List<RoomInfo>();
                                foreach (BRoom room in story.Rooms)
                                {
                                    if (Data.RoomGuids.Contains(room.ObjectGuid))
                                    {
                                        RoomInfo roomInfo = new RoomInfo(room);
                                        if (room.AreaProps.Bounds == RoomAreaProperties.BoundaryType.BoundBy)
                                        {
                                            normalRooms.Add(roomInfo);
                                        }
                                        else if (room.AreaProps.Bounds == RoomAreaProperties.BoundaryType.ScaleBy)
                                        {
                                            zwischs.Add(roomInfo);
                                        }
                                        else if (room.AreaProps.Bounds == RoomAreaProperties.BoundaryType.BoundByAndScaleBy)
                                        {
                                            specialShapes.Add(roomInfo);
                                        }
                                    }
                                }
                                // Example: rooms in story order S (ScaleBy), N1 (BoundBy), X
                                // (BoundByAndScaleBy), N2 (BoundBy) end up as N1, N2, S, X.
                                storyInfo.RoomListDin277.AddRange(normalRooms);
                                storyInfo.RoomListDin277.AddRange(zwischs);
                                storyInfo.RoomListDin277.AddRange(specialShapes);
                                // Stories without selected rooms are dropped, and buildings are
                                // dropped when none of their stories is kept.
                                if (storyInfo.RoomListDin277.Count > 0)
                                {
                                    buildingInfo.StoryList.Add(storyInfo);
                                }
                            }

                            if (buildingInfo.StoryList.Count > 0)
                            {
                                buildingList.Add(buildingInfo);
                            }
                        }
                        exportList = buildingList;

                        {
                            // Props is a RoomBookDIN277ExportData here, since this branch is
                            // entered only for that type.
                            RoomBookDIN277ExportData exportDataPlus = Props as RoomBookDIN277ExportData;
                            // The switches reach the template as export variables named by
                            // localized resource strings.
                            ExportVariables.Add(ResourceHelper.GetString("strExportShowVolume"), exportDataPlus.ShowVolume);
                            ExportVariables.Add(ResourceHelper.GetString("strExportShowArea"), exportDataPlus.ShowArea);
                        }
                    }
                }


            }
            else
                return ExportError.NoEnvironment;


            // Stored in the inherited genericExportList before base.Write is called.
            genericExportList = exportList;
            // In Export mode the target file is asked for first, and declining it ends the export.
            if (exportMode == ExportMode.Export && !GetExportFile())
                return ExportError.CancelByUser;

            return base.Write(exportMode);
        }
    }



}
