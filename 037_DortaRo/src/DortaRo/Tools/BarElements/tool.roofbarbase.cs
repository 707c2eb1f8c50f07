/*
 * Places bars on a roof surface picked with ToolSelectRoofSurfaces. When a pick result arrives,
 * the previous plane and element are cleared. Then the surface, its parent roof shape and a copy
 * of its polygon raised by the shape's level are stored, and SetReferencePlane is called.
 * InsertBar wraps the base insertion with view-manager updates disabled and parents the new bar to
 * the stored roof shape. CreateRafter is a separate, dialog-driven path that builds a BeamRafter
 * under the surface's crease.
 */
namespace DortaRo.Tools.BarElements
{
    using FenviVan.MelvaTix;
    using FenviVan.MelvaTix.Elements.Beams;
    using FenviVan.MelvaTix.Elements.Roof;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyNcStruct;
    using Torvolio.CyNcStruct.Lib3D;
    using global::DortaRo.Common.Tools;
    using global::DortaRo.Common.Tools.Roof;
    using global::DortaRo.Elements.BarElements;
    using global::DortaRo.Elements.BarTools;

    public class ToolRoofBarBase : BarToolBase
    {
        /// <summary>
        /// Set from the last picked surface. currSurfacePoly holds the surface outline lifted by
        /// the shape's level, and derived tools build their reference plane from it.
        /// </summary>
        protected BaseRoofShape currRoofShape;
        protected Poly3 currSurfacePoly;

        public ToolRoofBarBase(Document doc,
           BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, global::DortaRo.Elements.BarElements.BarBaseProperties barProps) :
           base(doc, foil, undoText, cursor, exclusiveMode, barProps)
        {
            this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.empty;
            this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.crosswire;
        }

        public override void OnDataReceived(Tool.Result result)
        {
            base.OnDataReceived(result);

            try
            {
                // The previous pick is cleared first, so a result with no usable surface leaves no
                // stale plane or element.
                this.Referenceplane = null;
                this.currentRoofSurface = null;
                this.currAecElement = null;

                if (resultingObject is ToolSelectRoofSurfaces)
                {
                    BaseRoofSurface currBaserroofSurface = ((Torvolio.CyRoof.Poly3W)((ToolSelectRoofSurfaces)resultingObject).CurrRoofSurface).Tag as BaseRoofSurface;
                    // crease, section and shape are read before the null check on the surface; a
                    // null surface or crease yields null for the later reads.
                    BaseRoofCrease crease = currBaserroofSurface != null ? currBaserroofSurface.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease : null;
                    BaseRoofSection section = crease != null ? crease.FindParent(typeof(BaseRoofSection)) as BaseRoofSection : null;
                    BaseRoofShape shape = currBaserroofSurface != null ? currBaserroofSurface.FindParent(typeof(BaseRoofShape)) as BaseRoofShape : null;
                    if (currBaserroofSurface != null)
                    {
                        this.currAecElement = currBaserroofSurface;
                        this.currRoofShape = currBaserroofSurface.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                        this.currSurfacePoly = new Poly3((Poly3)currBaserroofSurface.RoofSurface);
                        // Lifts the copy by the shape's level height. Example: a level of 3.0
                        // turns a vertex at Z 1.5 into Z 4.5.
                        this.currSurfacePoly.Translate(0, 0, shape.GetLevelZ());

                        this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.empty;
                        this.UniversalCursor3D.CursorFlags = Cursor3dUniversalFlags.crosswire;

                        // Null is passed as the point. RoofRafterTool's override ignores the point
                        // and builds the plane from currSurfacePoly.
                        this.SetReferencePlane(null);
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Builds a rafter along P1-P2 from the bar profile in mBarProps, adds clones of any extra
        /// properties and shows its dialog. Only on OK is P2 replaced by the target point and the
        /// bar matrix recomputed. The rafter is then cloned, its Bough gets the dialog's attributes
        /// and the new matrix, and it is inserted. Returns null when the current element has no
        /// crease or the dialog is not confirmed.
        /// </summary>
        AECElement CreateRafter(bool lenXEditable, Torvolio.CyCore.Collections.BasePropertiesCollList propsExList)
        {
            Line3 rafterLine = new Line3(this.P1, this.P2);
            Matrix34 barMatrix = this.GetBarMatrix(rafterLine);

            BaseRoofCrease crease = this.currAecElement.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
            if (crease == null)
                return null;

            BaseNcBeamProperties beamProp = new BaseNcBeamProperties(new BaseNcBeamProperties(typeof(BeamRafter), eNcBeamTypes.raft, true), this.mBarProps.Bough);
            beamProp.lenXEditable = lenXEditable;
            beamProp.AxisPosture = eAxisPosture.WE;

            BeamRafter insertedRafter = new BeamRafter(crease.Document, barMatrix, rafterLine.Length, beamProp);
            if (insertedRafter != null)
            {
                if (propsExList != null && propsExList.Count > 0)
                    for (int i = 0; i < propsExList.Count; i++)
                        insertedRafter.Properties.Add(propsExList[i].Clone() as Torvolio.CyCore.BaseProperties);

                if (insertedRafter.ShowDialog(Torvolio.CyCore.Application.MDIParent as System.Windows.Forms.IWin32Window) == System.Windows.Forms.DialogResult.OK)
                {
                    this.P2 = this.TargetPoint;

                    rafterLine = new Line3(this.P1, this.P2);
                    barMatrix = this.GetBarMatrix(rafterLine);

                    NcAttributeCollection attributes = beamProp.Bough.Attributes.Clone();

                    insertedRafter = insertedRafter.Clone() as BeamRafter;

                    insertedRafter.Bough.Attributes.CopyValuesFrom(attributes);
                    insertedRafter.Bough.TransformCoordinates(true, barMatrix);
                    insertedRafter.ConstructSolidGeometry();
                    this.OnBeforeInsertToDocument(insertedRafter);
                    this.Document.Insert(insertedRafter, this.foil, this.UndoTextRef);
                    this.OnAfterInsertToDocument(insertedRafter);

                    this.ResetElementEdgeBuffer();

                    return insertedRafter;
                }
            }

            return null;
        }

        protected override AECElement InsertBar(bool lenXEditable, Torvolio.CyCore.Collections.BasePropertiesCollList propsExList)
        {
            bool isEnabled = false;

            try
            {
                // The finally block re-enables the view managers only when this call returned
                // true, and does so even after an exception.
                isEnabled = this.Document.DisableAllViewMans(Torvolio.CyCore.ViewManEnableToggleFlags.AccumulateUpdates);

                BarBaseElement insertedRafter = base.InsertBar(lenXEditable, propsExList) as BarBaseElement;

                if (insertedRafter != null && this.currRoofShape != null)
                {
                    // Parents the rafter to the roof shape so it belongs to that roof; without a
                    // picked roof (bar from two points) the bar stays at the top level.
                    this.currRoofShape.AddChildElement(insertedRafter, false);
                }

                return null;
            }
            catch (System.Exception ex)
            {
                // Logged, not rethrown: the calling TransferPoint must still reset its points.
                Torvolio.PrilaZo.Logging.Log(this, "InsertBar", ex);
                return null;
            }
            finally
            {
                if (isEnabled)
                    this.Document.EnableAllViewMans(true);
            }
        }
    }
}
