/*
 * Copies every copyable object of a source story into a new story of a target document, placed
 * with the mouse. For an AEC source foil, the constructor collects the objects, derives an outline
 * polygon, centres the reference point on it and shows a contour cursor. Otherwise the first click
 * sets the reference point. Each mouse move recomputes the XY translation and shows it in the
 * options control. A click with a reference point already set runs SaveCurrentPoint.
 * SaveCurrentPoint creates the building, story and foils under one undo entry and copies the
 * objects foil by foil. It then moves the copies by the offset plus the level difference, re-links
 * surface-area references and rebuilds measure lines.
 */
#region Using directives

using System;
using System.Collections.Generic;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.SceneGraph;

using FenviVan.MelvaTix.Elements.Roof;

using Application = Torvolio.CyCore.Application;
using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;

#endregion

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
    #region CopyStoryTool

    public class CopyStoryTool : Tool
    {
        #region Fields

        /// <summary>
        /// Story whose foils supply the objects to copy.
        /// </summary>
        private readonly BStory story;
        private readonly BFoil foil;
        private readonly CopyStorySettings settings;

        /// <summary>
        /// Null until a reference point exists; several methods treat null as "waiting for the
        /// first click".
        /// </summary>
        private Vector3 startPoint;
        /// <summary>
        /// Outline used for the cursor and toggle offsets; null when the source foil is not an AEC
        /// foil.
        /// </summary>
        private readonly Poly2 poly;

        /// <summary>
        /// Holds the source objects until SaveCurrentPoint, then the copies created in the new
        /// story, which are the objects it moves.
        /// </summary>
        private readonly BaseObjectCollList objectsToCopy = new BaseObjectCollList();

        /// <summary>
        /// The same instance is updated in place by CalculateTranslation and handed out by
        /// Translation, so readers see live values.
        /// </summary>
        protected readonly Vector3 translation = new Vector3();

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="CopyStoryTool"/> class.
        /// </summary>
        /// <param name="settings">The settings describing the copy target.</param>
        /// <param name="undoText">The text displayed in the undo/redo stack.</param>
        /// <param name="cursor">The cursor displayed while using the tool.</param>
        /// <param name="exclusiveMode">Whether to allow other tools execution while working.</param>
        public CopyStoryTool(CopyStorySettings settings, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, bool withReferencePoint, BStory sourceStory, BFoil sourceFoil)
            : base(settings.TargetDoc, settings.TargetView.ActiveFoil, undoText, cursor, exclusiveMode)
        {
            // The exclusiveMode argument is overridden here with implicit activation.
            exclusivityMode = ExclusiveMode.implicitActivation;

            startViewMap = settings.TargetView.ViewMap;
            story = sourceStory;
            foil = sourceFoil;

            this.settings = settings;

            // Only AEC foils get a precomputed outline and a centred reference point; for other
            // foils the user clicks the reference point.
            if (sourceFoil is BFoilAEC)
            {
                CreateList(sourceStory, false);

                BoundingBox box = new BoundingBox();

                // Constructional elements contribute the world bounds of their 3D node; other
                // objects contribute their 2D footprint, converted to world coordinates, when the
                // current view map is 2D.
                foreach (IBaseObject o in objectsToCopy)
                {
                    BaseObject bo = (BaseObject)o;
                    BConstructionalElement elem = bo as BConstructionalElement;

                    if (elem != null)
                    {
                        ISceneNode node = elem.GetVisualizationObject();

                        if (node != null)
                        {
                            IBounds bounds = node.WorldBounds;

                            box.AddBounds(bounds);
                        }
                    }
                    else
                    {
                        // In der 2D-Ansicht muss der 2D-Fußabdruck verwendet werden
                        ViewMap2D viewMap = currentViewMap as ViewMap2D;
                        
                        if (viewMap != null)
                        {
                            Poly2 footprint = bo.GetPoly2D(viewMap.ViewMan as ViewMan2D);
                            
                            if (footprint != null && footprint.PointCount > 0)
                            {
                                IBounds bounds = new BoundingBox();
                                
                                foreach (Vector2 p in footprint.Points)
                                {
                                    Vector3 wc = viewMap.ViewMan2D.ViewManCtoWC(new Vector3(p));

                                    bounds.AddPoint(wc.x, wc.y, wc.z);
                                }
                                
                                box.AddBounds(bounds);
                            }
                        }
                    }
                }

                // Die Kontur wird aus den Wänden berechnet
                poly = sourceStory.GetOutlineContour();

                // With neither an outline nor any bounds there is nothing to place, so the tool
                // ends as aborted.
                if (poly == null && box.Empty)
                {
                    Finish(true);
                    return;
                }

                // Wenn keine Kontur vorhanden ist, wird diese aus der BoundingBox erzeugt
                if (poly == null)
                {
                    // The rectangle starts at the box minimum and spans its width and depth in XY;
                    // the box height is ignored.
                    Rect2 rect = new Rect2(new Vector2(box.BoxMin), box.BoxWidth, box.BoxDepth);

                    poly = rect.CreatePolygon();
                }

                startPoint = new Vector3(poly.GetCenter());

                foreach (Vector2 p in poly.Points)
                {
                    // Each vertex gets an offset from the centre. Example: centre (5,5), vertex
                    // (0,0) gives offset (5,5). With the cursor at (20,10) and that offset active,
                    // CalculateTranslation gives (20,10)−(5,5)+(5,5) = (20,10), putting the vertex
                    // under the cursor.
                    toggleOffsets.Add(startPoint - new Vector3(p));
                }

                // The cursor also receives the height difference between the new and the source
                // level.
                this.cursor = new Torvolio.PlugIns.ConstructionalParts.Cursors.ContourCursor(this, objectsToCopy, startPoint, poly, settings.NewLevel-this.settings.Level);

                lastTransferPoint = new Vector3(startPoint);

                // Vereinfache das Polygon der Kontur
                poly.RemoveDuplicates();
                // Simplification runs after the offsets and cursor were built, so those still use
                // the unsimplified vertices.
                poly.RemoveUnnecessaryPoints();

                // Without a reference-point step, the move options are shown at once.
                if (!withReferencePoint)
                {
                   optionsControl = new ToolMoveBuildingOptionsControl(this, false, false, true);
                }
            }
        }

        #endregion

        #region Event handling

        // Wenn der Mausklick registriert ist, wird die Translationsvektor errechnet
        protected override Result TransferPoint(Vector3 point)
        {
            base.TransferPoint(point);

            // First click when no reference point exists: fix it at the current point, show the
            // options and switch to an object cursor; the tool keeps running.
            if (startPoint == null)
            {
                startPoint = new Vector3(this.currentPoint);

                optionsControl = new ToolMoveBuildingOptionsControl(this, false, false, true);
                UpdateAllViews(ViewUpdateReason.RecalcLevel);
                cursor = new CursorBaseObject(this, objectsToCopy, startPoint);
                UpdateAllViews(ViewUpdateReason.Draw);
                return Result.proceed;
            }
            else
            {
                // A later click commits the copy at the current point and ends this pass.
                SaveCurrentPoint();
                return Result.finished;
            }
        }

        public override Result OnMouseMove(object sender, System.Windows.Forms.MouseEventArgs e, IViewMapGeo viewMap)
        {
            Result result =  base.OnMouseMove(sender, e, viewMap);

            // Recomputed on every move so the options control and any reader of Translation stay
            // in step with the cursor.
            CalculateTranslation(currentPoint);

			// options
			var optionsControl = this.optionsControl as ToolMoveBuildingOptionsControl;

			if (optionsControl != null)
			{
				optionsControl.CurrentDX = translation.x;
				optionsControl.CurrentDY = translation.y;
			}

			return result;
        }

        public override void SetStatusbarText()
        {
            // The reference-point prompt only applies before a start point exists.
            if (startPoint == null)
            {
                Application.StatusbarText = Torvolio.CyCore.ResourceHelper.GetString("strReferencePoint");
            }
        }

        public override void OnDeactivate(Result result)
        {
            base.OnDeactivate(result);
            // Redraws all views so cursor previews disappear.
            UpdateAllViews(ViewUpdateReason.ToolDeactivation);
        }

        #endregion

        #region Helper methds

        /// <summary>
        /// Finishes the tool and resets it so it is ready to use again.
        /// </summary>
        /// <param name="aborted"><c>true</c> if the tool hast been aborted by the user, <c>false</c> otherwise.</param>
        /// <returns>The result of the tool.</returns>
        public override Result Finish(bool aborted)
        {
            Result result = base.Finish(aborted);

            // A non-aborted finish that the base class reports as finished commits the copy here.
            if (!aborted)
            {
                if (result == Result.finished)
                {
                    SaveCurrentPoint();
                }
            }

            if (aborted)
            {
                return result;
            }
            else
            {
                // After a non-aborted finish the tool reports proceed, so it stays active for
                // another placement.
                return Result.proceed;
            }
        }

        /// <summary>
        /// Konstruiert eine Liste mit BaseObjects der Geschoss-Foliensätze
        /// </summary>
        /// <param name="story"></param>
        /// <param name="isSinglePart">
        /// Wenn true, werden auch Maßlinien hinzugefügt
        /// </param>
        private void CreateList(BStory story, bool isSinglePart)
        {
            // Cleared first, so the list holds only objects of the story passed in.
            objectsToCopy.Clear();

            foreach (IBaseObject fo in story.Foils.BaseObjectList)
            {
                foreach (IBaseObject b in ((BFoil)fo).BaseObjectList)
                {
                    BaseObject o = (BaseObject)b;
                    if (o is BGuide)
                    {
                        // Hier keine BGuide's kopieren.
                        continue;
                    }

                    // Measure lines are skipped unless isSinglePart is true; this tool always
                    // passes false.
                    if (!isSinglePart && o is BMeasureLine)
                    {
                        continue;
                    }

                    AECElement aec = o as AECElement;

                    if (aec != null)
                    {
                        // AEC elements that belong to a tree are skipped.
                        if (aec.IsPartOfTree)
                            continue;
                    }
                    if (o.IsMutableBy(Modifications.CopyPaste) || o.IsMutableBy(Modifications.Duplicate))
                    {
                        // Objects with a copy/duplicate mutation parent are skipped; only objects
                        // without one are added.
                        if (o.GetMutationParent(Modifications.CopyPaste | Modifications.Duplicate) != null) continue;
                        objectsToCopy.Add(o);
                    }
                }
            }
        }


        private void CalculateTranslation(Vector3 point)
        {
            // Solange noch der Startpunkt nicht gesetzt ist (also null) passiert nichts.
            if (startPoint == null)
            {
                // Without a start point the translation keeps its previous value.
                return;
            }

            // Errechne den Translationsvektor.
            translation.CopyValuesFrom(point - startPoint + ToggleOffset);

            // Die Updates dürfen nur in der XY-Ebene stattfinden.
            translation.z = 0;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the start point of the tool (reference point).
        /// </summary>
        public Vector3 StartPoint
        {
            get { return startPoint; }
        }

        /// <summary>
        /// Gets the translation (shift) posistion of the tool.
        /// </summary>
        public Vector3 Translation
        {
            // Hole den aktuellen Translationsvektor.
            get { return translation; }
        }

        #endregion

        private void SaveCurrentPoint()
        {
            #region Insert Levels

            // Carries the source story into CollectOneWayReferences and CopyObjectToNewFoil.
            StoryTransferProperties props = new StoryTransferProperties();

            props.SourceStory = story;

            CalculateTranslation(currentPoint);

            BStory newStory = null;
            // The flag records whether the level view managers were disabled, so the finally block
            // only re-enables them in that case.
            bool result = settings.TargetDoc.DisableAllViewMans(ViewManEnableToggleFlags.ToggleLevelViewMans);

            // From here the tool's document is the copy target.
            document = settings.TargetDoc; 
            try
            {
                #region Check Target's Building, Level, and Foils

                // All insertions up to CloseEntry belong to this single undo entry.
                document.DocUndoManager.OpenEntry(UndoManager.UndoType.WriteAccessOpened,ResourceHelper.GetString("strBuildingSingular"));
                StoryProperties clonedProperties = new StoryProperties();

                // The properties are cloned so the source story's own properties stay unchanged.
                clonedProperties.CopyValuesFrom(story.Props);

                BBuilding building;
                BEnvironment @env = AECManager.GetEnvironment(document); 
                
                // A new building is made unless the copy goes to another project without a new
                // building; in that case the target environment's current building receives the
                // story.
                if(!settings.ChangeProject || (settings.ChangeProject && settings.NewBuilding))
                {
                    building = new BBuilding(document, @env);
                    document.Insert(building, @env.Foil, Document.UndoMode.CanNotUndo);

                    @env.AddBuilding(building);
                    @env.CurrentBuilding = building;
                }
                else
                {
                    building = @env.CurrentBuilding;
                }
                clonedProperties.Parent = building;
                clonedProperties.Level = settings.NewLevel;

                // For a new project, the story current at this point is removed once the copied
                // story exists.
                BStory oldStory = settings.NewProject ? @env.CurrentBuilding.CurrentStory : null;

                newStory = new BStory(document, building, clonedProperties, clonedProperties.Level, false);

                newStory.Props.ObjectName = settings.StoryName;

                building.AddStory(newStory);
                document.Insert(newStory, building.Foil, Document.UndoMode.None);

                if (oldStory != null)       // remove the current story
                {
                    building.RemoveStory(oldStory, false);
                }

                #endregion

                // Maps each source object referenced by some surface area to the GUID of its copy;
                // the last pass uses it to re-link references.
                Dictionary<BaseObject, Guid> roomGuidMapping = new Dictionary<BaseObject, Guid>(); 

                List<BaseRoof> copiedRoofs = new List<BaseRoof>();

                foreach (IBaseObject itr in story.Foils.BaseObjectList)
                {
                    BFoil foilView = (BFoil)itr;
                   
                    // Each new foil's working plane sits at the new level.
                    WorkingPlane workingPlane = new WorkingPlane("");
                    workingPlane.PlanePoint.z = settings.NewLevel;
                   
                    BFoilAEC foilAEC = new BFoilAEC(document, newStory, foilView.Name, workingPlane);
                    newStory.AddFoil(foilAEC);

                    // The one-way references are gathered from the foil being copied on every
                    // pass.
                    BaseObjectCollList oneWayRefs = story.Building.CollectOneWayReferences(foilView, props);

                    // Liste von Guids, die im Ziel-Geschoss noch gecheckt werden muessen, ob sie zu gueltigen Referenzen wurden
                    GuidCollList oldRefs = new GuidCollList();
                    GuidCollList newRefs = new GuidCollList();

                    List<BaseSurfaceArea> surfaceAreas = new List<BaseSurfaceArea>();

                    // Pass 1: collect the surface areas with references
                    foreach (IBaseObject o in objectsToCopy)
                    {
                        BaseSurfaceArea area = o as BaseSurfaceArea;

                        if (area != null)
                        {
                            if (area.ReferencedGuids?.Count > 0)
                            {
                                surfaceAreas.Add(area);
                            }
                        }
                    }

                    foreach (IBaseObject o in objectsToCopy)
                    {
                        BaseObject baseObject = (BaseObject)o;

                        // Only objects lying on the foil currently being copied.
                        if (baseObject.Foil == foilView)
                        {
                            if (baseObject is BaseRoof)
                            {
                                copiedRoofs.Add((BaseRoof)baseObject);
                            }

                            // Objects appended from this index on are the copies made from this
                            // source object.
                            int count = foilAEC.BaseObjectList.Count;
                            building.CopyObjectToNewFoil(baseObject, props, foilAEC, oneWayRefs, oldRefs, newRefs);

                            // Copied roofs, including those inside merge groups, are attached to
                            // the new story instead of the source story.
                            if (baseObject is BaseRoof)
                            {
                                // correct the parent story
                                for (int i = count; i < foilAEC.BaseObjectList.Count; i++)
                                {
                                    BaseRoof t0 = foilAEC.BaseObjectList[i] as BaseRoof;

                                    if (t0 != null)
                                    {
                                        t0.ParentStory = newStory;
                                    }
                                }
                            }

                            if (baseObject is BaseRoofMergeGroup)
                            {
                                for (int i = count; i < foilAEC.BaseObjectList.Count; i++)
                                {
                                    BaseRoofMergeGroup merge = foilAEC.BaseObjectList[i] as BaseRoofMergeGroup;
                                    if (merge != null)
                                    {
                                        foreach (var child in merge.Children)
                                        {
                                            BaseRoof roof = child as BaseRoof;

                                            if (roof != null)
                                            {
                                                roof.ParentStory = newStory;
                                            }
                                        }
                                    }
                                }
                            }
                           
                            // The first appended object is taken as the copy whose GUID is
                            // recorded.
                            if (count < foilAEC.BaseObjectList.Count)
                            {
                                // track the new object
                                IBaseObject newO = foilAEC.BaseObjectList[count];

                                List<BaseSurfaceArea> surfaceAreaWithGuid = surfaceAreas.FindAll(e => e.ReferencedGuids.Contains(baseObject.ObjectGuid));

                                if (surfaceAreaWithGuid.Count > 0)
                                {
                                    roomGuidMapping.Add(baseObject, newO.ObjectGuid);
                                }
                            }
                        }
                    }

                    // The foil is inserted into the document only after it is filled.
                    document.Insert(foilAEC, null, Document.UndoMode.None);
                    
                    foreach (IBaseObject o in new BaseObjectCollList(foilAEC.BaseObjectList))
                    {
                        if (o is BMeasure) ((BMeasure)o).InsertLines(Document.UndoMode.None);

                    }
                }

                document.DocUndoManager.CloseEntry();

                // From here objectsToCopy holds the copies in the new story, so the move below
                // acts on them.
                CreateList(newStory, false);

                #endregion Insert Levels

                #region Move the Objects

                CyMath.Collections.Vector3List vectorList = new CyMath.Collections.Vector3List();

                Vector3 offset = translation;

                if( settings.NewProject)
                {
                    // For a new project the offset is measured from the outline centre instead of
                    // the start point.
                    offset = currentPoint - new Vector3(poly.GetCenter()) + ToggleOffset;
                }

                // Example: source level 0 and new level 3 give z = 3.
                offset.z = settings.NewLevel- settings.Level;

                foreach (IBaseObject o in objectsToCopy)
                {
                    // Walls are reset before they are moved.
                    if (o is BaseWall)
                    {
                        ((BaseWall)o).Reset();
                    }

                    if (o is BaseRoof)
                    {
                        // Roofs move only in XY; all other objects also get the level difference.
                        vectorList.Add(new Vector3(offset.x, offset.y, 0));
                    }
                    else
                    {
                        vectorList.Add(new Vector3(offset));
                    }
                }

                // The vector list follows the order of objectsToCopy, one vector per object.
                document.MoveObjects(objectsToCopy, vectorList, false);

                // Last pass, build up the references
                foreach (IBaseObject o in objectsToCopy)
                {
                    BaseSurfaceArea area = o as BaseSurfaceArea;

                    if (area != null)
                    {
                        // Example: an area copy references GUID G of source wall W, and the
                        // mapping has W→G′; the call passes W and G′.
                        for (int i = 0; i < area.ReferencedGuids.Count; i++)
                        {
                            Guid oldGuid = area.ReferencedGuids[i];

                            foreach (KeyValuePair<BaseObject, Guid> item in roomGuidMapping)
                            {
                                if (item.Key.ObjectGuid == oldGuid)
                                {
                                    area.UpdateReferencesAfterCopying(item.Key, roomGuidMapping[item.Key]);
                                }
                            }
                        }
                    }
                }

                foreach (IBaseObject o in objectsToCopy)
                {
                    BMeasure measure = o as BMeasure;
                    
                    if (measure != null)
                    {
                        // Die Maßlinien können erst erzeugt werden, wenn die Elemente schon sichtbar sind.
                        measure.RemoveLines(Document.UndoMode.None);
                        measure.CreateLines(null);
                        measure.InsertLines(Document.UndoMode.None);
                    }
                }

                #endregion

            }
            finally
            {
                // The finally block runs even if copying fails, so disabled view managers are
                // always switched back on.
                if (result)
                    settings.TargetDoc.EnableAllViewMans(true);

               // The target is marked modified whether or not the copy completed.
               document.IsModified = true; 
            }
        }
    }
    #endregion CopyStoryTool
}
