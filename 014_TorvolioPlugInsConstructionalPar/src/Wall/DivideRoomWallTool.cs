/*
 * Places divide-room walls by clicking pairs of points on the current story's foil. The
 * constructor resolves the shared wall and layout property sets, creating them and filling them
 * with defaults when they are absent. It also caches the story's level and height and installs a
 * DivideRoomWallCursor, which reads these values back through the public getters. TransferPoint
 * creates and inserts one wall per completed point pair, then rewinds the point counter according
 * to the cursor type so the tool keeps running.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    public class DivideRoomWallTool : ToolTwoPoints
    {
        protected WallTool.CursorType cursorType;
        protected BaseWallProperties wallProps;
        protected BaseLayoutProperties layoutProps;
        protected double storyLevel;
        protected double storyHeight;

        public DivideRoomWallTool(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode,
            WallTool.CursorType cursorType) : base(doc, foil, undoText, cursor, exclusiveMode, false)
        {
            // The stored list is shared for this element type; seeding it when empty makes the
            // typed lookups below find both property sets.
            BasePropertiesCollList propsList = Application.BaseProps.FindBasePropertiesList(typeof(DivideRoomWall), 5);
            if (propsList.Count == 0)
            {
                propsList.Add(new BaseWallProperties(typeof(DivideRoomWall), 5, false));
                propsList.Add(new BaseLayoutProperties(typeof(DivideRoomWall), 5, false));
            }
            wallProps = propsList.GetTypedObject(typeof(BaseWallProperties)) as BaseWallProperties;
            layoutProps = propsList.GetTypedObject(typeof(BaseLayoutProperties)) as BaseLayoutProperties;
            // A list that was non-empty but lacks a wall property set falls through to here; the
            // fresh set is filled from the global object configuration category that matches it.
            if (wallProps == null)
            {
                wallProps = new BaseWallProperties(typeof(DivideRoomWall), 5, true);
                
                CyDialogDefaultsEventArgs e = new CyDialogDefaultsEventArgs();
                e.ConfigCategory =
                    (CyConfigCategory)
                        GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.Objects, wallProps)];
                wallProps.ReadDefaults(e);
            }
            // A wall property set with no materials gets default ones before its visual materials
            // are instantiated on the next line.
            if (wallProps.Materials.Count == 0)
            {
                wallProps.CreateDefaultMaterials();
            }
            wallProps.Materials.InstantiateVisuMaterials(true);
            if (layoutProps == null)
            {
                layoutProps = new BaseLayoutProperties(typeof(DivideRoomWall), 5, true);
                
                CyDialogDefaultsEventArgs e = new CyDialogDefaultsEventArgs();
                e.ConfigCategory =
                    (CyConfigCategory)
                        GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.Objects, layoutProps)];
                layoutProps.ReadDefaults(e);
            }
            layoutProps.Materials.InstantiateVisuMaterials(true);
            Properties.AddRange(propsList);

            // Level and height are captured once here for the cursor; TransferPoint looks the
            // story up again when it builds a wall.
            BStory story = AECManager.GetStoryFromFoil(document, this.foil);
            storyLevel = story.Level;
            storyHeight = story.Height;
            this.cursorType = cursorType;
            this.cursor = new DivideRoomWallCursor(this);
        }

        protected override Result TransferPoint(Vector3 point)
        {
            // The base reports Complete when the second point of a pair is set; only then is a
            // wall built from StartPoint to point.
            if (ToolStack.Kind(base.TransferPoint(point)) == ToolStack.Kind(Result.Complete))
            {
                BStory story = AECManager.GetStoryFromFoil(document, foil);
                if (story == null)
                    throw new BaseNullReferenceException("No current story available!");
                // With AutoHeight on, the wall takes the height of the story that is current at
                // insertion time, not the cached storyHeight.
                if (wallProps.AutoHeight)
                    wallProps.Height = story.Height;
                var propsList = new BasePropertiesCollList();
                propsList.Add(wallProps);
                propsList.Add(layoutProps);
                DivideRoomWall dividedRoomWall = new DivideRoomWall(document, story, StartPoint, point, 0, 0, propsList);
                document.Insert(dividedRoomWall, foil, undoText);
                // Copying the end point into StartPoint makes the next wall start where this one
                // ended.
                StartPoint.CopyValuesFrom(point);
            }
            // After a full pair, OnePoint restarts from zero points, while TwoPointsSequenced
            // keeps the click as the first point of the next wall, chaining walls end to end;
            // other cursor types leave Count unchanged.
            if (Count == 2)
            {
                if (cursorType == WallTool.CursorType.OnePoint)
                    Count = 0;
                if (cursorType == WallTool.CursorType.TwoPointsSequenced)
                {
                    Count = 1;
                    StartPoint = point;
                }
            }
            // InProgress is returned in every case, so the tool never ends itself here.
            return Result.InProgress;
        }

        public override BasePropertiesCollList Properties
        {
            get
            {
                // A new list is built on each call, holding just the two cached property sets.
                return new BasePropertiesCollList { wallProps, layoutProps };
            }
        }

        public BaseWallProperties WallProps
        {
            get { return wallProps; }
        }

        public BaseLayoutProperties LayoutProps
        {
            get { return layoutProps; }
        }
        
        public double StoryLevel
        {
            get { return storyLevel; }
        }

        public double StoryHeight
        {
            get { return storyHeight; }
        }
    }
}
