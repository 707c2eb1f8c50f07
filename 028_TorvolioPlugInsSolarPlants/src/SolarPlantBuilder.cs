/*
 * Builds solar installations in a document: BuildRoofPlant places a panel plant on a sloped roof
 * crease, and BuildFlatRoofPlant places a solar area over a flat contour. Both methods fetch a
 * base-property list from Application.BaseProps, add default property objects when the list is
 * empty, and change the objects in that list before creating the element. The roof path configures
 * and computes the plant, then inserts it under the roof element with an undo entry while view
 * managers are disabled. The flat path inserts the area first, then replaces its row properties
 * and sets up its grid between InitializeUpdate and FinalizeUpdate. SetLocationData has an empty
 * body.
 */
using System;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants;
using Torvolio.PlugIns.SolarPlants.Flat;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard;

namespace Torvolio.PlugIns.SolarPlants
{
    public class SolarPlantBuilder : ISolarPlantBuilder
    {
        #region ISolarPlantBuilder Members
        
        public void BuildRoofPlant(Document doc, Torvolio.CaltaRa.Elements.Roof.RoofCrease roofCrease, int x, int y, int numberOfModulesToRemove)
        {
            // The list registered for BaseSolarPlant at index 0 is used, and three default
            // property objects are added when it is empty so that the typed lookups below can find
            // them.
            BasePropertiesCollList list = Application.BaseProps.FindBasePropertiesList(typeof(BaseSolarPlant), 0);
            if (list.Count == 0)
            {
                list.Add(new BaseSolarPlantProperties());
                list.Add(new BaseSolarPanelProperties(typeof(BaseSolarPlant), 0));
                list.Add(new RoofMountingProfileSystemProperties());
            }

            BaseSolarPlantProperties plantProps = list.GetTypedObject(typeof(BaseSolarPlantProperties)) as BaseSolarPlantProperties;
            if (plantProps != null)
            {
                plantProps.AreaBorder = 0.2;
                plantProps.FixOffset = false;
                // MaxModules is on only when x is 0, meaning no explicit grid size was given; with
                // x = 4 it is off and CountX/CountY are set further down.
                plantProps.MaxModules = x == 0;
            }

            BaseSolarPanelProperties panelProps = list.GetTypedObject(typeof(BaseSolarPanelProperties)) as BaseSolarPanelProperties;
            RoofMountingProfileSystemProperties mountingProps = list.GetTypedObject(typeof(RoofMountingProfileSystemProperties)) as RoofMountingProfileSystemProperties;
            // If any typed lookup fails, nothing is built, although plantProps may already have
            // been changed above.
            if (plantProps == null || panelProps == null || mountingProps == null)
            {
                return;
            }

                mountingProps.CalculateOptLaying = true;
                
                BaseSolarPlant plant = new BaseSolarPlant(doc, null, null, Vector3.zeroVector, list, true);
                plant.AutoValidateRoofCrease = false;
                plant.SetParentRoof(roofCrease.ParentRoof);
                plant.SetParentRoofCrease(roofCrease);
                plant.PanelProps.Orientation = PanelOrientation.Landscape2;
                mountingProps.CrossProfileDirection = Torvolio.PlugIns.SolarPlants.Plants.MountingDirection.None;
                mountingProps.UpdateProperties(plant.PanelProps, plant.PlantProps, true);
                // Only the first surface of the crease is used; its center becomes the plant
                // position when an explicit grid is requested.
                Poly3 boundingPoly = roofCrease.GetSurfaces()[0];
                if (x > 0)
                {
                    plantProps.CountX = x;
                    plantProps.CountY = y;
                    
                    // The transform is rebuilt from scratch: first the rotation from
                    // RefNormalRotationZ, then the move to the surface center.
                    plant.Transformation.Reset();
                    plant.Transformation.RotateZ(plant.RefNormalRotationZ);
                    plant.Transformation.Move(boundingPoly.GetCenter());

                    // Clears only the IsSolarPanel bit in each CountX by CountY cell and keeps any
                    // other flags; a cell holding IsSolarPanel plus another flag ends up with just
                    // the other flag.
                    for (int i = 0; i < plantProps.CountX; i++)
                    {
                        for (int j = 0; j < plantProps.CountY; j++)
                        {
                            int cellValue = (int)plantProps.MountingGrid[i, j];
                            if (FlagSet.AnyFlagsSet(cellValue, MountingGridFieldFlags.IsSolarPanel))
                            {
                                // Remove IsSolarPanel flag from each cell
                                FlagSet.RemoveFlag(ref cellValue, (int)MountingGridFieldFlags.IsSolarPanel);
                                plantProps.MountingGrid[i, j] = (MountingGridFieldFlags)cellValue;
                            }
                        }
                    }

                    // The last numberOfModulesToRemove entries of the first grid dimension in
                    // column 0 are then set to exactly IsSolarPanel, which overwrites other flags;
                    // with a length of 5 and a value of 2, cells [3,0] and [4,0] are set, and a
                    // value above the length gives a negative start index that throws outside the
                    // try block.
                    if (numberOfModulesToRemove > 0)
                    {
                        for (int i = plantProps.MountingGrid.GetLength(0) - numberOfModulesToRemove; i < plantProps.MountingGrid.GetLength(0); i++)
                        {
                            plantProps.MountingGrid[i, 0] = MountingGridFieldFlags.IsSolarPanel;
                        }
                    }
                }

                // The plant is computed with the final grid before it enters the document.
                plant.UpdateSolarPlant(true, true, true, true);
                // View managers are re-enabled in the finally block only when this call returns
                // true.
                bool oldDisableAllViewMans = doc.DisableAllViewMans(ViewManEnableToggleFlags.NoRendering);
                try
                {
                    // The roof element leaves the views, receives the plant as a child, has the
                    // insert wrapped in one undo entry, and then returns to the views.
                    doc.ViewManRemove(roofCrease.ParentRoofElement, false);
                    roofCrease.ParentRoofElement.AddChildElement(plant, false);
                    doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Inserted, Torvolio.CaltaRa.ResourceHelper.GetString("strSolarPanelPlural"));
                    doc.Insert(plant, roofCrease.ParentRoofElement.Foil, Torvolio.CaltaRa.ResourceHelper.GetString("strSolarPanelPlural"));
                    doc.DocUndoManager.CloseEntry();
                    doc.ViewManInsert(roofCrease.ParentRoofElement, false);
                }
                catch (Exception e)
                {
                    // Exceptions are logged and not rethrown, so the caller gets no signal; a
                    // throw before CloseEntry leaves that call skipped.
                    Logging.Log("SolarPlantBuilder.BuildRoofPlant", e);
                }
                finally
                {
                    if (oldDisableAllViewMans)
                    {
                        doc.EnableAllViewMans(true);
                    }
                }
        }

