using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.SolidConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Controls;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid.Csg;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.CyVisu.Public;

using Infragistics.Win;
namespace Torvolio.PlugIns.SolidConstruction.Tools;

/// <summary>
/// Tool for constructing solid constructions with a lot of primitives.
/// </summary>
public class SolidConstructionTool : ToolOnePoint, IFileBasedTool {
    /// <summary>
    /// Constructs an instance of this class.
    /// </summary>
    /// <param name="doc">
    /// see <see cref="ToolOnePoint.document"/>
    /// </param>
    /// <param name="foil">
    /// see <see cref="ToolOnePoint.foil"/>
    /// </param>
    public SolidConstructionTool(Document doc, BFoil foil)
        : base(doc, foil, ResourceHelper.GetString("strSolidConstruction"),
        null, ExclusiveMode.None) {
        // Solids can be placed off the working plane, since their height is applied as a separate
        // offset.
        restrictToWorkingPlane = false;
    }

    /// <summary>
    /// Initializes this tool with a file name of a collection of
    /// <see cref="SolidConstruction.SolidConstructionProperties"/>
    /// instances which has been serialized before.
    /// </summary>
    public void Initialize(string fileName) {
        // The shared default properties for box primitives; if none exist yet, a default box is
        // added, so the list is never empty when the cursor is built.
        BasePropertiesCollList basePropsList =
            CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolidConstruction),
            (int)PrimitiveType.Box);
        if (basePropsList.Count == 0) {
            // create a new list with a default constructed properties.
            basePropsList.Add(new SolidConstructionProperties(PrimitiveType.Box));
        }

        SolidConstructionProperties newSolidConProps = null;
        // Without a file name, or without a matching loader, the default properties are used
        // unchanged.
        if (!string.IsNullOrEmpty(fileName)) {
            IORegister ioReg = IOManager.IORegistry[AECManager.CustomSolidConstructionFileTypeID];
            if (ioReg != null) {
                if (ioReg.FindLoaderByExtension(fileName) is ISolidConstructionLoader loader) {
                    newSolidConProps = loader.Load(fileName);
                }
            }
        }

        // If the list holds no solid construction properties, no cursor is created and the tool
        // keeps its previous cursor.
        if (basePropsList.GetTypedObject(typeof(SolidConstructionProperties))
            is not SolidConstructionProperties solidConstructionProps) {
            return;
        }

        if (newSolidConProps != null) {
            int currentPropsIdx = basePropsList.IndexOf(solidConstructionProps);
            if (currentPropsIdx >= 0) {
                // The loaded properties replace the default in the shared list in place, so later
                // uses of this list see the loaded solid.
                basePropsList[currentPropsIdx] = newSolidConProps;
            }
        }

        SolidCursor sCursor = new SolidCursor(this, basePropsList);
        sCursor.Update();
        cursor = sCursor;
    }

    /// <summary>
    /// See <see cref="Tool.Properties"/>.
    /// Gets the element properties.
    /// </summary>
    public override BasePropertiesCollList Properties {
        get {
            // Null until a SolidCursor has been set up by Initialize.
            return (cursor as SolidCursor)?.SolidElement.Properties;
        }
    }

    /// <summary>
    /// Transfers the data point.
    /// </summary>
    /// <param name="point">
    /// The point to transfer.
    /// It's in WCS system and d_f'ed to the working plane.
    /// </param>
    /// <returns>
    /// See <see cref="Tool.TransferPoint"/> for details.
    /// </returns>
    protected override Tool.Result TransferPoint(Vector3 point) {
        base.TransferPoint(point);
        // Without a solid cursor there is nothing to place, so the tool resets.
        if (cursor is not SolidCursor sCursor) {
            return Result.AbortedWithReset;
        }

        bool wasEnabled = document.DisableAllViewMans(ViewManEnableToggleFlags.Geometric);
        try {
            IBounds solidBBox = sCursor.SolidElement.Solids.GetBounds();
            double zOffset = 0;
            // Outside section views the solid is lifted by half its height, so it stands on the
            // clicked point. For example, a bounding box from z = -1 to z = 1 gives an offset of
            // 1.
            if (currentViewMap.ViewMan is not ViewManSection) {
                zOffset = 0.5 * (solidBBox.BoxMax.z - solidBBox.BoxMin.z);
            }

            Vector3 fullOffset = point + ToggleOffset;
            fullOffset.z += zOffset;

            // The cursor element itself is never inserted; every click inserts a new clone, so the
            // cursor can place many copies.
            var clonedObject = (BaseSolidConstruction)sCursor.SolidElement.Clone();
            clonedObject.CreateVisuMaterials();
            // The cursor tree was centred at the origin, so moving the clone by the offset places
            // its centre at point + toggle offset + lift.
            clonedObject.Move(fullOffset, false);
            clonedObject.ConstructSolidGeometry();
            document.Insert(clonedObject, foil, undoText);
        } finally {
            if (wasEnabled) {
                document.EnableAllViewMans(true);
            }
        }
        return Result.HadSideEffects;
    }
}
