/*
 * Lets the user pick two points that define a terrain bank line, then opens the bank dialog and,
 * on OK, adds the result to the document. The two picked points go into a shared properties
 * object, which seeds a new TerrainFormBank. In graded mode, the bank's height points are inserted
 * instead of the bank itself. The same properties object is exposed through Properties.
 */
using System;
using System.Linq;
using System.Text;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.Plugins.Terrain
{
    public class TerrainFormBankToolLine : ToolNPoints
    {
        /// <summary>
        /// Shared bank properties that each new bank is built from. Picked lines and dialog flags
        /// are written straight into this object.
        /// </summary>
        private TerrainFormBankProperties m_FormBankProps = null;

        public TerrainFormBankToolLine(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode, 2)
        {
            // With no cursor given, the bank cursor is used so the picks get their own feedback.
            if (cursor == null)
                this.cursor = new TerrainFormBankCursor(this);

            // Uses the application's stored TerrainFormBank properties at index 0, so edits
            // persist between uses of the tool.
            m_FormBankProps = (TerrainFormBankProperties)Application.BaseProps.FindBaseProperties(typeof(TerrainFormBank), 0);

            if (m_FormBankProps == null)
            {
                // When nothing is stored yet, a fresh object is filled with its defaults.
                m_FormBankProps = new TerrainFormBankProperties();
                m_FormBankProps.ReadDefaults(new CyDialogDefaultsEventArgs(m_FormBankProps, false));           
            }
        }

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            Tool.Result result = base.TransferPoint(point);

            // Only the completing pick is acted on; intermediate results pass straight through.
            if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Complete))
            {
                // Both indexes exist here because the base constructor was told to collect exactly
                // two points.
                m_FormBankProps.Line = new Line2(new Vector2(Points[0]), new Vector2(Points[1]));
                m_FormBankProps.EditInDialog = true;
                TerrainFormBank newFormBank = new TerrainFormBank(document, m_FormBankProps);

                if (newFormBank.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    // The dialog flag is cleared after OK, so the stored properties are no longer
                    // in dialog mode.
                    newFormBank.Props.EditInDialog = false;

                    if (newFormBank.CombineMode != BTerrain.TerrainOp.Graded)
                    {
                        BEnvironment environ = AECManager.GetEnvironment(document);
                        // The bank goes into the current foil if the terrain foil's list holds it,
                        // otherwise into the terrain foil.
                        document.Insert(newFormBank, (environ.Terrain.TerrainObject.Foil.BaseObjectList.Contains(Foil)) ? Foil : environ.Terrain.TerrainObject.Foil,
                            ResourceHelper.GetString("strInsertBank"));
                    }
                    else
                    {
                        BaseObjectCollList heightPts = new BaseObjectCollList();

                        foreach (Vertex3 vert in newFormBank.HeightPoints)
                        {
                            // Each graded vertex becomes a default height point at that position.
                            TerrainFormHeightPointProperties newProps = new TerrainFormHeightPointProperties(vert.Position);
                            newProps.ReadDefaults(new CyDialogDefaultsEventArgs(newProps, false));
                            TerrainFormHeightPoint newHeightPt = new TerrainFormHeightPoint(document, newProps);
                            heightPts.Add(newHeightPt);
                        }

                        // If there are no height points, nothing is inserted and the document
                        // stays unchanged.
                        if (heightPts.Count > 0)
                        {
                            BEnvironment environ = AECManager.GetEnvironment(document);
                            // View updates are accumulated during the batch insert. The returned
                            // flag records whether this call disabled them.
                            bool disable = document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
                            try
                            {
                                environ.Terrain.TerrainObject.LockUpdate();
                                document.Insert(heightPts, (environ.Terrain.TerrainObject.Foil.BaseObjectList.Contains(Foil)) ? Foil : environ.Terrain.TerrainObject.Foil,
                                    ResourceHelper.GetString("strInsertBank"));
                                environ.Terrain.TerrainObject.UnlockUpdate();
                            }                        
                            finally
                            {
                               // Views are re-enabled only if this call disabled them, even when
                               // the insert throws.
                               if (disable)
                                   document.EnableAllViewMans(true);
                            }
                        }
                    }
                }
            }

            // The base result is returned whatever the dialog outcome.
            return result;        
        }

        public override BasePropertiesCollList Properties
        {
            get
            {
                // Each read builds a new list holding the one shared properties object.
                BasePropertiesCollList props = new BasePropertiesCollList();
                props.Add(m_FormBankProps);
                return props;
            }
        }
    }
}
