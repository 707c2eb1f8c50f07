/*
 * Builds facade walls from two picked points on top of the general wall tool. When the second
 * point arrives, CreateWallAndInsert may shift the picked line by half the wall thickness, finds
 * the story from the active foil and builds the wall through the overridable CreateWall. It then
 * inserts the wall either without undo for numeric refinement, intersecting it with its
 * neighbours, or as one undo step. CreateWall, CreatePropertiesAndCursor and ShowPropertiesDialog
 * all look up the property list for FacadeWall with key 9. A grid properties dialog opens before
 * the first point, and deactivating a plain FacadeWallTool rebuilds the document's facade
 * elements.
 */
#region Using directives

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using System;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall.FacadeGrid;

#endregion

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    /// <summary>
    /// Tool zum Erstellen von Wänden mit Hilfe von Punktpaaren.
    /// </summary>

    public class FacadeWallTool : WallTool
    {
        #region Constructors

        /// <summary>
        /// Konstruiert das Tool
        /// </summary>
        public FacadeWallTool(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, bool freezeInput) :
            base(doc, foil, undoText, cursor, exclusiveMode, freezeInput)
        {
        }

        /// <summary>
        /// Konstruiert das Tool
        /// </summary>
        public FacadeWallTool(Document doc, BFoil foil, string undoText, Cursor cursor,
            ExclusiveMode exclusiveMode, WallTool.CursorType cursorType,
            WallType wallType, bool numericRefinish, bool parallel, bool freezeInput) :
            base(doc, foil, undoText, cursor, exclusiveMode, cursorType, wallType, numericRefinish, parallel, freezeInput)
        {
        }

        #endregion Constructors#

        #region overrides

        /// <summary>
        /// Legt nach Abschluss des Positionierungsvorgangs eine Wand
        /// an den gewünschten Außenmaßen an.
        /// </summary>
        /// <param name="point">zweiter Punkt zum Plazieren</param>
        protected override void CreateWallAndInsert(Vector3 point)
        {
            FacadeWall wall = null;
            // The returned flag records whether the model space views were switched off, so the
            // finally block re-enables them only in that case.
            bool modelSpaceHidden = document.DisableAllViewMans(ViewManEnableToggleFlags.ModelSpace);
            try
            {
                // Both endpoints take the start point's z, so any height of the second point is
                // dropped.
                double z = StartPoint.z;
                Vector2 oP = new Vector2(StartPoint);
                Vector2 pT = new Vector2(point);

                switch (mode)
                {
                    // In Left mode both endpoints move by half the thickness along the unit normal
                    // of the picked direction. With thickness 0.3 the wall axis lies 0.15 from the
                    // picked line, which becomes a wall face. Right mode uses Perpendiculared
                    // instead, and any other mode keeps the picked line as the axis.
                    case InputMode.Left:
                        Vector2 pL = pT.Subtracted(oP).Normalized().PerpendicularedRight();
                        oP.AddToPoint(wallProps.Thickness / 2, pL);
                        pT.AddToPoint(wallProps.Thickness / 2, pL);
                        break;

                    case InputMode.Right:
                        Vector2 pR = pT.Subtracted(oP).Normalized().Perpendiculared();
                        oP.AddToPoint(wallProps.Thickness / 2, pR);
                        pT.AddToPoint(wallProps.Thickness / 2, pR);
                        break;
                }

                // The foil of the view where the first point was picked takes precedence over the
                // current view's foil.
                BFoil foil = CurrentViewMap.ActiveFoil;
                if (StartViewMap != null)
                    foil = StartViewMap.ActiveFoil;
                var story = AECManager.GetStoryFromFoil(document, foil);
                // The exception is caught below and only logged, so no wall is created.
                if (story == null)
                    throw new BaseNullReferenceException("No current story available!");
                // With AutoHeight the story height is written into the shared wall properties
                // before the wall is built from them.
                if (wallProps.AutoHeight)
                    wallProps.Height = story.Height;

                wall = this.CreateWall(story, new Vector3(oP, z), new Vector3(pT, z));

                // Outside sequenced two-point input the list keeps only the newest wall; in
                // sequenced input walls accumulate.
                if (theCursorType != CursorType.TwoPointsSequenced)
                    walls.Clear();

                if (numericRefinish)
                    wall.IsInterim = true;

                // For numeric refinement the interim wall goes in without undo and is joined to
                // its neighbours by fillet. Each wall collected in sj is taken out of the views,
                // rebuilt and put back so the display shows its changed geometry.
                if (numericRefinish)
                {
                    document.Insert(wall, foil, Document.UndoMode.NoUndo);

                    BaseObjectCollList sj = new BaseObjectCollList();
                    Torvolio.CaltaRa.Elements.Wall.WallIntersector.AddOneWall(wall, foil, IntersectionMode.Fillet, true, false, sj);
                    foreach (IBaseObject o in sj)
                    {
                        BaseWall w = (BaseWall)o;
                        document.ViewManRemove(w, false);
                        w.Rebuild(false, false);
                        document.ViewManInsert(w, false);
                    }
                }
                else
                {
                    // The normal path records one undo step labelled with undoText.
                    document.Insert(wall, foil, undoText);
                }

                walls.Add(wall);
                // In numeric refinement the first wall of the list no longer intersects at its
                // start.
                if (numericRefinish)
                    walls[0].intersectAtBeginning = false;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                // Only a wall that actually reached the document is rolled back; its undo entry, if
                // one was made, is dropped first so the undo stack does not point at the removed wall.
                if (wall != null && this.document.FindBaseObjectByGuid(wall.ObjectGuid) != null)
                {
                    if (!numericRefinish)
                        document.DocUndoManager.RemoveOneEntry();
                    document.Remove(wall, Document.UndoMode.NoUndo);
                    // In sequenced input the tool falls back to one placed point, with the failed
                    // endpoint as the new start, so input can continue from there.
                    if (theCursorType == CursorType.TwoPointsSequenced)
                    {
                        count = 1;
                        startPoint = new Vector3(point);
                    }
                }
            }
            finally
            {
                if (modelSpaceHidden)
                    document.EnableAllViewMans(true);
            }
        }

        /// <summary>
        /// Erzeugt eine neue Fassadenwand an den angegebenen Koordinaten.
        /// </summary>
        /// <param name="story">die Geschoss, in die die Wand eingefügt wird</param>
        /// <param name="p1">Anfangspunkt der Wand</param>
        /// <param name="p2">Endpunkt der Wand</param>
        /// <returns>neue Wand</returns>
        protected virtual FacadeWall CreateWall(BStory story, Vector3 p1, Vector3 p2)
        {
            // An empty list is filled with wall, layout and grid properties, and the new wall
            // receives the whole list.
            BasePropertiesCollList properties = Application.BaseProps.FindBasePropertiesList(typeof(FacadeWall), 9);
            if (properties.Count == 0)
            {
                properties.Add(new BaseWallProperties(typeof(FacadeWall), 9, false));
                properties.Add(new BaseLayoutProperties(typeof(FacadeWall), 9, false));
                properties.Add(new FacadeWallGridProperties(typeof(FacadeWall), 9));
            }
            FacadeWall wall = new FacadeWall(document, story, p1, p2, 0.0, 0.0, properties);
            return wall;
        }


        /// <summary>
        /// The guide-line flag chooses between the two cursor kinds.
        /// </summary>
        protected override void CreateCursor(bool guideLine)
        {
            if (guideLine)
                cursor = new WallGuideLineCursor(this);
            else cursor = new WallCursor(this);
        }

        /// <summary>
        /// Unlike CreateWall, an empty list gets only wall and layout properties here, no grid
        /// properties.
        /// </summary>
        protected override void CreatePropertiesAndCursor(WallType wallType)
        {
            BasePropertiesCollList properties = Application.BaseProps.FindBasePropertiesList(typeof(FacadeWall), 9);
            if (properties.Count == 0)
            {
                properties.Add(new BaseWallProperties(typeof(FacadeWall), 9, false));
                properties.Add(new BaseLayoutProperties(typeof(FacadeWall), 9, false));
            }
            wallProps = properties.GetTypedObject(typeof(BaseWallProperties)) as BaseWallProperties;
            layoutProps = properties.GetTypedObject(typeof(BaseLayoutProperties)) as BaseLayoutProperties;
            // If the list has no wall properties of that type, fresh ones are made and filled from
            // the configured defaults category, without being added to the list.
            if (wallProps == null)
            {
                wallProps = new BaseWallProperties(typeof(FacadeWall), 9, true);
                CyDialogDefaultsEventArgs e = new CyDialogDefaultsEventArgs();
                e.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.Defaults, wallProps)];
                wallProps.ReadDefaults(e);
            }
            // Walls without materials get default ones before their display materials are created.
            if (wallProps.Materials.Count == 0)
            {
                wallProps.CreateDefaultMaterials();
            }
            wallProps.Materials.InstantiateVisuMaterials(true);
            if (layoutProps == null)
            {
                layoutProps = new BaseLayoutProperties(typeof(FacadeWall), 9, true);
                CyDialogDefaultsEventArgs e = new CyDialogDefaultsEventArgs();
                e.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.Defaults, layoutProps)];
                layoutProps.ReadDefaults(e);
            }
            layoutProps.Materials.InstantiateVisuMaterials(true);
            // Additional wall properties start empty on every call.
            this.additionalWallProperties = new System.Collections.Generic.List<BaseProperties>();

            // The tool's Properties receive the whole looked-up list, including any grid
            // properties, not the fallback objects created above.
            this.Properties.AddRange(properties);
            cursor = new WallCursor(this);
        }

        public override void OnDeactivate(Result result)
        {
            base.OnDeactivate(result);
            // The exact type check keeps subclasses from triggering the facade rebuild after the
            // base deactivation.
            if (this.GetType() == typeof(FacadeWallTool))
                FacadeManager.BuildFacadeElements(document, true);
        }

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            // A count of zero means no point has been placed yet, so the dialog opens once, before
            // the first point is handed to the base tool.
            if (this.Count == 0)
            {
                ShowPropertiesDialog();
            }
            return base.TransferPoint(point);
        }

        protected virtual void ShowPropertiesDialog()
        {
            FacadeWallGridProperties p = Application.BaseProps.FindBasePropertiesList(typeof(FacadeWall), 9)
                .GetTypedObject(typeof(FacadeWallGridProperties)) as FacadeWallGridProperties;
            // Nothing is shown when the list holds no grid properties, for example when only
            // CreatePropertiesAndCursor has filled it.
            if (p != null)
                p.ShowDialog();
        }

        #endregion overrides
    }
}
