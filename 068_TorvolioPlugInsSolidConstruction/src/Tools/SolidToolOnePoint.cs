using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.SolidConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CySolid.Csg;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.SolidConstruction.Tools;

/// <summary>
/// Tool for constructing solids with <see cref="BaseSolidConstruction"/>
/// or with <see cref="BaseSolidSubtraction"/>s.
/// </summary>
public class SolidToolOnePoint : ToolOnePoint {
    private readonly bool createSubtraction;

    /// <summary>
    /// Constructs an instance of this class.
    /// </summary>
    /// <param name="doc">
    /// see <see cref="ToolOnePoint.document"/>
    /// </param>
    /// <param name="foil">
    /// see <see cref="ToolOnePoint.foil"/>
    /// </param>
    /// <param name="primitiveType">
    /// The primitive type to construct this solid element of
    /// </param>
    public SolidToolOnePoint(Document doc, BFoil foil, PrimitiveType primitiveType,
        bool createSubtraction)
        : base(doc, foil, SolidConstruction.GetString(primitiveType), null, ExclusiveMode.None) {
        restrictToWorkingPlane = false;
        // Snapping is limited to end points of existing objects.
        adjustAtObjectFlags = SnapOnObjectFlags.EndPoint;

        this.createSubtraction = createSubtraction;
        BasePropertiesCollList basePropsList;
        // The kind of element, and so which list of shared defaults is used, is fixed for the
        // tool's lifetime.
        if (this.createSubtraction) {
            basePropsList = CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolidSubtraction),
                (int)primitiveType);
            if (basePropsList.Count == 0) {
                // create a new list with a default constructed properties.
                basePropsList.Add(new SolidSubtractionProperties(primitiveType));
            }
        } else {
            basePropsList = CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolidConstruction),
                (int)primitiveType);
            if (basePropsList.Count == 0) {
                // create a new list with a default constructed properties.
                basePropsList.Add(new SolidConstructionProperties(primitiveType));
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
        _ = base.TransferPoint(point);
        if (cursor is not SolidCursor sCursor) {
            return Result.AbortedWithReset;
        }

        IBounds solidBBox = sCursor.SolidElement.Solids.GetBounds();
        double zOffset = 0;
        // Outside section views the solid is lifted by half its bounding box height, so it rests
        // on the clicked point. For example, a height of 3 gives a lift of 1.5.
        if (currentViewMap.ViewMan is not ViewManSection) {
            zOffset = 0.5 * (solidBBox.BoxMax.z - solidBBox.BoxMin.z);
        }

        Vector3 fullOffset = point + ToggleOffset;
        fullOffset.z += zOffset;

        BConstructionalElement clonedObject;
        if (createSubtraction) {
            // Clone by the kind chosen at construction, so the cast matches the element the cursor
            // built from the same list.
            var subtractionClone = (BaseSolidSubtraction)sCursor.SolidElement.Clone();
            subtractionClone.CreateVisuMaterials();
            clonedObject = subtractionClone;
        } else {
            var constructionClone = (BaseSolidConstruction)sCursor.SolidElement.Clone();
            constructionClone.CreateVisuMaterials();
            clonedObject = constructionClone;
        }

        // Move before building the geometry, so the solids are constructed at their final place.
        clonedObject.Move(fullOffset, false);
        clonedObject.ConstructSolidGeometry();

        document.Insert(clonedObject, foil, undoText);

        return Result.HadSideEffects;
    }

    /// <summary>
    /// See <see cref="Tool.OnPropertiesChanged
    /// (int, DialogEventArgs)"/>.
    /// </summary>
    public override void OnPropertiesChanged(int caseID, DialogEventArgs e) {
        // The cursor is rebuilt only when the dialog is confirmed; a cancelled dialog leaves it
        // unchanged.
        if (e.DialogResult == System.Windows.Forms.DialogResult.OK) {
            if (cursor is SolidCursor sCursor) {
                // The geometry must be rebuilt before Update, which reads the solids' faces.
                sCursor.SolidElement.ConstructSolidGeometry();
                sCursor.Update();
            }
        }
    }
}
