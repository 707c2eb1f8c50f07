using System;
using DialogResult = System.Windows.Forms.DialogResult;

using Torvolio.CaltaRa.Elements.Terrain;

using Torvolio.CyCore;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.Plugins.Terrain
{
	/// <summary>
	/// This is a ToolRect for the plateau feature of the CyAEC terrain elements.
	/// </summary>
    public class TerrainFormPlateauToolRect : ToolRectangle
	{
        /// <summary>
        /// This field contains a copy of the plateau properties of the tool
        /// </summary>
        private TerrainFormPlateauProperties properties;
		
        /// <summary>
        /// This function is the constructor of the TerrainFormPlateauToolRect tool.
        /// </summary>
        /// <param name="doc">This is the document the tool is used in.</param>
        /// <param name="foil">This is the BFoil plateau are to be inserted to.
        /// The BFoil might not be an element used to model a terrain.</param>
        /// <param name="undoText">This is the name of the tool. The name is used to
        /// label commands etc.</param>
        /// <param name="cursor">This is the cursor shown while the tool is used.</param>
        /// <param name="exclusiveMode">This is the exclusive mode.</param>
        public TerrainFormPlateauToolRect(Document doc, BFoil foil, string undoText,
            Cursor cursor, Tool.ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, 2,
            ToolRectangle.RectType.rtCenterSize)
		{
            // Without a cursor passed in, the tool creates its own default cursor.
            if (cursor == null)
            {
                CreateDefaultCursor(true);
            }
    		
            // The shared plateau properties are used when they are registered. Otherwise a fresh
            // set is filled from the dialog defaults.
            properties = (TerrainFormPlateauProperties)Application.BaseProps.FindBaseProperties(typeof(TerrainFormPlateau), 0);
            if(properties == null)
            {
                properties = new TerrainFormPlateauProperties();
                properties.ReadDefaults(new CyDialogDefaultsEventArgs(properties, false));
            }
		}

        /// <summary>
        /// This function uses user specified points to create a point,
        /// line, rectangle, arc etc.; here we have a rectangle
        /// </summary>
        /// <param name="point">This is a point the tool is applied to</param>
        /// <returns>This function returns the status Result of the point
        /// transfer</returns>
        protected override Tool.Result TransferPoint(Torvolio.CyMath.Vector3 point)
        {
            // Only a completed rectangle (both points placed) opens the dialog; every other result
            // is passed back unchanged.
            Tool.Result result = base.TransferPoint(point);
            if(ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.rDone))
            {
                // The lower-left corner and absolute sizes make the rectangle the same whichever
                // corner was dragged first. For points (5,8) and (2,3) this gives Rect2(2, 3, 3,
                // 5).
                double x = Math.Min(Points[0].x, Points[1].x);
                double y = Math.Min(Points[0].y, Points[1].y);
                
                double sizeX = Math.Abs(Points[1].x-Points[0].x);
                double sizeY = Math.Abs(Points[1].y-Points[0].y);
                
                properties.Rect = new Rect2(x, y, sizeX, sizeY);

                // The dialog edits the shared properties object, so EditInDialog is cleared again
                // on acceptance before the plateau is inserted.
                properties.EditInDialog = true;
                TerrainFormPlateau terrainPlateau = new TerrainFormPlateau(document, properties);
                if(terrainPlateau.ShowDialog() == DialogResult.OK)
                {
                    terrainPlateau.Props.EditInDialog = false;

                    // In replace mode the plateau itself is not inserted; only its height points
                    // are, as separate height point elements.
                    if (terrainPlateau.CombineMode != BTerrain.TerrainOp.topOpReplace)
                    {
                        BEnvironment environment = AECManager.GetEnvironment(document);
                        // The plateau goes into the tool's foil only when that foil is a child of
                        // the terrain foil group; otherwise it goes into the terrain foil itself.
                        document.Insert(terrainPlateau, (((BGroup)environment.Terrain.TerrainObject.Foil).BaseObjectList.Contains(Foil) ? Foil : environment.Terrain.TerrainObject.Foil), ResourceHelper.GetString("strInsertPlateau"));
                    }
                    else
                    {
                        // If the plateau yields no height points, nothing is inserted and the
                        // document is left unchanged.
                        BaseObjectCollList overwrittenPoints = new BaseObjectCollList();
                        foreach(Vertex3 ovwPoint in terrainPlateau.HeightPoints)
                        {
                            TerrainFormHeightPointProperties ovwProps = new TerrainFormHeightPointProperties(ovwPoint.Position);
                            // Each height point takes its defaults from its own properties, not
                            // from the plateau's.
                            ovwProps.ReadDefaults(new CyDialogDefaultsEventArgs(ovwProps, false));
                            TerrainFormHeightPoint heightPoint = new TerrainFormHeightPoint(document, ovwProps);
                            overwrittenPoints.Add(heightPoint);
                        }
                        if(overwrittenPoints.Count > 0)
                        {
                            BEnvironment envi = AECManager.GetEnvironment(document);
                            // Views are disabled during the bulk insert so they are not rebuilt
                            // and redrawn for each point. They are re-enabled only if this call
                            // disabled them.
                            bool doViewReenable = document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
                            try
                            {
                                // The terrain is locked so it does not update once per inserted
                                // point. An exception from Insert skips UnlockUpdate, but the
                                // finally block still re-enables the views.
                                envi.Terrain.TerrainObject.LockUpdate();

                                document.Insert(overwrittenPoints, (((BGroup)envi.Terrain.TerrainObject.Foil).BaseObjectList.Contains(Foil) ? Foil : envi.Terrain.TerrainObject.Foil), ResourceHelper.GetString("strInsertPlateau"));
                        
                                envi.Terrain.TerrainObject.UnlockUpdate();
                            }
                            finally
                            {
                                if(doViewReenable)
                                {
                                    document.EnableAllViewMans(true);
                                }
                            }
                        }
                    }
                }
            }
            return result;
        }
        
        /// <summary>
        /// This property defines a collection of BaseProperties
        /// a tool or it's products are made of
        /// </summary>
        public override BasePropertiesCollList Properties
        {
            get
            {
                // A new list is built on each read, but it holds the same properties instance the
                // tool edits.
                BasePropertiesCollList Hold = new BasePropertiesCollList();
                Hold.Add(properties);
                return Hold;
            }
        }
    }
}
