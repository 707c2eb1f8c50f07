using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.SolidConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid.Csg;

namespace Torvolio.PlugIns.SolidConstruction.Tools;

/// <summary>
/// Tool for constructing solids with <see cref="BaseSolidConstruction"/>
/// or with <see cref="BaseSolidSubtraction"/>s.
/// </summary>
public class SolidToolPolygon : ToolPolygon {
    private readonly BasePropertiesCollList propsList;

    /// <summary>
    /// Input polygon
    /// </summary>
    private Poly3 inputPoly;

    /// <summary>
    /// Constructs an instance of this class.
    /// </summary>
    /// <param name="doc">
    /// see <see cref="ToolOnePoint.document"/>
    /// </param>
    /// <param name="foil">
    /// see <see cref="ToolOnePoint.foil"/>
    /// </param>
    public SolidToolPolygon(Document doc, BFoil foil)
        : base(doc, foil, SolidConstruction.GetString(PrimitiveType.Polygon), null,
              ExclusiveMode.None, PolyType.Concave) {
        // Polygons may lie in any plane, given by a reference plane or taken from the polygon
        // itself.
        restrictToWorkingPlane = false;

        propsList = CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolidConstruction),
            (int)PrimitiveType.Polygon);
        if (propsList.Count == 0) {
            // create a new list with a default constructed properties.
            propsList.Add(new SolidConstructionProperties(PrimitiveType.Polygon));
        }
        CreateDefaultCursor(true);
    }

    /// <summary>
    /// See <see cref="Tool.Properties"/>.
    /// Gets the element properties.
    /// </summary>
    public override BasePropertiesCollList Properties {
        get {
            return propsList;
        }
    }

    /// <summary>
    /// See <see cref="ToolPolygon.Finish"/>.
    /// </summary>
    public override Result Finish(bool aborted) {
        Result res = base.Finish(aborted);
        // Finishing without abort always creates the element, even though base.Finish reported its
        // own result.
        if (!aborted) {
            CreateElement();
            return Result.ObjectTransferred;
        }
        return res;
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
        if (ToolStack.Kind(base.TransferPoint(point)) == ToolStack.Kind(Result.ObjectTransferred)) {
            // A closed but invalid polygon is neither built nor ended.
            if (Poly.IsValid) {
                CreateElement();
                return Result.ObjectTransferred;
            }
        }
        return Result.HadSideEffects;
    }

    /// <summary>
    /// See <see cref="Tool.OnDataReceived(Tool.Result)"/>.
    /// </summary>
    public override void OnDataReceived(Tool.Result result) {
        // A typed-in plane replaces all constraints, so the following points are restricted to
        // that plane.
        if (resultingObject is Plane) {
            // a reference plane was given by a character string value.
            referencePlane = resultingObject as Plane;
            ToolConstraintStack.Clear();
            ToolConstraintStack.Push(new ToolConstraintPlane(referencePlane));
        } else if (resultingObject is Poly3) {
            inputPoly = resultingObject as Poly3;
            if (inputPoly != null) {
                Poly.CopyValuesFrom(inputPoly);
                // the reference plane of the polygon is stored as tag:
                referencePlane = inputPoly.Tag as Plane;
                CreateElement();
            }
        }

        base.OnDataReceived(result);
    }

    /// <summary>
    /// See <see cref="Tool.TransferObject"/>.
    /// </summary>
    public override Result TransferObject() {
        // A polygon received as data counts as already transferred, so it is not picked again.
        if (inputPoly != null) {
            return Result.ObjectTransferred;
        } else {
            return base.TransferObject();
        }
    }

    /// <summary>
    /// See <see cref="Tool.OnKeyDown(object, KeyEventArgs, IViewMapGeo)"/>.
    /// </summary>
    public override Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap) {
        Result res = base.OnKeyDown(sender, e, viewMap);
        if (ToolStack.Kind(res) == ToolStack.Kind(Result.ObjectTransferred)) {
            CreateElement();
            return Result.ObjectTransferred;
        } else {
            return res;
        }
    }

    /// <summary>
    /// Builds one extrusion from Poly: the outline is flattened into the plane's local XY, centred
    /// at the origin, then placed back and lifted by half the height along the normal.
    /// </summary>
    private void CreateElement() {
        if (referencePlane != null) {
            // test whether the normal of the polygon equals the normal of the plane
            Plane polyPlane = Poly.GetPolygonPlane();
            // The polygon is reversed when its winding disagrees with the reference normal, so the
            // extrusion grows to the plane's side.
            if (!referencePlane.Normal.NearEqual(polyPlane.Normal)) {
                Poly.Revert();
            }
        } else {
            // Without a reference plane, the polygon's own plane is kept in the field and reused
            // by later calls.
            referencePlane = Poly.GetPolygonPlane();
        }

        SolidConstructionProperties props =
            propsList.GetTypedObject(typeof(SolidConstructionProperties)) as SolidConstructionProperties;
        if (props == null) {
            return;
        }

        // Only an extrusion root can take the outline; any other root stops the construction.
        CsgNodeExtrusion node = props.SolidTree.Root as CsgNodeExtrusion;
        if (node == null) {
            return;
        }

        Matrix4 inverse = referencePlane.CreateInverseMatrix();
        // Poly itself is changed in place into local plane coordinates.
        Poly.Transform(inverse);
        Poly2 poly = new Poly2(Poly, Util.AxisType.Z);

        poly.RemoveUnnecessaryPoints();
        Vector2 center = poly.GetCenter();
        // Centring the profile keeps the extrusion symmetric about its origin. For example, an
        // outline from (2,2) to (6,4) has its centre at (4,3) and becomes (-2,-1) to (2,1).
        poly.Translate(-center);
        node.Poly.CopyValuesFrom(poly);

        // Placement order: shift back by the centre, return to world with the inverse of the plane
        // matrix, then lift by half the height. For example, a height of 2 with normal (0,0,1)
        // gives a lift of (0,0,1).
        Matrix4 placement = Matrix4.Translation(center.x, center.y, 0);
        placement.PostConcat(inverse.Inverse());
        placement.PostTranslate(0.5 * node.SolidHeight * referencePlane.Normal);

        BaseSolidConstruction concheck = new BaseSolidConstruction(document, propsList, false);
        concheck.Transform(placement, false);
        concheck.ConstructSolidGeometry();
        document.Insert(concheck, foil, undoText);
    }
}
