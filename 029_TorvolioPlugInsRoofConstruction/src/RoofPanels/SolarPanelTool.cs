/*
 * Places solar panels on roof creases. Initialize must run first: it fills the shared solar panel
 * properties from a model file and creates the cursoring panel and its cursor. As the pointer
 * moves, UpdateCursor shows the panel's opening outline at a valid position and a blocked cursor
 * otherwise. Each click clones the cursoring panel, attaches the clone to the crease's parent roof
 * element and inserts it into the document, and the tool keeps running for more panels. View
 * updates are suspended around each insertion and restored afterwards.
 */
using System;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.RoofConstruction.RoofPanels
{
    /// <summary>
    /// Class to handle the insert solar panel action
    /// </summary>
    public class SolarPanelTool : RoofElementTool, IFileBasedTool
    {
        public SolarPanelTool(Document doc, BFoil foil) : base(doc, foil, ResourceHelper.GetString("strSolarPanel"), null, ExclusiveMode.Nestable, 1)
        {
        }
        
        /// <summary>
        /// Initializes the tool.  This is called before the tool is invoked
        /// </summary>
        public void Initialize(string fileName)
        {
            // Get the BaseSolarPanelProperties object
            var properties = (Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolarPanel)));
            // Shared properties list for BaseSolarPanel. When it is empty, a new properties object
            // is added so the typed lookup below finds one.
            if (properties.Count == 0)
            {
                // No roof panel properties found! Create one
                properties.Add(new BaseSolarPanelProperties());
            }
            
            // Update with file, if not already done
            var props = properties.GetTypedObject(typeof(BaseSolarPanelProperties)) as BaseSolarPanelProperties;
            if (props == null)
            {
                return;
            }
            
            bool updateDimensions = true;
            // With no file name given, the stored file is reused. Dimensions are then refreshed
            // only if width and height are both still near 1, so any other stored size is kept.
            if (string.IsNullOrEmpty(fileName))
            {
                fileName = props.ObjectFile;
                updateDimensions = props.Width.NearEqual(1) && props.Height.NearEqual(1);
            }
            else
            {
                // A given file replaces the stored one and always allows the size update.
                props.ObjectFile = fileName;
            }

            if (!string.IsNullOrEmpty(fileName) && System.IO.File.Exists(fileName))
            {
                var sceneNode = SceneManager.LoadSceneNode(fileName);
                if (sceneNode != null)
                {
                    var extents = sceneNode.GetWorldExtends();
                    // Sizes are taken only when the model has nonzero x and z extents. Width comes
                    // from x, height from y and depth from z, each rounded to four decimals (for
                    // example, 1.65432 becomes 1.6543).
                    if (updateDimensions &&
                        extents != null && !extents.x.NearZero() && !extents.z.NearZero())
                    {
                        props.Width = Util.Round(extents.x, 4);
                        props.Height = Util.Round(extents.y, 4);
                        props.Depth = Util.Round(extents.z, 4);
                    }
                    
                    // Panel type, peak power and position type are copied only when the model
                    // carries a roof panel chunk; otherwise the stored values stay.
                    var panelData = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(sceneNode);
                    if (panelData != null)
                    {
                        props.PanelType = panelData.PanelType;
                        props.PeakPower = panelData.PeakPower;
                        props.PositionType = panelData.PositionType;
                    }
                    
                    props.UpdateObjectFileInfoFromSceneNode(sceneNode);
                    // The scene node is only read from and is disposed here. A missing file or a
                    // node that fails to load skips all of these updates.
                    SceneManager.DisposeSceneNode(sceneNode);
                }
            }
            
            // Create the cursoring object
            var cursoringObject = new BaseSolarPanel(document, null, null, Vector3.zeroVector, properties, true);
            // Crease validation is off for the template; each inserted clone turns it back on.
            cursoringObject.AutoValidateRoofCrease = false;
            this.cursoringObject = cursoringObject;
            // Registers toggle offsets for every modification except X and Y.
            cursoringObject.AddToggleOffsets(toggleOffsets, Modifications.AnyMod & ~(Modifications.eModX | Modifications.eModY));
            
            // Create the cursor
            var cursor = new SolarPanelCursor(this);
            cursor.Cursor3D = cursoringObject.GetVisualizationObject();
            this.cursor = cursor;
            
            // Builds the first outline. With no insertion crease yet, this yields the not-possible
            // cursor.
            this.UpdateCursor(null);
        }

        protected override void UpdateCursor(IViewMapGeo viewMap)
        {
            var cursor = this.cursor as SolarPanelCursor;
            if (cursor == null)
            {
                return;
            }

            // No crease gives the default arrow, and a crease with an invalid position gives the
            // No cursor. Both clear the outline lines and set the not-possible type.
            if (this.InsertionRoofCrease == null || !ValidPosition)
            {
                cursor.Lines3DClear();
                cursor.TypeOfCursor = CursorStandard.CursorType.eNotPossible;
                if (this.InsertionRoofCrease != null)
                {
                    FormCursor = Cursors.No;
                }
                else
                {
                    FormCursor = Cursors.Default;
                }
                return;
            }

            var cursoringObject = this.cursoringObject as BaseSolarPanel;
            if (cursoringObject == null)
            {
                return;
            }

            FormCursor = Cursors.Default;

            var polys = cursoringObject.GetOpeningPolys();
            if (polys != null)
            {
                // The outline is rotated about the origin, first about X and then about Z, by the
                // panel's reference normal angles.
                polys.Rotate(Vector3.zeroVector, Vector3.unitX, cursoringObject.RefNormalRotationXY);
                polys.Rotate(Vector3.zeroVector, Vector3.unitZ, cursoringObject.RefNormalRotationZ);
            }

            cursor.TypeOfCursor = CursorStandard.CursorType.eOk;
            cursor.Lines3DClear();
            if (polys != null)
            {
                cursor.Lines3DAddPolys(polys);
            }
        }

        protected override void UpdateCursor3D()
        {
            cursor.Cursor3D = cursoringObject.GetVisualizationObject();
        }

        /// <summary>
        /// A click does not finish the tool: each click inserts a clone and the tool keeps running (TransferPoint).
        /// </summary>
        public override Result MouseDownResult()
        {
            // Returning GoOn keeps the tool active after each click.
            return Result.GoOn;
        }

        /// <summary>
        /// Method to transfer point selection to overlying BaseObject
        /// </summary>
        /// <param name="point">Position point from user</param>
        protected override Result TransferPoint(Vector3 point)
        {
            // First, call the base implementation
            base.TransferPoint(point);

            // Check if we may be addressed right now
            if (this.InsertionRoofCrease == null || !ValidPosition)
            {
                // An unusable click returns Success rather than a cancel, so it does nothing and
                // the tool stays active.
                return Result.Success;
            }

            // Error reporting during this insertion may add layout objects
            var viewBlockRequiredChanged = document.DisableAllViewMans(ViewManEnableToggleFlags.eViewBlockRequired);
            // The disabling call reports whether it changed anything, and the finally block
            // re-enables views only in that case.
            try
            {
                var roofPanel = cursoringObject.Clone() as BaseSolarPanel;
                if (roofPanel == null)
                {
                    return Result.CancelTransfer;
                }

                // The clone is detached from any insertion parent and has crease validation turned
                // back on.
                roofPanel.SetInsertionParent(null);
                roofPanel.AutoValidateRoofCrease = true;
                
                // Remove the views of the parent roof element
                document.ViewManRemove(this.InsertionRoofCrease.ParentRoofElement);
                
                // Transform the clone
                roofPanel.Transformation.Reset();
                // The clone keeps only the Z rotation. It is moved to the currentPoint field plus
                // the toggle offset, not to the point argument.
                roofPanel.Transformation.RotateZ(roofPanel.RefNormalRotationZ);
                roofPanel.Transformation.Move(currentPoint + ToggleOffset);
                
                // Add the roof panel to the insertion crease and the document
                ((AECElement) this.InsertionRoofCrease.ParentRoofElement).AddChildElement(roofPanel, false);
                // The panel is added to the parent roof element first, then inserted into the
                // document on that element's foil under undoText. The parent's views are removed
                // before this and inserted again after.
                document.Insert(roofPanel, ((BaseObject) this.InsertionRoofCrease.ParentRoofElement).Foil, undoText);
                
                // Insert the views of the parent roof element again
                document.ViewManInsert(this.InsertionRoofCrease.ParentRoofElement);
            }
            catch(BaseUserException exception)
            {
                // User errors are shown in a message box titled with undoText, and other
                // exceptions are logged. Both paths still return Success, so the tool continues.
                MessageBox.Show(exception.LocalizedUserMessage, undoText, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch(Exception exception)
            {
                Logging.Log(this, exception);
            }
            finally
            {
                // Restores views on every path, including the early return when cloning fails.
                if (viewBlockRequiredChanged)
                {
                    document.EnableAllViewMans(true);
                }
            }

            return Result.Success;
        }
    }
}
