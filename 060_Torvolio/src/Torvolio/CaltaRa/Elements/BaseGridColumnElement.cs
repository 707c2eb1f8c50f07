/*
 * Builds the 3D marker for one column of a parent grid's field array, adds optional swept profile
 * solids along the field borders, and adjusts the grid when the column's width or IgnoreOpenings
 * setting changes. Applying data takes two steps. OnApplyingData runs before the new properties
 * replace Props and stores the width difference and whether a resize is needed. OnAppliedData then
 * uses those fields either to re-dimension the cross grid through the grid properties or to
 * rebuild the grid's visualization. The shared column marker material is added to the
 * visualization materials on construction, and it is put back into slot 0 after deserialization.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CaltaRa.Elements.Surfaces;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Editing;
using Torvolio.CyCore.Grids;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu;
using BasePropertiesCollList = Torvolio.CyCore.Collections.BasePropertiesCollList;

using UInt32 = System.UInt32;

namespace Torvolio.CaltaRa.Elements {
    [Serializable]
    public class BaseGridColumnElement : BaseGridArrayElement, ISurfaceAreaDisplayElement {



        /// <summary>
        /// New width minus the current width. It is reset to 0 at the start of each apply and later
        /// passed to ReDimCrossGrid.
        /// </summary>
        double widthDiff;
        /// <summary>
        /// Set when an incoming width differs by more than 1e-5 or IgnoreOpenings changes. It is
        /// cleared once OnAppliedData has resized the grid.
        /// </summary>
        bool needsResize;

        public BaseGridColumnElement(Torvolio.CyCore.Document doc, BasePropertiesCollList props, 
            GridOrientation orientation, GridColumnBase column): 
            base(doc, props, orientation, column) {
                Props.Width = column.Width;

            visualizationMaterials.Add(AECManager.ColumnMarkerMaterial.VisuMaterial);
        }

        public BaseGridColumnElement(BaseGridArrayElement source) : base(source) {}

        protected BaseGridColumnElement(SerializationInfo info, StreamingContext context) : base(info, context) {}

        #region Clone
        /// <inheritdoc/>
        public override object CloneUndo() {
            // Unlike Clone, no new Guid is assigned, so the copy stands for the same object when
            // undo restores it.
            return new BaseGridColumnElement(this);
        }

        public override object Clone() {
            return new BaseGridColumnElement(this) { objectGuid = Guid.NewGuid() };
        }
        #endregion


        public override void ConstructSolidGeometry() {

            base.ConstructSolidGeometry();
            // With no grid fields there is nothing to measure, so only the base geometry is kept.
            if(fieldArray.GridFields.Count == 0) {
                return;
            }

            Solid solid = new Solid();
            Poly3 profilePoly = new Poly3();


            // The marker's base edge joins the second endpoints of the first two border lines.
            Line3 frame = new Line3(fieldArray.BorderLines[0].p2, fieldArray.BorderLines[1].p2);

            var top = new Vector3(fieldArray.GridFields[fieldArray.GridFields.Count -1].Center);
            profilePoly.Points.Add(frame.p2);
            profilePoly.Points.Add(frame.p1);

            // The triangle's tip drops below frame.p1 by an amount set by the first field's
            // height. A height of 0.3 gives a drop of 0.2, 0.45 gives 0.225 (half the height), and
            // 0.8 gives 0.5.
            var yMin = frame.p1.y;
            if (fieldArray.GridFields[0].Height < 0.4){
                yMin -= 0.2;

            }
            else if (fieldArray.GridFields[0].Height < 0.5){
                yMin -= fieldArray.GridFields[0].Height / 2;
            }
            else {
                yMin -= 0.5;
            }
            // The tip takes x and z from the center of the last grid field, which closes a
            // triangle with the two frame points.
            profilePoly.Points.Add(new Vector3(top.x, yMin, top.z));

            profilePoly.Closed = true;

            // The offset stays 0 when there is no parent grid or the grid has no
            // BaseGridProperties.
            var offset = 0d;
            var grid = Parent as BaseGridElement;
            var baseGridProperties = grid?.Properties.GetTypedObject(typeof(BaseGridProperties), true) as BaseGridProperties;
            
            if (baseGridProperties != null) {
                offset = baseGridProperties.Offset;
            }

            // The profile is first moved along z by the extrude depth plus the grid offset and
            // then swept back along z by the same depth.
            profilePoly.Translate(0, 0, DefaultOpeningExtrudeFaces + offset);

            Vector3 cross = new Vector3(0, 0, DefaultOpeningExtrudeFaces);
            solid.Sweep(profilePoly, cross, 0, 0, 1);

            // Solids are placed with the parent grid's transformation, or with the field array
            // parent's transformation when there is no grid.
            solid.Transform((grid != null ? grid.Transformation.Matrix : fieldArray.Parent.Transformation.Matrix));
            solids.Add(solid);

            var properties = this.Props;
            // Profiles are built only when a profile file is named, CreateProfiles is on and
            // ProfileV is loaded.
            if (!string.IsNullOrEmpty(properties?.ProfileFileV) && properties.CreateProfiles && ProfileV != null) {
                foreach (var line in fieldArray.FieldBorders) {
                    // A border lying on the x of the first border line (within 1e-5) gets a
                    // profile only from the grid's first column, or when there is no grid.
                    if (Math.Abs(line.p1.x - fieldArray.BorderLines[0].p1.x) < 0.00001 && 
                        grid != null &&
                        grid.Columns[0] != this) {
                        continue;
                    }
                    var poly = ProfileV.GetPoly3(true, unchecked((Util.WindingRule)(-1)));
                    // The profile is scaled, turned 90 degrees about x around its center, moved to
                    // the border start, raised by its FlatWidth, and then shifted by ProfileOffset
                    // plus the grid offset on z.
                    poly.Scale(properties.ProfileScale.x, properties.ProfileScale.y, properties.ProfileScale.z);
                    poly.Rotate(poly.GetCenter(), Vector3.unitX, Math.PI / 2);
                    poly.Translate(line.p1);
                    poly.Translate(0, 0, poly.FlatWidth);
                    poly.Translate(properties.ProfileOffset.x, properties.ProfileOffset.y, properties.ProfileOffset.z + offset);

                    solid = new Solid();
                        
                    // Each profile is swept along y by the border's length.
                    solid.Sweep(poly, new Vector3(0, line.Length, 0), 1, 1, 1);
                    solid.Transform(grid == null ? fieldArray.Parent.Transformation.Matrix : grid.Transformation.Matrix);
                    solids.Add(solid);
                }
            }
        }



        protected override void OnAppliedData(AppliedDataEventArgs eventArgs) {
            base.OnAppliedData(eventArgs);

            var props = Props;
            var grid = Parent as BaseGridElement;

            if (grid != null) {
               var gridProps = grid.Props as BaseGridProperties;
               // ResizeAll forces the resize path even when nothing changed. IgnoreOpenings is
               // pushed to every field before the cross grid is re-dimensioned by widthDiff.
               if (needsResize || Props.ResizeOptions == GridResizeOptions.ResizeAll) {
                   needsResize = false;
                   foreach (GridField baseGridField in fieldArray.GridFields) {
                       baseGridField.IgnoreOpenings = props.IgnoreOpenings;
                   }
                   gridProps.ReDimCrossGrid(-1, fieldArray.Index, props.ResizeOptions, widthDiff);
               }

               else {
                   // Without a resize, the grid's views are removed, its visualization is rebuilt
                   // and the views are inserted again.
                   Document.ViewManRemove(grid, true);
                   grid.CreateVisualizationObject();
                   if (IsSelected) {
                       IsSelected = true;
                   }
                   Document.ViewManInsert(grid, true);
               }
               
            }
            // ResizeAfter is restored after every apply, so ResizeAll applies to a single apply
            // only.
            Props.ResizeOptions = GridResizeOptions.ResizeAfter;
        }

        protected override void OnApplyingData(ApplyingDataCancelEventArgs eventArgs) {

            widthDiff = 0;
            BaseGridColumnElementProperties newProps = null;

            // If several column property objects are passed, the last one decides. If there are
            // none, widthDiff stays 0 and needsResize keeps its previous value.
            foreach (var obj in eventArgs.DataObjects) {
                if (obj is BaseGridColumnElementProperties) {
                    newProps = (BaseGridColumnElementProperties)obj;
                    widthDiff = newProps.Width - Props.Width;
                    needsResize = Math.Abs(widthDiff) > 0.00001 || 
                        newProps.IgnoreOpenings != Props.IgnoreOpenings;
                }
            }

            // The base call comes last so that Props still holds the old values while the
            // differences are taken.
            base.OnApplyingData(eventArgs);
        }

        [AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Object1)]
        public override BaseGridArrayElementProperties Props => base.Props;

        public GridColumnBase Column => fieldArray as GridColumnBase;

        /// <summary>
        /// The contour is a rectangle from (0,0) to (Width, height). The height is the grid's
        /// ElementHeight when the parent grid has BaseGridProperties, and the element's own Height
        /// otherwise. For example, a width of 1.2 and an ElementHeight of 3 give a 1.2 by 3 box.
        /// </summary>
        public Poly3ExList Contour {
            get {
                var height = Props.Height;
                var grid = Parent as BaseGridElement;
                if (grid != null) {
                    var gridProps = grid.Props as BaseGridProperties;
                    if (gridProps != null) {
                        height = gridProps.ElementHeight;
                    }
                }
                var p = new Poly3(new BBox2(new Vector2(0, 0), new Vector2(Props.Width, height)).CreatePolygon());
                var polys = new Poly3ExList();
                polys.Add(new Poly3Ex(p));
                return polys;
            }
        }

        #region Deserialization Finished

        public override void OnDeserializationFinished() {
            // The stored marker material in slot 0 is replaced with the current shared one. An
            // empty list gets the marker material added.
            if (visualizationMaterials.Count > 0) {
                visualizationMaterials.RemoveAt(0);
            }
            visualizationMaterials.Insert(0, AECManager.ColumnMarkerMaterial.VisuMaterial);
            base.OnDeserializationFinished();
        }
        #endregion
    }
}
