/*
 * Two-point rectangle tool that creates a new BaseSolarArea. The properties list comes from
 * Application.BaseProps and gets a SolarAreaProperties if it is empty. The offset Distance comes
 * from the config category of the first list entry. A Plane, or the plane of a Poly3, received
 * through OnDataReceived sets the drawing plane; otherwise planeXY is used. On the second corner,
 * TransferPoint builds the offset rectangle, makes it the area's only contour, adds parts-list
 * properties if they are missing, and inserts the area at the corners' midpoint.
 */
using System;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.PartsList;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    public class ToolAreaRectangle : ToolRectangle, IPolyAreaToolExtended
    {
        #region Members

        /// <summary>
        /// Passed to every area this tool inserts. Each insert first replaces the contour of its
        /// SolarAreaProperties.
        /// </summary>
        private readonly BasePropertiesCollList mProperties;
        /// <summary>
        /// Null until a plane is received. Once planeXY is used as the fallback, it stays set.
        /// </summary>
        private Plane mReferencePlane;
        private double mDistance = 0;

        #endregion

        #region Constructors

        public ToolAreaRectangle(Document doc, BFoil foil)
            : base(doc, foil, Resources.Strings.strSolarAreaSingular, null, ExclusiveMode.Success, 2, RectType.Rectangle2Point)
        {
            restrictToWorkingPlane = false;
            mProperties = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolarArea));
            if (mProperties.Count == 0)
                mProperties.Add(new SolarAreaProperties());
            // The category is keyed by the first list entry, which is the default
            // SolarAreaProperties when the list started empty.
            string catName = Torvolio.PrilaZo.GlobalConfig.GetCategoryName(CyConfigCategoryType.Application, mProperties[0]);
            CyConfigCategory cat = Torvolio.PrilaZo.GlobalConfig.Categories[catName];
            if (cat != null)
                mDistance = cat.GetValue<double>("Distance", 0);

            cursor = new Flat.Cursors.CursorArea(this, true);
        }

        public Plane ReferencePlane { get { return mReferencePlane; } }

        public override BasePropertiesCollList Properties { get { return mProperties; } }

        #endregion

        protected override Result TransferPoint(Vector3 point)
        {
            // A new area is built only when the base reports completion and both corners exist.
            if (ToolStack.Kind(base.TransferPoint(point)) == ToolStack.Kind(Result.NextTool) && Points.Count >= 2)
            {
                // The midpoint of the raw corners becomes the area origin: corners (0,0,0) and
                // (4,2,0) give (2,1,0).
                Vector3 c = Points[0].MidPoint(Points[1]);
                SolarAreaProperties areaProps = mProperties.GetTypedObject(typeof(SolarAreaProperties))
                    as SolarAreaProperties;
                // Invalid is returned and nothing is inserted when the list lacks
                // SolarAreaProperties.
                if (areaProps == null)
                    return Result.Invalid;

                if (mReferencePlane == null)
                    mReferencePlane = Plane.planeXY;

                // The two clicked points are opposite corners of a rectangle in the reference
                // plane.
                Poly3 poly3 = Poly3.CreateShapeRectangular(
                    new Vector3(Points[0]),
                    new Vector3(Points[1]),
                    mReferencePlane.Normal);
                poly3.MoveEdgesParallel(mDistance, mReferencePlane);

                // All earlier contours are dropped, so the new area has exactly this one contour.
                areaProps.Contour.Contours.Clear();
                areaProps.Contour.Contours.Add(poly3);

                var props = mProperties.GetTypedObject(typeof(SolarPlantPartsListProperties))
                    as SolarPlantPartsListProperties;

                // The list is given a BaseSolarPlant parts list if it has none, and the new entry
                // persists for later areas.
                if (props == null)
                {
                    props = new SolarPlantPartsListProperties(typeof(BaseSolarPlant), 0);
                    mProperties.Add(props);
                }

                var evtArgs = new CyGUI.Base.CyDialogDefaultsEventArgs();
                evtArgs.ConfigCategory = Torvolio.PrilaZo.GlobalConfig.Categories[Torvolio.PrilaZo.GlobalConfig.GetCategoryName(CyConfigCategoryType.Object, props), true];

                BaseSolarArea obj = new BaseSolarArea(document, mProperties);
                obj.Transformation.MoveTo(c);
                document.Insert(obj, foil, undoText);
                return Result.NextTool;
            }
            else if (Count == 1)
                optionsControl = new DistanceOptionsControl(this);
            return Result.Success;
        }

        public override void OnDataReceived(Result result)
        {
            if (resultingObject is Plane)
            {
                mReferencePlane = resultingObject as Plane;
                ToolConstraintStack.Clear();
                ToolConstraintStack.Push(new ToolConstraintPlane(mReferencePlane));
            }
            else if (resultingObject is Poly3)
            {
                Poly3 tmp = resultingObject as Poly3;
                mReferencePlane = tmp.GetPolygonPlane();

                ToolConstraintStack.Clear();
                ToolConstraintStack.Push(new ToolConstraintPlane(mReferencePlane));
            }
            base.OnDataReceived(result);

            // This runs after the base call on every received result, whatever its type.
            FlatRoofBaseProperties frbp = mProperties.GetTypedObject(typeof(FlatRoofBaseProperties), true) as FlatRoofBaseProperties;
            if (frbp != null)
                frbp.IsNewVersion = true;
        }

        #region IPolyAreaToolExtended Members

        /// <summary>
        /// The preview is built only with one fixed corner and a distinct cursor point, so no
        /// zero-size rectangle appears.
        /// </summary>
        public Poly3 CreatePolygon(Vector3 point)
        {
            if (Points.Count == 1 && point != null && !Points[0].NearEqual(point))
            {
                if (mReferencePlane == null)
                    mReferencePlane = Plane.planeXY;

                Poly3 tmp = Poly3.CreateShapeRectangular(new Vector3(Points[0]), new Vector3(point), mReferencePlane.Normal);
                tmp.MoveEdgesParallel(mDistance, mReferencePlane);
                return tmp;
            }
            return null;
        }

        public double Distance
        {
            get { return mDistance; }
            set { mDistance = value; }
        }

        public SolarAreaProperties AreaProps
        {
            get { return mProperties.GetTypedObject(typeof(SolarAreaProperties)) as SolarAreaProperties; }
        }

        #endregion
    }
}
