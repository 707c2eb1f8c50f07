/*
 * Represents one column of a grid as a 3D element. It builds a triangular marker solid and,
 * optionally, one profile solid per field border. It also turns user property edits into either a
 * cross-grid resize or a rebuild of the parent grid's display. OnApplyingData runs before
 * OnAppliedData: it compares the incoming width and IgnoreOpenings with the current values and
 * stores the result in the two resize fields. OnAppliedData then reads those fields and clears the
 * flag. Deserialization puts the current column marker material back at the front of the material
 * list.
 */
using System;
using System.Runtime.Serialization;
using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyAEC.Elements.Surfaces;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Grids;
using Brivelin.CyCore.Snap;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.Properties;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo3D;
using Brivelin.BridaRen.Elements.Descents.Common;
using Brivelin.CySolid;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.Undo;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using Geom2d = Brivelin.CyMath.Geo2D;

// Namespace sollte identisch sein mit dem des Plugins
namespace Brivelin.CyAEC.Elements
{
	[Serializable]
	public class BaseGridColumnElement:BaseGridArrayElement, ISurfaceAreaDisplayElement
	{
		/// <summary>
		/// Incoming width minus current width, computed in OnApplyingData and passed to
		/// ReDimCrossGrid in OnAppliedData; reset to 0.0 at the start of every apply.
		/// </summary>
		private double resizeColFieldX;
		/// <summary>
		/// Set when the width changes by more than 0.00001 or IgnoreOpenings changes; cleared once
		/// OnAppliedData has acted on it.
		/// </summary>
		private bool resizeColField;

		#region constructor
		/// <summary>
		/// Construct a grid column element
		/// </summary>
		/// <param name="doc"></param>
		/// <param name="props"></param>
		/// <param name="orientation"></param>
		/// <param name="column"></param>
        public BaseGridColumnElement(Document doc, BasePropertiesCollList props, GridOrientation orientation, GridColumnBase column)
            : base(doc, props, orientation, column)
        {
            // Copies the column's width into the properties, so later width edits are measured
            // against the real column width.
            Props.Width = column.Width;
            visualizationMaterials.Add(AECManager.ColumnMarkerMaterial.VisuMaterial);
        }

		/// <summary>
		/// Copy constructor for element
		/// </summary>
		/// <param name="source"></param>
        public BaseGridColumnElement(BaseGridArrayElement source)
            : base(source)
        {
        }
		#endregion

		#region serialization

	    protected BaseGridColumnElement(SerializationInfo v, StreamingContext c):base(v, c)
		{
		}

		/// <summary>
		/// The undo copy keeps the same objectGuid, so undo and redo refer to the same element.
		/// </summary>
		public override object CloneUndo()
		{
			return new BaseGridColumnElement(this);
		}

		public override object Clone()
		{
            BaseGridColumnElement element = new BaseGridColumnElement(this);
			// A normal clone gets a fresh identity, unlike the undo copy.
			element.objectGuid = Guid.NewGuid();
			return element;
		}

        #endregion

