/*
 * Lets the user pick two points, makes a drain along them and, once the drain's dialog is
 * confirmed, adds the result to the terrain. The constructor finds the shared drain properties or
 * builds default ones. TransferPoint lets the base class collect the points. When the base class
 * reports Finished, TransferPoint writes the line into the properties and opens the dialog.
 * Depending on the drain's combine mode, either the drain itself is inserted or each of its height
 * points becomes its own height point object.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath;
using Torvolio.Plugins.Terrain;

namespace Torvolio.Plugins.Terrain
{
    public class TerrainFormDrainToolLine : ToolNPoints
    {
        private TerrainFormDrainProperties Props;

        public TerrainFormDrainToolLine(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, 2)
        {
            // A cursor passed in by the caller is kept; only a null cursor is replaced by the
            // drain cursor bound to this tool.
            if (cursor == null)
                this.cursor = new TerrainFormDrainCursor(this);

            adjustAtObjectFlags = SnapOnObjectFlags.Sides;
            // Looked up by the drain element type with index 0; a null result means no set is
            // registered, so a new one is made and filled from its defaults.
            Props = (TerrainFormDrainProperties)Application.BaseProps.FindBaseProperties(typeof(TerrainFormDrain), 0);
            if (Props == null)
            {
                Props = new TerrainFormDrainProperties();
                Props.ReadDefaults(new CyGUI.Base.CyDialogDefaultsEventArgs(Props, false));
            }
        }

        protected override Result TransferPoint(Vector3 point)
        {
            Result result = base.TransferPoint(point);

            // Only the step that completes the points builds a drain; every other result is passed
            // back unchanged.
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
            {
                // Points[0] and Points[1] are the two picked points, turned into 2D vectors for
                // the drain line.
                Props.Line = new Line2(new Vector2(Points[0]), new Vector2(Points[1]));
                Props.EditInDialog = true;
                TerrainFormDrain drain = new TerrainFormDrain(document, Props);
                if (drain.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    drain.Props.EditInDialog = false;
                    // In any mode other than Combine the drain goes in as one object; with Combine
                    // it is split into separate height points instead.
                    if (drain.CombineMode != BTerrain.TerrainOp.Combine)
                    {
                        BEnvironment environment = AECManager.GetEnvironment(document);
                        // Targets the tool's foil when the terrain's foil group lists it, and
                        // otherwise the terrain's own foil; the height point branch below uses the
                        // same rule.
                        document.Insert(drain, ((BGroup)environment.Terrain.TerrainObject.Foil).BaseObjectList.Contains(Foil) ? Foil : environment.Terrain.TerrainObject.Foil, ResourceHelper.GetString("strInsertDrain"));
                    }
                    else
                    {
                        BaseObjectCollList newlist = new BaseObjectCollList();
                        foreach (Vertex3 hp in drain.HeightPoints)
                        {
                            TerrainFormHeightPointProperties newProps = new TerrainFormHeightPointProperties(hp.Position);
                            newProps.ReadDefaults(new CyGUI.Base.CyDialogDefaultsEventArgs(newProps, false));
                            TerrainFormHeightPoint newHp = new TerrainFormHeightPoint(document, newProps);
                            newlist.Add(newHp);
                        }

                        if (newlist.Count > 0)
                        {
                            BEnvironment environment = AECManager.GetEnvironment(document);
                            // The returned flag says whether the view managers were enabled; the
                            // finally block turns them back on only in that case, so a caller that
                            // had already disabled them keeps them off.
                            bool oldEnableAllViewMans = document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

                            try
                            {
                                environment.Terrain.TerrainObject.LockUpdate();
                                document.Insert(newlist, ((BGroup)environment.Terrain.TerrainObject.Foil).BaseObjectList.Contains(Foil) ? Foil : environment.Terrain.TerrainObject.Foil, ResourceHelper.GetString("strInsertDrain"));
                                environment.Terrain.TerrainObject.UnlockUpdate();
                            }
                            finally
                            {
                                if (oldEnableAllViewMans)
                                    document.EnableAllViewMans();
                            }
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// A new list holding just the drain properties is built on every read.
        /// </summary>
        public override BasePropertiesCollList Properties
        {
            get
            {
                BasePropertiesCollList list = new BasePropertiesCollList();
                list.Add(Props);
                return list;
            }
        }
    }
}
