using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.SolidConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid.Csg;

namespace Torvolio.PlugIns.SolidConstruction.Tools;

/// <summary>
/// Tool for constructing solids with <see cref="BaseSolidConstruction"/>
/// or with <see cref="BaseSolidSubtraction"/>s.
/// </summary>
public class SolidToolRectangle : ToolRectangle {
    /// <summary>
    /// <c>true</c> in case to construct a <see cref="BaseSolidSubtraction"/>,
    /// <c>false</c> otherwise.
    /// </summary>
    private readonly bool createSubtraction;
    private readonly BasePropertiesCollList propsList;

    private Plane rectanglePlane;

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
    public SolidToolRectangle(Document doc, BFoil foil, PrimitiveType primitiveType, bool createSubtraction)
        : base(doc, foil, SolidConstruction.GetString(primitiveType), null, ExclusiveMode.None, 2,
        RectType.Unconstrained) {
        // The rectangle may lie in any plane, given by a typed-in normal.
        restrictToWorkingPlane = false;

        this.createSubtraction = createSubtraction;
        if (this.createSubtraction) {
            propsList = CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolidSubtraction),
                (int)primitiveType);
            if (propsList.Count == 0) {
                // create a new list with a default constructed properties.
                propsList.Add(new SolidSubtractionProperties(primitiveType));
            }
        } else {
            propsList = CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolidConstruction),
                (int)primitiveType);
            if (propsList.Count == 0) {
                // create a new list with a default constructed properties.
                propsList.Add(new SolidConstructionProperties(primitiveType));
            }
        }

        CreateDefaultCursor(true);
    }

    /// <summary>
    /// Gets the reference plane.
    /// </summary>
    public Plane ReferencePlane {
        get {
            return rectanglePlane;
        }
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
            // A rectangle needs two corner points, and the solid is centred on the midpoint
            // between them.
            if (Points.Count >= 2) {
                // Without a chosen plane (Escape at the plane step) the rectangle lies in the XY
                // plane, as the rectangle tools of the solar areas take it.
                if (rectanglePlane == null)
                    rectanglePlane = Plane.planeXY;
                Vector3 placementVector = Points[0].MidPoint(Points[1]);
                // set the width/depth of the BaseSolidConstruction
                // and adjust the placement vector to result in
                // a base construction which has the same bbox
                // as the rectangular shape.
                SolidProperties solProps
                    = propsList.GetTypedObject(typeof(SolidConstructionProperties))
                    as SolidProperties;
                // Construction properties are looked up first, then subtraction properties, so
                // either kind of list works.
                if (solProps == null) {
                    solProps = propsList.GetTypedObject(typeof(SolidSubtractionProperties))
                        as SolidProperties;
                }

                if (Poly3.CreateShapeRectangular(
                    new Vector3(Points[0]), new Vector3(Points[1]), rectanglePlane.Normal)
                    .Tag is BBox3 domainBBox && solProps != null) {
                    // Only a single solid leaf is sized to the rectangle; a combined tree keeps
                    // its own dimensions but is still placed and rotated.
                    if (solProps.SolidTree.Root.IsLeaf) {
                        if (solProps.SolidTree.Root is CsgNodeSolid rootNode) {
                            rootNode.SolidWidth = domainBBox.Width;
                            rootNode.SolidDepth = domainBBox.Depth;
                            // Lift by half the height along the normal, so the solid rests on the
                            // rectangle rather than being centred in it.
                            placementVector += 0.5 * rootNode.SolidHeight * rectanglePlane.Normal;
                        }
                    }
                }

                // normalize the rectangle's plane normal to x,y,z system
                Matrix4 rotateX = Matrix4.RotationX(SolidConstruction.RotationAngleX(rectanglePlane.Normal));
                Matrix4 rotateZ = Matrix4.RotationZ(SolidConstruction.RotationAngleZ(rectanglePlane.Normal));
                // Apply the X rotation first, then the Z rotation, then move to the placement
                // point; changing this order changes the resulting orientation.
                rotateX.PostConcat(rotateZ);
                rotateX.PostTranslate(placementVector);

                BConstructionalElement element;
                if (createSubtraction) {
                    element = new BaseSolidSubtraction(document, propsList, false);
                } else {
                    element = new BaseSolidConstruction(document, propsList, false);
                }

                element.Transform(rotateX, false);
                element.ConstructSolidGeometry();

                document.Insert(element, foil, undoText);

                return Result.ObjectTransferred;
            }
        }

        return Result.HadSideEffects;
    }

    /// <summary>
    /// See <see cref="Tool.OnDataReceived(Tool.Result)"/>.
    /// </summary>
    public override void OnDataReceived(Tool.Result result) {
        // A typed-in plane replaces all constraints and also sets the plane used for the
        // rectangle's normal.
        if (resultingObject is Plane) {
            // a normal was given by a character string value.
            rectanglePlane = resultingObject as Plane;
            ToolConstraintStack.Clear();
            ToolConstraintStack.Push(new ToolConstraintPlane(rectanglePlane));
        }

        base.OnDataReceived(result);
    }
}
