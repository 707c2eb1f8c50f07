/*
 * Places chimneys with a one-point tool. A preview chimney is built from the base properties
 * registered for BaseChimney, and a default set is created when none exist. Its visualization
 * object and solid outlines are shown as a 3D cursor. Each transferred point, shifted by the
 * current toggle offset, creates a new chimney with the same properties, assigns it to the roof
 * and inserts it with the tool's undo text. Accepting the properties dialog reapplies the data to
 * the preview, then rebuilds its toggle offsets and the cursor. Deactivation disposes the preview.
 */
using System;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Views;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CySolid;
using Torvolio.CyCore.Cursors;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Chimney;
using Torvolio.CaltaRa.Model;

namespace Torvolio.PlugIns.ConstructionalParts.Chimney
{
    public class ChimneyTool : ToolOnePoint
    {
        /// <summary>
        /// The preview chimney is never inserted into the document, and it is null after
        /// OnDeactivate.
        /// </summary>
        protected BaseChimney cursoringObject;        

        public ChimneyTool(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode)
            : base(doc, foil, undoText, cursor, exclusiveMode)
        {
            adjustAtObjectFlags = SnapOnObjectFlags.UprightObject;
            
            BasePropertiesCollList baseProperties = CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseChimney));

            // Guarantees at least one properties entry, so that both the preview and the placed
            // chimneys have data.
            if (baseProperties.Count == 0)
                baseProperties.Add(new BaseChimneyProperties(true));

            cursoringObject = new BaseChimney(document, null, baseProperties);
            cursoringObject.AddToggleOffsets(toggleOffsets, Modifications.Twist | Modifications.Scale);

            UpdateCursor();
        }

        public override BasePropertiesCollList Properties
        {
            get
            {
                if (cursoringObject != null)
                    return cursoringObject.Properties;

                // After deactivation there is no preview, so no properties are offered.
                return null;
            }
        }

        protected override Result TransferPoint(Vector3 point)
        {
 	        base.TransferPoint(point);

            // View updates are suspended while inserting. They are re-enabled in finally only when
            // the disable call returned true.
            bool viewManState = document.DisableAllViewMans(ViewManEnableToggleFlags.Curturing);
            try
            {
                currentPoint = currentPoint + this.ToggleOffset;
                // The new chimney receives the preview's properties collection, so it matches the
                // shape shown in the cursor.
                BaseChimney baseChimney = new BaseChimney(document, currentPoint, cursoringObject.Properties, null);

                baseChimney.AssignWithRoof();
                document.Insert(baseChimney, foil, undoText);
            }
            catch (Exception e)
            {
                // A failed insert is only logged, and the method still returns Ok.
                Logging.Log(this, e);
            }
            finally
            {
                if (viewManState)
                    document.EnableAllViewMans(true);
            }

            return Result.Ok;
        }

        public override void OnDeactivate(Result result)
        {
            base.OnDeactivate(result);
            if (cursoringObject != null)
            {
                cursoringObject.Dispose();
                cursoringObject = null;
            }
        }

        public override void OnPropertiesChanged(int caseID, DialogEventArgs e)
        {
            if (e.DialogResult == DialogResult.OK)
            {               
                cursoringObject.ApplyDataToObject(Properties, null);
                // The offsets are cleared and refilled from the updated preview, for twist and
                // scale.
                ResetToggleOffsets();
                cursoringObject.AddToggleOffsets(toggleOffsets, Modifications.Twist | Modifications.Scale);
                
                UpdateCursor();                
            }
        }

        /// <summary>
        /// Only a CursorStandard is updated. Its old 3D lines are cleared, then the face polygons
        /// of every preview solid are added as lines.
        /// </summary>
        protected void UpdateCursor()
        {
            CursorStandard cStandard = cursor as CursorStandard;

            if (cStandard != null)
            {
                cStandard.TypeOfCursor = CursorStandard.CursorType.Cursor3D;
                cStandard.Lines3DClear();
                cStandard.Cursor3D = cursoringObject.GetVisualizationObject();

                foreach (Solid solid in cursoringObject.Solids)
                {
                    Poly3ExList polys = solid.FacesPolys();
                    cStandard.Lines3DAddPolys(polys);
                }
            }

            return;
        }
    }
}
