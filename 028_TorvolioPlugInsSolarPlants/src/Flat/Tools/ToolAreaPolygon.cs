/*
 * Tool that creates a new BaseSolarArea from a drawn polygon or from geometry handed over by a
 * preceding tool. Its properties list comes from Application.BaseProps for BaseSolarArea and
 * always holds at least one SolarAreaProperties when created here. CreateObject writes the offset
 * contour into that entry and inserts a new area built on the list. OnDataReceived dispatches on
 * the type of resultingObject: a Plane, or a Poly3 whose Tag is not a Plane, only sets the drawing
 * plane. A Plane-tagged Poly3 or a Poly2 creates the area at once, after which TransferObject ends
 * the tool. Drawn input finishes through TransferPoint, Finish or OnKeyDown, each of which calls
 * CreateObject.
 */
using System;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    public class ToolAreaPolygon : ToolPolygon, IPolyAreaToolExtended
    {
        #region Members

        /// <summary>
        /// Passed to every BaseSolarArea this tool creates. CreateObject replaces the contour of
        /// its SolarAreaProperties before each insert.
        /// </summary>
        private readonly BasePropertiesCollList mProperties;
        /// <summary>
        /// Set only when geometry is handed in. While it is non-null, TransferObject returns
        /// NextTool.
        /// </summary>
        private Poly3 mPoly;
        private double mDistance = 0;

        #endregion

        #region Constructors

        public ToolAreaPolygon(Document doc, BFoil foil)
            : base(doc, foil, Resources.Strings.strSolarAreaSingular, null, ExclusiveMode.Success, PolyType.Line)
        {
            restrictToWorkingPlane = false;
            mProperties = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolarArea));
            // An empty list gets a default SolarAreaProperties so that AreaProps and CreateObject
            // find one. A non-empty list without that type leaves CreateObject doing nothing.
            if (mProperties.Count == 0)
                mProperties.Add(new SolarAreaProperties());
            // The offset is read from the application category of the area properties. If the key
            // is missing, the offset is 0.
            string catName = GlobalConfig.GetCategoryName(CyConfigCategoryType.Application, AreaProps);
            CyConfigCategory cat = GlobalConfig.Categories[catName];
            if (cat != null)
                mDistance = cat.GetValue<double>("Distance", 0);

            cursor = new Flat.Cursors.CursorArea(this, true);
        }

        public override BasePropertiesCollList Properties { get { return mProperties; } }

        #endregion

        /// <summary>
        /// A non-aborted finish creates the area from the current points and ends the tool.
        /// </summary>
        public override Result Finish(bool aborted)
        {
            Result res = base.Finish(aborted);
            if (!aborted)
            {
                CreateObject();
                return Result.NextTool;
            }
            return res;
        }

        protected override Result TransferPoint(Vector3 point)
        {
            // The area is created only when the base reports completion and Poly is valid. After
            // the first point, the Distance options control is shown.
            if (ToolStack.Kind(base.TransferPoint(point)) == ToolStack.Kind(Result.NextTool) && Poly.IsValid)
            {
                CreateObject();
                return Result.NextTool;
            }
            else if (Count == 1)
                optionsControl = new DistanceOptionsControl(this);
            return Result.Success;
        }

        public override void OnDataReceived(Result result)
        {
            if (resultingObject is Poly3 && !((resultingObject as Poly3).Tag is Plane))
            {
                // The first Poly3 branch catches a Poly3 without a plane tag. It takes only the plane from it, and
                // it marks flat-roof properties as new.
                Poly3 tmp = resultingObject as Poly3;
                referencePlane = tmp.GetPolygonPlane();

                ToolConstraintStack.Clear();
                ToolConstraintStack.Push(new ToolConstraintPlane(referencePlane));

                // Flat-roof properties in the list, when present, are marked as new.
                FlatRoofBaseProperties frbp = mProperties.GetTypedObject(typeof(FlatRoofBaseProperties), true) as FlatRoofBaseProperties;
                if (frbp != null)
                    frbp.IsNewVersion = true;
            }
            else if (resultingObject is Plane)
            {
                referencePlane = resultingObject as Plane;
                ToolConstraintStack.Clear();
                ToolConstraintStack.Push(new ToolConstraintPlane(referencePlane));
            }
            else if (resultingObject is Poly3)
            {
                // A Poly3 tagged with its Plane is taken as the outline, its tag becomes the
                // reference plane, and the area is created immediately.
                mPoly = resultingObject as Poly3;
                Poly.CopyValuesFrom(mPoly);
                referencePlane = mPoly.Tag as Plane;

                CreateObject();
            }
            else if (resultingObject is Poly2)
            {
                // A 2D outline is lifted to a height. Without a story the height is 2.8. Otherwise
                // it is the story height, plus the level only when the level is positive: for
                // example, height 3.0 with level 0.5 gives 3.5, while level -1 gives 3.0.
                double height = 2.8;
                BStory story = AECManager.GetStoryFromFoil(document, foil);
                if (story != null)
                {
                    height = story.Height;
                    if (story.Level > 0)
                        height += story.Level;
                }
                mPoly = new Poly3(resultingObject as Poly2, height);
                mPoly.Closed = true;

                // referencePlane is not set in this branch, so CreateObject derives it from Poly
                // when it is still null.
                Poly.CopyValuesFrom(mPoly);
                CreateObject();
            }
            base.OnDataReceived(result);
        }

        /// <summary>
        /// Handed-in geometry has already produced the area in OnDataReceived, so the tool ends
        /// here.
        /// </summary>
        public override Result TransferObject()
        {
            if (mPoly != null)
                return Result.NextTool;
            return base.TransferObject();
        }

        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            // When the key handling in the base finishes the polygon, the area is created right
            // away.
            Result res = base.OnKeyDown(sender, e, viewMap);
            if (ToolStack.Kind(res) == ToolStack.Kind(Result.NextTool))
            {
                CreateObject();
                return Result.NextTool;
            }
            return res;
        }

        #region IPolyAreaToolExtended Members

        /// <summary>
        /// Same preview rule as the hole polygon tool. No points gives null. Two points shift only
        /// edge 0, on planeXY if no plane is known yet. A valid polygon of three or more points
        /// shifts all edges.
        /// </summary>
        public Poly3 CreatePolygon(Vector3 point)
        {
            if (Poly.PointCount > 0)
            {
                Poly3 tmp = new Poly3(Poly);
                if (point != null)
                    tmp.Points.Add(new Vector3(point));

                if (tmp.PointCount == 2)
                {
                    if (referencePlane == null)
                        referencePlane = Plane.planeXY;

                    tmp.MoveEdgeParallel(0, mDistance, referencePlane);
                }
                else if (tmp.IsValid)
                    tmp.MoveEdgesParallel(mDistance, referencePlane);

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
            // Null when the shared list holds no SolarAreaProperties.
            get { return mProperties.GetTypedObject(typeof(SolarAreaProperties)) as SolarAreaProperties; }
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Builds the area from Poly: it removes unnecessary points, offsets the edges by
        /// mDistance, and makes the result the only contour. It adds SolarPlantPartsListProperties
        /// if they are missing, then inserts the area under undoText, positioned at the contour
        /// centre.
        /// </summary>
        private void CreateObject()
        {
            // Without an incoming plane, the plane of the drawn polygon itself is used for the
            // offset.
            if (referencePlane == null)
                referencePlane = Poly.GetPolygonPlane();

            SolarAreaProperties areaProps = mProperties.GetTypedObject(typeof(SolarAreaProperties)) as SolarAreaProperties;
            // Without area properties, nothing is inserted and the caller still proceeds as though
            // the area was created.
            if (areaProps == null)
                return;

            Poly3 mp = new Poly3(Poly);
            mp.RemoveUnnecessaryPoints();
            mp.MoveEdgesParallel(mDistance, referencePlane);

            areaProps.Contour.Contours.Clear();
            areaProps.Contour.Contours.Add(mp);
            SolarPlantPartsListProperties props = mProperties.GetTypedObject(typeof(SolarPlantPartsListProperties)) as SolarPlantPartsListProperties;

            if (props == null)
            {
                // A new parts list is created for BaseSolarPlant with 0 as its second argument and
                // stored in the list, so later creations reuse it.
                props = new SolarPlantPartsListProperties(typeof(BaseSolarPlant), 0);
                mProperties.Add(props);
            }

            var evtArgs = new CyDialogDefaultsEventArgs();
            evtArgs.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.Object, props), true];

            BaseSolarArea obj = new BaseSolarArea(document, mProperties);
            // The object's origin is placed at the centre of the offset contour.
            obj.Transformation.MoveTo(mp.GetCenter());
            document.Insert(obj, foil, undoText);
        }

        #endregion
    }
}
