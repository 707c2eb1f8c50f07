using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Text;
using Torvolio.CyMath;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.PrilaZo;
using System;
using System.Text;
using System.Windows.Forms;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.Plugins.Terrain
{
    /// <summary>
    /// Tool for the Terrain. Places new height points on the terrain
    /// </summary>
    public class TerrainFormHeightPointToolPoint : ToolOnePoint
    {
        public TerrainFormHeightPointToolPoint(Document doc, BFoil foil, String undoText,  Cursor cursor, ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode)
        {
            // Reuses the registered base properties for height points if there are any; otherwise
            // a fresh set is built from the dialog defaults.
            alt = (TerrainFormHeightPointProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(TerrainFormHeightPoint), 0);
            if (alt == null)
            {
                alt = new TerrainFormHeightPointProperties(new Vector3());
                alt.ReadDefaults(new CyDialogDefaultsEventArgs(alt, false));
            }
        }

        /// <summary>
        /// This method is called when the user has entered a point
        /// and it adds a new TerrainFormHeightPoint Object to the terrain
        /// </summary>
        protected override Tool.Result TransferPoint(Vector3 point)
        {
            Tool.Result tool = base.TransferPoint(point);
            if (tool == Tool.Result.Done)
            {
                alt.Point.x = point.x;
                alt.Point.y = point.y;
                // Only x and y come from the click; z is still the height remembered from the
                // previous point.
                TerrainFormHeightPoint terrainHeightPoint = new TerrainFormHeightPoint(document, alt);

                TextProperties terrainHeightPointTextProps = new TextProperties(typeof(BHeightPointText));
                terrainHeightPointTextProps.ReadDefaults(new CyDialogDefaultsEventArgs(terrainHeightPointTextProps, false));
                // Text defaults are copied into the point before the dialog opens, so the user can
                // edit the label properties there.
                terrainHeightPointTextProps.CopyValuesTo(terrainHeightPoint.Props.TextProps);

                if (terrainHeightPoint.ShowDialog() == DialogResult.OK)
                {
                    Unit zUnit = GlobalConfig.Units[1];
                    TerrainFormHeightPointProperties props = terrainHeightPoint.Props;
                    // Without a configured unit, the height is written with two decimals and " m",
                    // e.g. 12.345 becomes "12.35 m".
                    terrainHeightPointTextProps.Text = zUnit != null ? zUnit.FormatValue(props.Point.z, true) : string.Format("{0:F2} m", props.Point.z);
                    BHeightPointText text = new BHeightPointText(Document, terrainHeightPoint, currentViewMap.View, terrainHeightPointTextProps);
                    BEnvironment environment = AECManager.GetEnvironment(document);
                    // The point goes on the current foil only if that foil belongs to the terrain
                    // group; otherwise it goes on the terrain's own foil.
                    // The point and its height text are inserted (and undone) together; the text goes into the
                    // point's foil, where the point looks for it.
                    document.DocUndoManager.OpenEntry(Torvolio.CyCore.UndoRedo.UndoManager.UndoType.Inserted, ResourceHelper.GetString("strTerrainHeightTextSingular"));
                    document.Insert(terrainHeightPoint, ((BGroup)environment.Terrain.TerrainObject.Foil).BaseObjectList.Contains(Foil) ? Foil : environment.Terrain.TerrainObject.Foil, Document.UndoMode.CreateItem);
                    document.Insert(text, terrainHeightPoint.Foil, Document.UndoMode.CreateItem);
                    document.DocUndoManager.CloseEntry();
                    terrainHeightPoint.Props.TextProps.CopyValuesTo(text.TextProps);
                    // The label is taken out of the view manager and put back around RebuildText
                    // so the views pick up the new text.
                    document.ViewManRemove(text, false);
                    text.RebuildText();
                    document.ViewManInsert(text, false);
                }
                // Runs even when the dialog is cancelled, so the next point starts from the height
                // last shown in the dialog.
                alt.Point.x = 0;
                alt.Point.y = 0;
                alt.Point.z = terrainHeightPoint.Props.Point.z;
                tool = Result.Finished;
            }
            return tool;
        }

        public override BasePropertiesCollList Properties
        {
            get
            {
                BasePropertiesCollList basePropertiesCollList = new BasePropertiesCollList();
                basePropertiesCollList.Add (alt);
                return basePropertiesCollList;
            }
        }

        /// <summary>
        /// Shared template for every point this tool places: it carries the last confirmed height
        /// forward and is the only entry in Properties.
        /// </summary>
        private readonly TerrainFormHeightPointProperties alt;
    }
}