        /// <summary>
        /// Keeps the base solids, then adds the marker solid; with no grid fields the method stops
        /// after the base geometry.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            base.ConstructSolidGeometry();
            if (this.fieldArray.GridFields.Count == 0)
                return;
            Solid solid = new Solid();
            Poly3 polyProfile = new Poly3();
            //Container
            Line3 refFace = new Line3(this.fieldArray.BorderLines[0].p2, this.fieldArray.BorderLines[1].p2);
            Vector3 CenterPoint = new Vector3(this.fieldArray.GridFields[fieldArray.GridFields.Count - 1].Center);
            polyProfile.Points.Add(refFace.p2);
            polyProfile.Points.Add(refFace.p1);
            double baseY = refFace.p1.y;
            // The drop below the reference line depends on the first field's height. At 0.3 it
            // drops 0.2, at 0.45 it drops 0.225 (half the height), and at 0.8 it drops 0.5.
            if (this.fieldArray.GridFields[0].Height < 0.4)
                baseY -= 0.2;
            else if (this.fieldArray.GridFields[0].Height < 0.5)
                baseY -= this.fieldArray.GridFields[0].Height / 2;
            else
                baseY -= 0.5;
            // The apex takes x and z from the center of the last field and y from baseY.
            polyProfile.Points.Add(new Vector3(CenterPoint.x, baseY, CenterPoint.z));
            polyProfile.Closed = true;
            //Extrude
            double dOffset = 0;
            BaseGridElement parent = this.Parent as BaseGridElement;
            // The grid's offset is added to the depth; it stays 0 when there is no parent grid or
            // no BaseGridProperties.
            BaseGridProperties globalProperties = parent?.Properties.GetTypedObject(typeof(BaseGridProperties), true) as BaseGridProperties;
            if (globalProperties != null)
            {
                dOffset = globalProperties.Offset;
            }
            // The profile is shifted by dExtrudeFaces plus the offset and then swept back by
            // dExtrudeFaces along +z.
            polyProfile.Translate(0, 0, Exsurgo.dExtrudeFaces + dOffset);
            Vector3 vecPath = new Vector3(0, 0, Exsurgo.dExtrudeFaces);
            solid.Sweep(polyProfile, vecPath, 0, 0, 1);

            // Moves the solid into world coordinates with the parent grid's matrix; without a
            // parent it uses the field array's parent.
            solid.Transform(parent != null ? parent.Transformation.Matrix : fieldArray.Parent.Transformation.Matrix);
            this.solids.Add(solid);
            // Profile
            BaseGridArrayElementProperties props = this.Props;
            // Profiles are built only when a profile file is named, CreateProfiles is on and
            // ProfileV exists.
            if (!string.IsNullOrEmpty(props?.ProfileFileV) && props.CreateProfiles && this.ProfileV != (Geom2d.Profile2)null)
            {
                foreach (Line3 line in this.fieldArray.FieldBorders)
                {
                    // Generell kein Profil am Beginn der ersten Grid Zelle
                    if (Math.Abs(line.p1.x - this.fieldArray.BorderLines[0].p1.x) < 0.00001 && parent != null && parent.Columns[0] == this)
                        continue;
                    // Each profile is scaled, then turned a quarter turn about the X axis around
                    // its own center.
                    Poly3 prof = this.ProfileV.GetPoly3();
                    prof.Scale(props.ProfileScale.x, props.ProfileScale.y, props.ProfileScale.z);
                    prof.Rotate(prof.GetCenter(), Vector3.unitX, Math.PI / 2);

                    // Placed at the start of the border, raised by its FlatWidth, then moved by
                    // the user offset plus the grid offset in z.
                    prof.Translate(line.p1);
                    prof.Translate(0, 0, prof.FlatWidth);
                    prof.Translate(props.ProfileOffset.x, props.ProfileOffset.y, props.ProfileOffset.z + dOffset);
                    solid = new Solid();
                    // Swept along +y by the border length, so each solid runs the full length of
                    // its field border.
                    solid.Sweep(prof, new Vector3(0, line.Length, 0), 1, 1, 1);
                    solid.Transform(parent != null ? parent.Transformation.Matrix : fieldArray.Parent.Transformation.Matrix);
                    this.solids.Add(solid);
                }
            }
        }

