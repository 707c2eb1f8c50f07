/*
 * Grid-setting tool that rebuilds the reference area's row setup for the current flat system and
 * opens the area's dialog before handing the clicked point to the base grid tool. For the standard
 * and opposed flat system paths, it replaces the area's row properties with a fresh copy of the
 * global row defaults and attaches the matching plant properties and grid. The system path is then
 * recorded as the module type. Cancelling the dialog ends the tool with a hard abort.
 */
using System.Collections.Generic;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

using Torvolio.PlugIns.SolarPlants.Resources;
using Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard;
using Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore.Collections;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    /// <summary>
    /// Das Werkzeug zum Definieren eines Flachdach-Standard-Modules.
    /// </summary>
    public class ToolSetGridFlex : ToolSetGrid
    {
        public ToolSetGridFlex(Document doc, BFoil foil) :
            base(doc, foil, Strings.strToolSetGridFlex)
        {
            restrictToWorkingPlane = false;
        }

        protected override Result TransferPoint(Vector3 point)
        {
            try
            {
                // Setup runs only when both a reference plane and a reference area are known;
                // otherwise only the dialog check below applies.
                if (referencePlane != null && referenceArea != null)
                {
                    // The previous row properties are taken out before the rows are re-initialised
                    // and a new set is added below.
                    if (referenceArea.RowProperties != null)
                        referenceArea.Properties.Remove(referenceArea.RowProperties);

                    referenceArea.InitRows();

                    BasePropertiesCollList propList =
                        Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolarArea), 0);

                    // The two branches differ in properties type and grid type, and only the
                    // opposed branch forces DistanceToNext to 0.05 on the row copy; any other
                    // system path only gets its ModuleType set.
                    if (SolarPlants.CurrentFlatSystemPath == SolarPlants.SetCustomViewArgument)
                    {
                        // The global default at index 0 is used when present; otherwise a newly
                        // constructed properties object is used.
                        var props = 
                            propList.GetTypedObject(typeof(GenericFlatProperties)) 
                            as GenericFlatProperties
                            ?? new GenericFlatProperties(typeof(BaseSolarArea), 0);

                        referenceArea.AddPlantPropsToRows(props);

                        var props2 = 
                            Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList
                                (typeof(BaseSolarArea), SolarPlants.RowPropertiesIndex)
                                .GetTypedObject(typeof(SolarModulRowProperties))
                            as SolarModulRowProperties
                            ?? new SolarModulRowProperties(typeof(BaseSolarArea), SolarPlants.RowPropertiesIndex);

                        // Row settings are copied into a new object rather than added directly, so
                        // switching on UseCommonRowDistance leaves the global row defaults object
                        // unchanged.
                        SolarModulRowProperties cloned = 
                            new SolarModulRowProperties(typeof(BaseSolarArea), SolarPlants.RowPropertiesIndex);
                        cloned.CopyValuesFrom(props2);
                        cloned.UseCommonRowDistance = true;

                        referenceArea.Properties.Add(cloned);

                        // The grid takes its field size from the same plant properties attached to
                        // the rows.
                        referenceArea.Props.Grid = new GenericFlatGrid(referenceArea, props.FieldSize);

                        referenceArea.Props.EnableBoxCommon = false;
                    }
                    else if (SolarPlants.CurrentFlatSystemPath == SolarPlants.SetCustomViewArgumentOpposed)
                    {
                        var props10 = 
                            propList.GetTypedObject(typeof(GenericFlatOpposedProperties)) 
                            as GenericFlatOpposedProperties
                            ?? new GenericFlatOpposedProperties(typeof(BaseSolarArea), 0);

                        referenceArea.AddPlantPropsToRows(props10);

                        var props20 = 
                            Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList
                                (typeof(BaseSolarArea), SolarPlants.RowPropertiesIndex)
                                .GetTypedObject(typeof(SolarModulRowProperties))
                            as SolarModulRowProperties
                            ?? new SolarModulRowProperties(typeof(BaseSolarArea), SolarPlants.RowPropertiesIndex);

                        SolarModulRowProperties cloned =
                                new SolarModulRowProperties(typeof(BaseSolarArea), SolarPlants.RowPropertiesIndex);
                        cloned.CopyValuesFrom(props20);
                        cloned.DistanceToNext = 0.05;
                        cloned.UseCommonRowDistance = true;

                        referenceArea.Properties.Add(cloned);

                        referenceArea.Props.Grid = new GenericFlatOpposedGrid(referenceArea, props10.FieldSize);

                        referenceArea.Props.EnableBoxCommon = false;
                    }
                    referenceArea.Props.ModuleType = SolarPlants.CurrentFlatSystemPath;
                }

                // ShowDialog runs even when the setup above was skipped; any result other than OK
                // ends the tool with JobOverWithHardAbort.
                if (referenceArea != null && referenceArea.ShowDialog() != DialogResult.OK)
                    return Result.JobOverWithHardAbort;
            }
            catch { }

            // An exception in the block above is caught, and the point is still passed to
            // base.TransferPoint.
            return base.TransferPoint(point);
        }
    }
}
