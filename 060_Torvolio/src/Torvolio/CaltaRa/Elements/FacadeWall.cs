/*
 * A wall that serves as the insertion wall of a facade grid, linked to that grid by gridGuid.
 * While the grid can be found in the document, the wall hides its 3D node and skips the base 2D
 * drawing. In top view it still draws its center line and dash-dot-dash side lines. Front-view
 * members delegate to the first child that implements IFrontViewRepresentable, with empty results
 * or the wall itself as fallbacks. Applying dialog data passes the wall's grid sizes on to the
 * linked grid, and gridGuid is serialized from object version 4 on.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Wall.FacadeGrid;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Grids;
using Torvolio.CyCore.Editing;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements
{
    [Serializable]
    public class FacadeWall : BaseWall, IFrontViewRepresentable
    {
        /// <summary>
        /// The link is resolved with FindBaseObjectByGuid on each use. When no object is found, the
        /// wall draws and shows like its base wall.
        /// </summary>
        Guid gridGuid;

        BViewFront2D viewFoil;
        public FacadeWall(Torvolio.CyCore.Document doc, IAECModelNode parentNode, Vector3 p1, Vector3 p2, double ll, double ul,
            IList propsList) : base( doc, parentNode, p1, p2, ll, ul, propsList) {}

        public FacadeWall(FacadeWall source) : base(source) {
            // the copy (also the one Undo puts back) stays linked to the wall's grid
            gridGuid = source.gridGuid;
        }

        protected FacadeWall(SerializationInfo info, StreamingContext context) : base(info, context) {
            // Data written with a version of 3 or lower has no gridGuid entry, so the field keeps
            // its default value.
            if (ObjectVersion > 3) {
                gridGuid = (Guid)info.GetValue("gridGuid", typeof(Guid));
            }
        }

        public override void Insert2DRep(ViewMan2D viewMan) {


            // The base 2D representation is drawn only when the linked grid is not found.
            if (Document.FindBaseObjectByGuid(gridGuid) == null) {
                base.Insert2DRep(viewMan);
            }

            // A center line of zero length draws nothing further.
            if(centerLine.p1.GetDistanceTo(centerLine.p2).NearZero()) {
                return;
            }

            if (viewMan is ViewManTopView) {
                viewMan.InsertLineSegment(this, centerLine.p1, centerLine.p2, LineProperties.Empty, V2DObjectBehaviorFlags.Movable);

                LineProperties lineProperties = new LineProperties {
                                                                            PenStyle =
                                                                                PenStyle.DashDotDash
                                                                        };

                // Side lines are drawn for the segments of wall sides 0 and 2, skipping segments
                // whose endpoints nearly coincide.
                foreach (WallSegment wallSegment in wallSides[0].Segments) {
                    if (!wallSegment.p1.NearEqual(wallSegment.p2)) {
                        viewMan.InsertLineSegment(this, wallSegment.p1, wallSegment.p2, lineProperties,
                            V2DObjectBehaviorFlags.Selectable);
                    }
                }

                foreach (WallSegment wallSegment in wallSides[2].Segments) {
                    if (!wallSegment.p1.NearEqual(wallSegment.p2)) {
                        viewMan.InsertLineSegment(this, wallSegment.p1, wallSegment.p2, lineProperties,
                            V2DObjectBehaviorFlags.Selectable);
                    }
                }
            }
        }

        public override ISceneNode GetVisualizationObject() {
            var node = base.GetVisualizationObject();
            // The TransparentVisualization setter always stores true, whatever value is passed.
            TransparentVisualization = true;
            // The wall's 3D node is visible only while the linked grid cannot be found.
            node.Visible = Document.FindBaseObjectByGuid(gridGuid) == null;
            
            return node;
        }

        public override object Clone() {
            var facade = new FacadeWall(this);
            facade.objectGuid = Guid.NewGuid();
            // The copy gets a new Guid but keeps the grid link, and its materials are renewed and
            // copied into the copy's own visualization materials.
            facade.gridGuid = this.gridGuid;
            facade.Props.Materials.CloneOrInstantiateVisuMaterials();
            facade.Props.Materials.UpdateVisuMaterials(facade.visualizationMaterials);
            return facade;
        }

        public override object CloneUndo() {
            // No new Guid and no material step here, so the copy can restore the same object on
            // undo.
            return new FacadeWall(this);
        }

        public override string GetTypeName(TypeNameCase nameCase) {
            switch (nameCase) {
                case TypeNameCase.Singular: return CaltaRa.ResourceHelper.GetString("strFacadeWallSingular");
                case TypeNameCase.Plural: return CaltaRa.ResourceHelper.GetString("strFacadeWallPlural");
                case TypeNameCase.Genitive: return CaltaRa.ResourceHelper.GetString("strFacadeWallGenitive");
                default: return base.GetTypeName(nameCase);
            }
        }

        public override IList PreparePageDialog(CyDialogPageArgs args) {

            // A missing argument returns null and no pages are built.
            if (args == null) {
                return null;
            }

            args.PageDialog.Text = CaltaRa.ResourceHelper.GetString("strFacadeWallSingular");

            IList stripDialog = this.AddDialogPages(args);

            // Data is applied when a page is deactivated and defaults when the dialog is accepted
            // or a page is activated. No preview runs.
            args.PageDialog.DataEventHandling = PageEventHandlingType.OnDeactivation;
            args.PageDialog.DefaultsEventHandling = PageEventHandlingType.FinalizeForAccept | PageEventHandlingType.OnActivation;
            args.PageDialog.PreviewEventHandling = PageEventHandlingType.None;

            return stripDialog;
        }

        /// <summary>
        /// The facade grid built along the wall takes the grid sizes of the wall's dialog and is built anew
        /// with them, as in its own dialog; it keeps its contours, and the open undo entry keeps the grid.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs) {
            base.OnAppliedData(eventArgs);
            FacadeWallGridElement grid = Document.FindBaseObjectByGuid(gridGuid) as FacadeWallGridElement;
            if (grid == null)
                return;
            // The grid sizes are taken from the wall's FacadeWallGridProperties, but the contours
            // are replaced with the grid's own.
            FacadeWallGridProperties sizes = new FacadeWallGridProperties(FacadeProps);
            sizes.Contours.Clear();
            sizes.Contours.AddRange(grid.FacadeProps.Contours);
            Document.DocUndoManager.AddElement(grid);
            grid.ApplyDataToObject(new BasePropertiesCollList { sizes }, eventArgs.EventArgs);
        }

        public Guid GridGuid {
            get { return gridGuid; }
            set { gridGuid = value; }
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context) {
            // Version 4 is set before base.GetObjectData runs, and the deserializing constructor
            // reads gridGuid only for versions above 3.
            ObjectVersion = 4;

            base.GetObjectData(info, context);
            info.AddValue("gridGuid", gridGuid);
        }



        /// <summary>
        /// This wall always reports itself as an insertion wall.
        /// </summary>
        public override bool IsInsertionWall {
            get { return true; }
        }

        public FacadeWallGridProperties FacadeProps {
            get { return objectProps.GetTypedObject(typeof(FacadeWallGridProperties), true) as FacadeWallGridProperties; }
        }

        /// <summary>
        /// The children are searched again on each access, and the result is null when no child
        /// implements IFrontViewRepresentable.
        /// </summary>
        public IFrontViewRepresentable FassadeElement {
            get { return Children.Cast<IAECElement>().Where(b => b is IFrontViewRepresentable).Cast<IFrontViewRepresentable>().FirstOrDefault(); }
        }

        #region IFrontViewRepresentable


        public override bool TransparentVisualization {
            get { return base.TransparentVisualization; }
            set {
                base.TransparentVisualization = true;
            }
        }

        public List<FrontViewDisplayItem> GetDisplayList(ViewManFrontView viewMan) {
            // Without a front-view child the display list is empty.
            if(FassadeElement == null) return new List<FrontViewDisplayItem>();
            return FassadeElement.GetDisplayList(viewMan);
        }

        /// <summary>
        /// Without a front-view child an empty bounding box is returned.
        /// </summary>
        public BBox3 DisplaySize {
            get { 
                if(FassadeElement == null)
                return new BBox3();
                
                return FassadeElement.DisplaySize; }
        }

        public List<MeasureDisplayItem> MeasureDisplayList {
            get {
                if (FassadeElement == null) return new List<MeasureDisplayItem>();
                return FassadeElement.MeasureDisplayList;
            }
        }

        public BaseObject InsertionObject {
            get {
                // The wall itself is returned when there is no front-view child or the child's
                // insertion object is null. Setting the value has no effect without a child.
                if (FassadeElement == null) return this;
                return FassadeElement.InsertionObject ?? this;
            }
            set {
                if (FassadeElement != null)
                    FassadeElement.InsertionObject = value;
            }
        }

        /// <summary>
        /// The plane is named after the object name, or the singular facade wall type name when no
        /// object name is set.
        /// </summary>
        public string PlaneName {
            get {
                if (String.IsNullOrEmpty(Props.ObjectName))
                    return CaltaRa.ResourceHelper.GetString("strFacadeWallSingular");
                else
                    return Props.ObjectName;
            }
        }

        public BViewFront2D ViewFoil {
            get { return viewFoil; }
            set { viewFoil = value; }
        }

        #endregion
    }
}