        public void BuildFlatRoofPlant(Document doc, Poly3Ex poly, Vector3 position, Vector3 xDirection, Vector3 yDirection)
        {
            // Create the Plant Object and Properties
            BasePropertiesCollList flatPlantListProps = Application.BaseProps.FindBasePropertiesList(typeof(BaseSolarArea), 0);

            // When the list is empty, a SolarAreaProperties object is added so that the typed
            // lookup below can find it.
            if (flatPlantListProps.Count == 0)
            {
                flatPlantListProps.Add(new SolarAreaProperties());
            }

            SolarAreaProperties solarAreaProps = flatPlantListProps.GetTypedObject(typeof(SolarAreaProperties)) as SolarAreaProperties;

            if (solarAreaProps != null)
            {
                // The first contour of poly becomes the outline and every further contour becomes
                // a hole; a poly with three contours gives one outline and two holes.
                solarAreaProps.Contour.Contours.Clear();
                solarAreaProps.Contour.AddContour(poly.Contours[0]);

                if (poly.ContourCount > 1)
                {
                    for (int i = 1; i < poly.ContourCount; i++)
                    {
                        solarAreaProps.Contour.AddHole(poly.Contours[i]);
                    }
                }

                var area = new BaseSolarArea(doc, flatPlantListProps);

                SolarPlants.CurrentFlatSystemPath = SolarPlants.SetCustomViewArgument;
                area.Props.ModuleType = SolarPlants.CurrentFlatSystemPath;
                // The area goes into the active foil before its rows are set up.
                doc.Insert(area, Application.ActiveFoil, string.Empty);

                // Any existing row properties are taken out before InitRows, and a fresh row
                // object is added further down.
                if (area.RowProperties != null)
                {
                    area.Properties.Remove(area.RowProperties);
                }

                area.InitRows();

                // A new GenericFlatProperties is created when none is registered at index 0.
                GenericFlatProperties newAreaBaseProps = Application.BaseProps.FindBasePropertiesList(typeof(BaseSolarArea), 0).GetTypedObject(typeof(GenericFlatProperties)) as GenericFlatProperties ??
                                                           new GenericFlatProperties(typeof(BaseSolarArea), 0);
                area.AddPlantPropsToRows(newAreaBaseProps);

                SolarModulRowProperties rowProps = Application.BaseProps.FindBasePropertiesList(typeof(BaseSolarArea), SolarPlants.RowPropertiesIndex).GetTypedObject(typeof(SolarModulRowProperties)) as SolarModulRowProperties ??
                                                   new SolarModulRowProperties(typeof(BaseSolarArea), SolarPlants.RowPropertiesIndex);
                // The new object takes the registered values, so the edits below apply to it and
                // not to rowProps.
                SolarModulRowProperties newRowProps = new SolarModulRowProperties(typeof(BaseSolarArea), SolarPlants.RowPropertiesIndex);
                newRowProps.CopyValuesFrom(rowProps);

                newRowProps.UseCommonRowDistance = true;
                newRowProps.DistanceToNext = 0.9973;
                area.Properties.Add(newRowProps);

                area.Props.Grid = new GenericFlatGrid(area, newAreaBaseProps.FieldSize);

                // Stays null, so the fallback grid direction is always the X axis.
                Vector2 dominantDirection = null;

                // The flag from InitializeUpdate is handed back to FinalizeUpdate after the grid
                // is initialized.
                bool oldDisableUpdate = area.InitializeUpdate();

                // The origin combines the smallest x and smallest y of the outline, which can come
                // from different vertices; points (2,5), (8,1) and (6,9) give (2,1), with the
                // height taken from the outline plane, or from the XY plane when the outline has
                // none.
                var left = solarAreaProps.Contour[0].GetPointMin(Util.AxisType.X).x;
                var bottom = solarAreaProps.Contour[0].GetPointMin(Util.AxisType.Y).y;
                var plane = solarAreaProps.Contour[0].GetPolygonPlane() ?? Plane.planeXY;
                var origin = new Vector3(left, bottom, plane.GetZHeightAt(left, bottom));

                // The caller's position and axes are used only when all three are non-null.
                if (position != null && xDirection != null && yDirection != null)
                {
                    area.Props.Grid.Initialize(plane, position, xDirection, yDirection);
                }
                else
                {
                    area.Props.Grid.Initialize(plane,
                                               origin, 
                                               dominantDirection != null ? new Vector3(dominantDirection, 0) : new Vector3(1, 0, 0),
                                               new Vector3(0, 1, 0));
                }

                area.FinalizeUpdate(oldDisableUpdate);
            }
        }

        public void SetLocationData(Document activeDocument, BaseWindLoadData windloadData, BaseSnowLoadData snowLoadData)
        {
        }

        #endregion
    }
}