        /// <summary>
        /// Act in case data were applied by the user
        /// </summary>
        /// <param name="eventArgs"></param>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);
            BaseGridArrayElementProperties props = this.Props;
            BaseGridElement parent = this.Parent as BaseGridElement;
            if (parent != null)
            {
                BaseGridProperties parentProps = parent.Props as BaseGridProperties;
                // Takes the resize path when OnApplyingData flagged a change or the user chose
                // ResizeAll.
                if (resizeColField || this.Props.ResizeOptions == GridResizeOptions.ResizeAll)
                {
                    resizeColField = false;
                    foreach (BaseGridField field in this.fieldArray.GridFields)
                        ((GridField)field).IgnoreOpenings = props.IgnoreOpenings;
                    // Passes this column's index and the stored width difference, so the grid
                    // resizes its neighbouring fields.
                    parentProps.ReDimCrossGrid(-1, this.fieldArray.Index, props.ResizeOptions, resizeColFieldX);
                }
                else
                {
                    // Without a resize, the parent's display is rebuilt: removed from the views,
                    // recreated and inserted again.
                    this.Document.ViewManRemove(parent, true);
                    parent.CreateVisualizationObject();
                    if (this.IsSelected)
                        this.IsSelected = true;
                    this.Document.ViewManInsert(parent, true);
                }
            }
            // After every apply the option returns to ResizeAfter, even when the element has no
            // parent.
            this.Props.ResizeOptions = GridResizeOptions.ResizeAfter;
        }

		/// <summary>
		/// Act in case items were applied by the user
		/// </summary>
		/// <param name="eventArgs"></param>
		protected override void OnApplyingData(ApplyingDataCancelEventArgs eventArgs)
		{
		    // resizeColField is not reset here, so an apply that carries no column properties
		    // keeps its earlier value.
		    resizeColFieldX = 0.0;
		    BaseGridColumnElementProperties props = null;
			foreach(object obj in eventArgs.DataObjects)
			{
				if(obj is BaseGridColumnElementProperties)
				{
					props = (BaseGridColumnElementProperties) obj;
                    // Example: incoming width 1.25 against current 1.0 gives 0.25, which sets the
                    // flag. When several such objects come in, the last one wins.
                    resizeColFieldX = props.Width -  Props.Width;
                    resizeColField = Math.Abs(resizeColFieldX) > 0.00001 || props.IgnoreOpenings != Props.IgnoreOpenings;
				}
			}
			// The difference is computed before the base class handles the incoming data.
			base.OnApplyingData(eventArgs);
		}

		/// <summary>
		/// Abschnittsweise angegebene Feldpositionen
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.VisibleInOwningDocument)]
        public override BaseGridArrayElementProperties Props => base.Props;

        /// <summary>
        /// Das Stützenelement
        /// </summary>
        public GridColumnBase Column => fieldArray as GridColumnBase;

        /// <summary>
        /// Kontur der Stütze
        /// </summary>
        public Poly3ExList Contour
        {
            get
            {
                // Props.Height is the default; a parent grid's ElementHeight replaces it when
                // present.
                double height = Props.Height;
                BaseGridElement parent = Parent as BaseGridElement;
                if (parent != null)
                {
                    BaseGridProperties properties = parent.Props as BaseGridProperties;
                    if (properties != null)
                    {
                        height = properties.ElementHeight;
                    }
                }
                // Rectangle from the origin to (width, height); for example width 0.3 and
                // ElementHeight 2.5 gives 0.3 × 2.5.
                Poly3 poly3 = new Poly3(new Geom2d.BBox2(new Vector2(0, 0), new Vector2(Props.Width, height)).CreatePolygon());
                Poly3ExList poly3List = new Poly3ExList();
                poly3List.Add(new Poly3Ex(poly3));
                return poly3List;
            }
        }

        /// <summary>
        /// Called after deserialization
        /// </summary>
        public override void OnDeserializationFinished()
        {
            // The first material is replaced with the current column marker material. With no
            // materials, the marker material is added.
            if (visualizationMaterials.Count > 0)
                visualizationMaterials.RemoveAt(0);
            // Keeps the marker material at index 0 before the base class finishes deserialization.
            visualizationMaterials.Insert(0, AECManager.ColumnMarkerMaterial.VisuMaterial);
            base.OnDeserializationFinished();
        }
    }
}
