using System.Collections;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.SolidConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolidConstruction.Tools;

/// <summary>
/// Encapsulates a cursor.
/// </summary>
public class SolidCursor : CursorStandard, ISnapableCursor {
    /// <summary>
    /// The <see cref="SolidElement"/>
    /// </summary>
    private readonly BConstructionalElement solidElement;

    /// <summary>
    /// Constructs a new instance of a <see cref="SolidCursor"/>.
    /// </summary>
    /// <param name="tool">See <see cref="CursorStandard.tool"/></param>
    /// <param name="propsList">
    /// An IList of <see cref="SolidConstructionProperties"/> to built
    /// the element from.
    /// </param>
    public SolidCursor(Tool tool, IList propsList)
        : base(tool, CursorType.Cross) {
        // The first entry decides whether the cursor is a construction or a subtraction, so an
        // empty list is rejected.
        if (propsList == null || propsList.Count == 0) {
            throw new BaseArgumentException("No props provided!", nameof(propsList));
        }
        if (propsList[0] is SolidConstructionProperties) {
            BaseSolidConstruction solidConstruction
                = new BaseSolidConstruction(tool.Document, propsList, true);
            // Centring the tree makes the cursor's origin the solid's centre, which the placing
            // tools rely on when they add their offsets.
            solidConstruction.SolidProps.SolidTree.Root.CenterTree();
            solidElement = solidConstruction;
        } else if (propsList[0] is SolidSubtractionProperties) {
            BaseSolidSubtraction solidSubraction
                = new BaseSolidSubtraction(tool.Document, propsList, true);
            solidSubraction.SolidProps.SolidTree.Root.CenterTree();
            solidElement = solidSubraction;
        }
        // Any other property type in the first entry is rejected.
        if (solidElement == null) {
            throw new BaseInvalidOperationException("Wrong properties provided!");
        }
        solidElement.ConstructSolidGeometry();
        solidElement.AddToggleOffsets(tool.ToggleOffsets, Modifications.None);
    }

    /// <summary>
    /// The <see cref="BConstructionalElement"/>
    /// (either a (subtracted) solid construction)
    /// to display as a cursor.
    /// </summary>
    public BConstructionalElement SolidElement {
        get {
            return solidElement;
        }
    }

    /// <summary>
    /// Updates this cursor.
    /// </summary>
    public void Update() {
        // Old edges are cleared first, so repeated updates do not pile up outlines.
        Lines3DClear();
        // just draw the edges
        foreach (Torvolio.CySolid.Solid s in solidElement.Solids) {
            Lines3DAddPolys(s.FacesPolys());
        }

        Cursor3D = solidElement.GetVisualizationObject();
    }

    /// <summary>
    /// Implements the interface <see cref="ISnapableCursor.GetCursorHull"/>.
    /// </summary>
    public IGeo3D GetCursorHull(Vector3 point, ViewMapGeo viewMap) {
        if (viewMap.ViewMan is not ViewMan2D vMan) {
            return null;
        }

        // The 2D outline is computed but not returned; the result is always null, so no hull is
        // offered for snapping.
        solidElement.GetPoly2D(vMan);
        return null;
    }
}
