/*
 * Tool that lets the user click once to choose a plane, or a roof crease surface, in 3D or 2D
 * views, and ends with it as the result. While the mouse moves, the roof constraint tracks the
 * crease under the cursor. In 2D views, UpdateSnapInfo also casts a vertical ray into the topmost
 * construction element and derives chosenPlane from the triangle it hits. On click, TransferPoint
 * checks for a crease first, then takes the first snap plane in 3D, the remembered or view plane
 * in 2D, or the foil's working plane otherwise.
 */
using System.Collections.Generic;
using System.Text;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Roof;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using MelvaTix = FenviVan.MelvaTix;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    public class ToolChoosePlane3DWithParent : ToolOnePoint
    {
        /// <summary>
        /// When set, only planes whose normal is near +Z are accepted, so a plane whose normal
        /// points to -Z does not match either.
        /// </summary>
        private readonly bool onlyHorizontal;
        /// <summary>
        /// Kept across mouse moves: UpdateSnapInfo overwrites it only when an element is under the
        /// cursor, and the 2D branches of TransferPoint reuse whatever it last held.
        /// </summary>
        private Plane chosenPlane;
        private RoofElementToolConstraint roofConstraint;
        private bool roofCreaseLeft;

        public ToolChoosePlane3DWithParent(Document doc, BFoil foil, string undoText, bool onlyHorizontalPlanes) :
            base(doc, foil, undoText, null, Tool.ExclusiveMode.Exclusive)
        {
            onlyHorizontal = onlyHorizontalPlanes;
            restrictToWorkingPlane = false;
            chosenPlane = null;

            cursor = new CursorChoosePlane(this);

            // Pushed onto the tool's constraint stack so crease detection runs alongside point
            // input; its events only toggle roofCreaseLeft.
            roofConstraint = new RoofElementToolConstraint(this);
            roofConstraint.EnteringRoofCrease += OnEnteringRoofCrease;
            roofConstraint.LeavingRoofCrease += OnLeavingRoofCrease;
            ToolConstraintStack.Push(roofConstraint);
        }

        private void OnLeavingRoofCrease(RoofCrease crease) =>
            roofCreaseLeft = true;

        private void OnEnteringRoofCrease() =>
            roofCreaseLeft = false;

        public override void SetStatusbarText()
        {
            Application.StatusbarText = Torvolio.CyCore.ResourceHelper.GetString("strStatusToolChoosePlane");
        }

        protected override Result TransferPoint(Vector3 point)
        {
            base.TransferPoint(point);

            // Bei Transparenz im RoofElement-Tool dsa transparente Gitter ausblenden
            if (roofConstraint.InsertionRoofCrease != null)
            {
                AECRoofElement r = (roofConstraint.InsertionRoofCrease.ParentSection.ParentObject as AECRoofElement);
                r?.SetTransparent(null);
            }

            // A crease hit only ends the tool when the roof's default crease is a IxreTia crease.
            // Otherwise the click falls through to the plane picking below.
            if (roofConstraint.InsertionRoofCrease != null)
            {
                resultingObject = roofConstraint.InsertionRoofCrease;
                var poly = roofConstraint.InsertionRoofCreaseSurface;
                poly.RemoveUnnecessaryPoints();

                if (((AECRoofElement)roofConstraint.InsertionRoofCrease.ParentRoof).RoofProps.DefaultCrease
                    is MelvaTix.IxreTia.Crease)
                {
                    if (roofConstraint.InsertionRoofCrease is MelvaTix.IxreTia.Crease)
                    {
                        double offset = 0;

                        Vector3 offsetNormal =
                            poly.GetPolygonPlane().Normal * offset;
                        poly.Translate(offsetNormal);
                    }
                    resultingObject = roofConstraint.InsertionRoofCreaseSurface;

                    return Result.JobOverWithResult;
                }
            }

            // If the crease branch did not end the job, plane picking decides; a branch that finds
            // no acceptable plane returns Result.None, so the tool stays active.
            if (currentViewMap is ViewMap3D)
            {
                SnapInfo info = SnapInfo;

                if (info != null && info.Count > 0)
                {
                    // Only the first snap entry with a SnapPlane counts; if that plane fails the
                    // horizontal test, the click is rejected without trying later entries.
                    for (int i = 0; i < info.Count; i++)
                    {
                        if (info[i].SnapPlane != null)
                        {
                            chosenPlane = new Plane(info[i].SnapPlane);
                            if (onlyHorizontal && !chosenPlane.Normal.NearEqual(Vector3.unitZ))
                                return Result.None;

                            // The Tag carries the click point projected onto the chosen plane, so
                            // the receiver has a point that lies on it.
                            chosenPlane.Tag = chosenPlane.Project(currentPoint);
                            base.ResultingObject = chosenPlane;
                            return Result.JobOverWithResult;
                        }
                    }
                }
            }
            else if (currentViewMap is ViewMap2D map2d)
            {
                // Topview und horizontale Ebenen
                if (map2d.ViewMan is ViewManTopView && onlyHorizontal)
                {
                    // In a top view with horizontal-only picking, the plane must come from the
                    // last ray hit in UpdateSnapInfo and be near horizontal; when nothing was hit,
                    // the click is ignored.
                    if (chosenPlane != null && chosenPlane.Normal.NearEqual(Vector3.unitZ))
                    {
                        base.ResultingObject = chosenPlane;
                        return Result.JobOverWithResult;
                    }
                    else
                        return Result.None;
                }
                // alle andere FÃ¤lle
                else
                {
                    // Without a plane from UpdateSnapInfo the view plane is used; a plane that
                    // UpdateSnapInfo did set is returned as is, and no Tag is set for it here.
                    if (chosenPlane == null)
                    {
                        chosenPlane = new Plane(map2d.ViewMan2D.ViewPlane);
                        chosenPlane.Tag = chosenPlane.Project(currentPoint);
                    }
                    base.ResultingObject = chosenPlane;
                    return Result.JobOverWithResult;
                }
            }
            // dieser Sonderfall kÃ¶nnte bei falschen Constraintsets auf 2D auftreten
            // With no 2D view (the tool's view was closed) the foil's working plane stands in for
            // the view plane.
            else
            {
                chosenPlane = new Plane(foil.WorkingPlane.Plane);
                chosenPlane.Tag = chosenPlane.Project(currentPoint);
                base.ResultingObject = chosenPlane;
                return Result.JobOverWithResult;
            }
            return Result.None;
        }

        public Plane ChosenPlane => chosenPlane;

        protected override void UpdateSnapInfo()
        {
            SceneNode selectedNode = null;

            // bei 3DView hat das Registrieren der SnapPoints bereits alles gerichtet
            if (currentViewMap is ViewMap3D)
            {
                // In 3D views the base snapping supplies the SnapPlane entries that TransferPoint
                // reads.
                base.UpdateSnapInfo();
                return;
            }


            /* folgender Codeblock ist zusätzliche Abfrage, damit der
             * top-Punkt des ganzen Modells auf die xy-Ebene gesetzt
             * wird.
             */

            ObjectDetectionArgs odArgs = new ObjectDetectionArgs();
            if (currentViewMap is ViewMap2D viewMap)
            {
                var objectsUnderCursor = viewMap.ViewMan2D.ObjectsUnderCursor(viewMap, currentPoint, odArgs);
                if (objectsUnderCursor != null)
                {
                    // Elements that are not construction elements are removed in place; n is
                    // decremented with the removal so the element shifted into slot n is examined
                    // next instead of skipped.
                    for (int n = 0; n < objectsUnderCursor.Count; n++)
                    {
                        if (!(objectsUnderCursor[n] is BConstructionalElement))
                            objectsUnderCursor.Remove(objectsUnderCursor[n--]);
                    }
                }

                if (objectsUnderCursor?.Count > 0)
                {
                    // Starts at double.MinValue so the first element's height is taken;
                    // currentPoint.z is read after each GetTopInterSectionPoint call, and the
                    // element giving the highest value becomes selectedNode.
                    double topPointZ = double.MinValue;
                    for (int i = 0; i < objectsUnderCursor.Count; i++)
                    {
                        BConstructionalElement el = (BConstructionalElement)objectsUnderCursor[i];
                        ViewMap3D.GetTopInterSectionPoint(currentPoint, null, null, null, (el.GetVisualizationObject() as SceneNode));

                        if (topPointZ < currentPoint.z)
                        {
                            topPointZ = currentPoint.z;
                            selectedNode = (SceneNode)el.GetVisualizationObject();
                        }
                    }

                    // The cursor point is lifted to that top height before the ray is cast.
                    currentPoint.z = topPointZ;

                    // A vertical segment through the cursor's x and y, from z 1000 down to z -1000
                    // and lengthened at both ends by Extend, gives a downward ray for the hit
                    // test.
                    Line3 rayLine = new Line3();
                    rayLine.p1.x = currentPoint.x;
                    rayLine.p1.y = currentPoint.y;
                    rayLine.p1.z = 1000;
                    rayLine.p2.x = currentPoint.x;
                    rayLine.p2.y = currentPoint.y;
                    rayLine.p2.z = -1000;
                    rayLine.Extend(110, 110);

                    Vector3 intersectionPoint = new Vector3();
                    Vector2 uvPoint = new Vector2();
                    ISceneNode newSceneNode = null;
                    selectedNode.GetRayIntersection(new Ray(rayLine.p1, rayLine.Direction), ref newSceneNode, currentPoint, intersectionPoint, uvPoint, out int index);

                    int v0 = 0, v1 = 0, v2 = 0;
                    Vector3 p0 = new Vector3(),
                            p1 = new Vector3(),
                            p2 = new Vector3();
                    // The face index from the hit names a triangle; its three vertices are moved
                    // into world space with the node's world matrix, so the plane is in model
                    // coordinates.
                    newSceneNode.DisplayList.GetFace(index, ref v0, ref v1, ref v2);
                    newSceneNode.DisplayList.GetVertex(v0, p0);
                    newSceneNode.DisplayList.GetVertex(v1, p1);
                    newSceneNode.DisplayList.GetVertex(v2, p2);

                    p0.Transform(newSceneNode.WorldTransform.Matrix);
                    p1.Transform(newSceneNode.WorldTransform.Matrix);
                    p2.Transform(newSceneNode.WorldTransform.Matrix);

                    // chosenPlane now lies through the hit triangle and is what the 2D branches of
                    // TransferPoint return.
                    chosenPlane = new Plane(p0, p1, p2);
                }
            }
        }

        protected override void UpdateCurrentFields(IViewMapGeo newViewMap, int newMousePosX, int newMousePosY)
        {
            base.UpdateCurrentFields(newViewMap, newMousePosX, newMousePosY);
        }

        public override Result OnMouseMove(object sender, System.Windows.Forms.MouseEventArgs e, IViewMapGeo viewMap)
        {
            Result result = base.OnMouseMove(sender, e, viewMap);

            // After the base mouse handling, the crease under currentPoint is identified, so the
            // next TransferPoint sees the crease now under the cursor.
            roofConstraint.IdentifyRoofCrease(this.currentPoint);

            return result;
        }
    }
}
