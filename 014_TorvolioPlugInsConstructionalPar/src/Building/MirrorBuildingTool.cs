/*
 * Mirrors the movable objects of the building that owns the active foil across a line picked with
 * two clicks. Depending on the copy flag, it either mirrors that building in place or mirrors a
 * newly built copy of it. The constructor fills the shared source list and a bounding contour. The
 * second click derives a midpoint and a perpendicular axis and hands them to one of the two mirror
 * paths. The copy path rebuilds stories and foils, then copies objects foil by foil. It then
 * refills the source list with the copies, so the mirror and the later repairs act only on the new
 * building.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
    public class MirrorBuildingTool : ToolTwoPoints
    {
        /// <summary>
        /// Objects the mirror acts on. It starts as the original building's objects, and in the
        /// copy path it is refilled with the copies before mirroring.
        /// </summary>
        private readonly BaseObjectCollList sourceObjects = new BaseObjectCollList();

        /// <summary>
        /// True selects CopyByMirroringAtBuilding in TransferPoint; false mirrors the existing
        /// building in place.
        /// </summary>
        private readonly bool copy;

        /// <summary>
        /// Building of the foil's story. It stays null when the foil is not an AEC foil; then no
        /// contour is built and every click is refused.
        /// </summary>
        private BBuilding building;

        /// <summary>
        /// TransferPoint only checks this for null, and a null value blocks the mirror.
        /// </summary>
        private Poly3List boundingContours;
        /// <summary>
        /// Midpoint of the picked line and the in-plane vector derived from its direction, passed
        /// together to MirrorObjects.
        /// </summary>
        private Vector3 referencePoint;
        private Torvolio.CyMath.Geo3D.Line3 axis;
        private Vector3 baseAxis;

        public MirrorBuildingTool(IViewMap viewMap, Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, bool copy)
            : base(doc, foil, undoText, cursor, exclusiveMode, false)
        {
            this.copy = copy;
            this.exclusivityMode = ExclusiveMode.MapOnly;
            this.startViewMap = viewMap;

            // Only an AEC foil leads to a building; for any other foil the building, source list
            // and contours stay unset.
            var foilAEC = this.foil as BFoilAEC;
            if (foilAEC != null)
            {
                this.building = foilAEC.Story.Building;
                this.GetSourceObjectsOfBuilding(this.building);

                this.CalculateBoundingContours();

                this.cursor = new CursorStandard(this, CursorStandard.CursorType.ArrowSmall);
            }
        }

        protected override Result TransferPoint(Vector3 point)
        {
            // The base call records the click, so Count and currentPoint below already include it.
            base.TransferPoint(point);

            if (this.boundingContours == null)
            {
                return Result.Error;
            }

            // One point cannot define a line, so the first click is refused and the mirror waits
            // for the second.
            if (this.Count <= 1)
            {
                return Result.Error;
            }

            // For clicks at (0,0) and (4,0), the reference point is (2,0). The direction (4,0)
            // normalizes to (1,0), and Perpendicular is then applied to it before it becomes
            // baseAxis.
            this.axis = new Torvolio.CyMath.Geo3D.Line3(this.StartPoint, this.currentPoint);
            this.referencePoint = this.axis.p1.MidPoint(this.axis.p2);
            Vector2 mirrorBaseLine = new Vector2(this.axis.p2 - this.axis.p1);
            mirrorBaseLine.Normalize();
            mirrorBaseLine.Perpendicular();
            this.baseAxis = new Vector3(mirrorBaseLine);
            if (this.copy)
            {
                this.CopyByMirroringAtBuilding();
            }
            else
            {
                this.MirrorLocal();
            }

            return Result.End;
        }

        public override void SetStatusbarText()
        {
            // Only the prompt for the first two clicks is set; once two points exist, the status
            // bar text is left unchanged.
            if (this.Count < 2)
            {
                Application.StatusbarText = Torvolio.PlugIns.ConstructionalParts.ResourceHelper.GetString("strMirrorBuilding");
                return;
            }
        }

        private void CalculateBoundingContours()
        {
            // Prefers the convex hull of all stories' outlines, flattened into one polygon at z 0.
            // If no story has an outline, it falls back to each constructional element's 2D shape
            // in the start view, and stays null if that view is not 2D.
            var contours = new Poly2List();
            for (int i = 0; i < this.building.Stories.Count; i++)
            {
                var storyOutlineContours = this.building.Stories[i].GetOutlineContours();
                if (storyOutlineContours != null && storyOutlineContours.Count != 0)
                {
                    contours.AddRange(storyOutlineContours);
                }
            }

            if (contours.Count > 0)
            {
                this.boundingContours = new Poly3List();
                this.boundingContours.Add(new Torvolio.CyMath.Geo3D.Poly3(contours.ConvexHull(), 0));
                return;
            }

            var showOn = this.startViewMap.ViewMan as ViewMan2D;
            if (showOn != null)
            {
                this.boundingContours = new Poly3List();
                // The list can end up empty here, which is still non-null and lets TransferPoint
                // proceed.
                foreach (IBaseObject element in this.sourceObjects)
                {
                    var cElement = element as BConstructionalElement;
                    if (cElement != null)
                    {
                        this.boundingContours.Add(
                            new Torvolio.CyMath.Geo3D.Poly3(((BaseObject)cElement).GetPoly2D(showOn)));
                    }
                }
            }
        }

        private void MirrorLocal()
        {
            // View managers are disabled for the batch change and re-enabled only when this call
            // was the one that disabled them, even if mirroring throws.
            bool doDisable = this.document.DisableAllViewMans(ViewManEnableToggleFlags.Persistent);
            try
            {
                this.document.MirrorObjects(this.sourceObjects, this.referencePoint, this.baseAxis, true);
            }
            finally
            {
                if (doDisable)
                {
                    this.document.EnableAllViewMans(true);
                }
            }

            this.UpdateAllViews(ViewUpdateReason.ObjectManipulation);
        }

        private void CopyByMirroringAtBuilding()
        {
            // One transfer-properties object is shared by every reference collection and copy call
            // below.
            var copySource = new StoryTransferProperties();
            var doDisable = this.document.DisableAllViewMans(ViewManEnableToggleFlags.Persistent);

            try
            {
                // The undo entry groups the whole creation. The building is inserted with undo,
                // while stories and foils are inserted inside the entry with NoUndo.
                this.document.DocUndoManager.OpenEntry(UndoManager.UndoType.Normal, Torvolio.CaltaRa.ResourceHelper.GetString("strBuildingSingular"));
                var environment = AECManager.GetEnvironment(this.document);
                BBuilding newBuilding = new BBuilding(this.document, environment);
                this.document.Insert(newBuilding, environment.Foil, Document.UndoMode.UndoEnabled);
                environment.AddBuilding(newBuilding);

                // Maps each original that some source surface area references to the GUID of its
                // copy, so copied surface areas can be retargeted once all copies exist.
                Dictionary<BaseObject, Guid> changes = new Dictionary<BaseObject, Guid>();

                foreach (var originalStory in this.building.Stories)
                {
                    var newStoryProperties = new Torvolio.CaltaRa.Model.StoryProperties();
                    newStoryProperties.CopyValuesFrom(originalStory.Props);
                    newStoryProperties.Parent = newBuilding;
                    var newStory = new BStory(this.document, newBuilding, newStoryProperties, newStoryProperties.Level, false);
                    newBuilding.AddStory(newStory);
                    this.document.Insert(newStory, newBuilding.Foil, Document.UndoMode.NoUndo);

                    foreach (var foilObject in originalStory.Foils.BaseObjectList)
                    {
                        var originalFoil = (BFoil)foilObject;

                        // The new foil's working plane sits at the original story's level.
                        WorkingPlane workingPlane = new WorkingPlane(string.Empty);
                        workingPlane.PlanePoint.z = ((AECModelNode)originalStory).Level;

                        var newFoil = new BFoilAEC(this.document, newStory, ((BGroup)originalFoil).Name, workingPlane);
                        newStory.AddFoil(newFoil);

                        // The references are collected for the foil being copied.
                        var oneWayRefs = this.building.CollectOneWayReferences(originalFoil, copySource);

                        // Fresh GUID lists for each foil, filled by CopyObjectToNewFoil.
                        var aMap = new GuidCollList();
                        var sMap = new GuidCollList();

                        // Surface areas among the originals that reference other objects. The list
                        // is rebuilt for every foil from the same source list, so its content is
                        // the same each time.
                        var sourceSurfaceAreas = new List<BaseSurfaceArea>();
                        foreach (IBaseObject sourceObject in this.sourceObjects)
                        {
                            var surfaceArea = sourceObject as BaseSurfaceArea;
                            if (surfaceArea != null)
                            {
                                if (surfaceArea.ReferencedGuids?.Count > 0)
                                {
                                    sourceSurfaceAreas.Add(surfaceArea);
                                }
                            }
                        }

                        foreach (IBaseObject sourceObject in this.sourceObjects)
                        {
                            BaseObject baseObject = (BaseObject)sourceObject;
                            // Only objects of the foil being copied are handled in this pass. A
                            // hole whose parent is a stair is skipped, because stair apertures are
                            // recreated after mirroring.
                            if (baseObject.Foil == originalFoil)
                            {
                                var hole = baseObject as Torvolio.CaltaRa.Elements.BaseHole;
                                if (hole == null || (!(hole.Parent is Torvolio.CaltaRa.Elements.BaseStair)))
                                {
                                    // The count before copying shows whether a copy was appended.
                                    // If it grew, the first new entry sits at the old count; for
                                    // example, with 5 objects before, the copy is at index 5.
                                    int numBaseObjects = newFoil.BaseObjectList.Count;
                                    newBuilding.CopyObjectToNewFoil(baseObject, copySource, newFoil, oneWayRefs, aMap, sMap);

                                    if (numBaseObjects < newFoil.BaseObjectList.Count)
                                    {
                                        // Something was copied
                                        IBaseObject copiedObject = newFoil.BaseObjectList[numBaseObjects];
                                        if (sourceSurfaceAreas.FindAll(e => e.ReferencedGuids.Contains(baseObject.ObjectGuid)).Count > 0)
                                        {
                                            changes.Add(baseObject, copiedObject.ObjectGuid);
                                        }
                                    }
                                }
                            }
                        }

                        // The object list is captured before the foil is inserted, and only the
                        // measurements in it get their lines inserted.
                        var objectCollection = new BaseObjectCollList(newFoil.BaseObjectList);
                        this.document.Insert(newFoil, null, Document.UndoMode.NoUndo);
                        foreach (var newFoilObject in objectCollection)
                        {
                            var measurement = newFoilObject as BMeasure;
                            if (measurement != null)
                            {
                                measurement.InsertLines(Document.UndoMode.NoUndo);
                            }
                        }
                    }
                }

                // The entry is closed here, so the reference updates and the mirror below run
                // after it.
                this.document.DocUndoManager.CloseEntry();
                // From here sourceObjects holds the new building's objects, so the originals are
                // not mirrored in this path.
                this.GetSourceObjectsOfBuilding(newBuilding);

                foreach (var sourceObject in this.sourceObjects)
                {
                    var sourceSurface = sourceObject as BaseSurfaceArea;
                    if (sourceSurface != null)
                    {
                        // A copied surface area can still hold an original's GUID. Each such GUID
                        // is swapped for the copy's GUID through the recorded mapping.
                        for (int i = 0; i < sourceSurface.ReferencedGuids.Count; i++)
                        {
                            var id = sourceSurface.ReferencedGuids[i];
                            foreach (var change in changes)
                            {
                                if (change.Key.ObjectGuid == id)
                                {
                                    sourceSurface.UpdateReferencesAfterCopying(change.Key, changes[change.Key]);
                                }
                            }
                        }
                    }
                }

                foreach (var baseObject in this.sourceObjects)
                {
                    var wall = baseObject as BaseWall;
                    if (wall != null)
                    {
                        // Each copied wall is reset before the mirror is applied.
                        wall.Reset();
                    }
                }

                // Mirrors the copies, passing false as the last argument, where MirrorLocal passes
                // true.
                this.document.MirrorObjects(this.sourceObjects, this.referencePoint, this.baseAxis, false);

                foreach (var newObject in this.sourceObjects)
                {
                    var measurement = newObject as BMeasure;
                    if (measurement != null)
                    {
                        // After mirroring, measurement lines are rebuilt from scratch, openings
                        // regenerate their solid geometry, and each stair recreates its aperture.
                        measurement.RemoveLines(Document.UndoMode.NoUndo);
                        measurement.CreateLines(null);
                        measurement.InsertLines(Document.UndoMode.NoUndo);
                    }

                    var opening = newObject as BaseOpening;

                    if (opening != null)
                    {
                        opening.ConstructSolidGeometry();
                    }

                    var stair = newObject as BaseStair;
                    if (stair != null)
                    {
                        // If a stair has several hole children, the last one found becomes its
                        // aperture.
                        foreach (var child in stair.Children)
                        {
                            var hole = child as BaseHole;
                            if (hole != null)
                            {
                                stair.Aperture = hole;
                            }
                        }

                        stair.CreateAndInsertAperture();
                    }
                }
            }
            finally
            {
                if (doDisable)
                {
                    this.document.EnableAllViewMans(true);
                }
            }
        }

        private void GetSourceObjectsOfBuilding(BBuilding building)
        {
            // Clears first, so calling it again for the copy replaces the originals instead of
            // adding to them.
            this.sourceObjects.Clear();
            foreach (var story in building.Stories)
            {
                foreach (var foil in story.Foils.BaseObjectList)
                {
                    foreach (var baseObject in ((BGroup)(BFoil)foil).BaseObjectList)
                    {
                        var realObject = (BaseObject)baseObject;
                        // An object is taken when it can be rotated and mirrored and has no
                        // mutation parent that also can. An object whose parent qualifies is left
                        // for that parent to carry.
                        if (realObject.IsMutableBy(Torvolio.CyCore.Modifications.Rotate | Torvolio.CyCore.Modifications.Mirror))
                        {
                            var mutationParent = realObject.GetMutationParent(Torvolio.CyCore.Modifications.Rotate | Torvolio.CyCore.Modifications.Mirror);
                            if (mutationParent == null || !mutationParent.IsMutableBy(Torvolio.CyCore.Modifications.Rotate | Torvolio.CyCore.Modifications.Mirror))
                            {
                                this.sourceObjects.Add((IBaseObject)realObject);
                            }
                        }
                    }
                }
            }
        }
    }
}
