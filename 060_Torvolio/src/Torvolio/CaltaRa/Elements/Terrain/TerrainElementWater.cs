/*
 * Models a water area of the terrain, such as a lake or a river, whose settings sit in a
 * TerrainElementWaterProperties kept in the object's property chain. ConstructSolidGeometry
 * derives the outline from the properties polygon: Lake and Horizontal use the polygon itself,
 * wound counter-clockwise, and every other style widens the path by the property width. The
 * outline is drawn in the top view and rebuilt whenever data is applied, reshaped or
 * reconstructed. Move, Rotate and the copy constructor compare the outline and the properties
 * polygon by reference, because for a counter-clockwise lake they are one object. Area, volume and
 * excavation values are stored here but computed elsewhere.
 */
#region
using System;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;

using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Materials;


using Torvolio.CySolid;

#endregion

namespace Torvolio.CaltaRa.Elements.Terrain {
	[Serializable]
	public class TerrainElementWater : BaseTerrainElement, ITerrainAreaAndVolumeProvider {

		#region Styles

		/// <summary>
		/// Only Lake and Horizontal are treated as closed outlines in ConstructSolidGeometry;
		/// River, Path and WATER are widened as paths.
		/// </summary>
		public enum Style : int {
			Lake		= 0,
			River		= 1,
			// named by the terrain plug-in's river tool, water tool and properties dialog (050), each its own
			Path		= 2,
			Horizontal	= 3,
			WATER		= 4
		}

		#endregion

		/// <summary>
		/// Either the same object as Props.Poly, a reversed clone of it, or a polygon extruded from
		/// it, depending on style and winding.
		/// </summary>
		private Poly3 elementPolygon;

		/// <summary>
		/// The default properties are cloned so each element owns its settings; SetName needs the
		/// document passed here.
		/// </summary>
		public				TerrainElementWater(Torvolio.CyCore.Document doc, TerrainElementWaterProperties defaultProperties) : base(doc) {
			TerrainElementWaterProperties   waterProps = (TerrainElementWaterProperties) defaultProperties.Clone();

			// build data object chain
			this.objectProps.Add(waterProps);

			waterProps.Materials.CloneOrInstantiateVisuMaterials();
			waterProps.Material.UpdateVisuMaterials(this.visualizationMaterials);
			
			this.SetName();

			ConstructSolidGeometry();
		}

		/// <summary>
		/// Uses the given properties without cloning and has no document, so SetName, which
		/// searches the document, is not called.
		/// </summary>
		internal			TerrainElementWater(TerrainElementWaterProperties wProps) : base((Document)null) {

			// build data object chain
			this.objectProps.Add(wProps);

			wProps.Materials.InstantiateVisuMaterials(true);
			wProps.Material.UpdateVisuMaterials(this.visualizationMaterials);

			ConstructSolidGeometry();
		}

		/// <summary>
		/// The copy gets its own outline polygon. Where the source's outline is its properties
		/// polygon (a lake), the copy's outline is assigned as its properties polygon too, so Move
		/// and Rotate do not translate it a second time; a river keeps its copied path.
		/// </summary>
		public				TerrainElementWater(TerrainElementWater source) : base(source) {
			this.elementPolygon		= new Poly3(source.elementPolygon);
			if (ReferenceEquals(source.elementPolygon, source.Props.Poly))
				this.Props.Poly		= this.elementPolygon;
			Props.Material.UpdateVisuMaterials(this.visualizationMaterials);
		}

		protected			TerrainElementWater(SerializationInfo info, StreamingContext context) : base(info, context) {
		}
		
	
		#region CyCore interface
	
		/// <summary>
		/// Collects every water element of the document and passes them, as base terrain elements,
		/// to CreateName with the localized type name.
		/// </summary>
		protected sealed override void SetName() {
			List<TerrainElementWater>		 wEles = this.Document.FindBaseObjectsByType<TerrainElementWater>(false, null, true);
			List<BaseTerrainElement>  	 test2 = new List<BaseTerrainElement>();

			test2.AddRange(wEles);
			CreateName(test2, ResourceHelper.GetString("strTerrainElementWater"));
		}
		
		public override void Insert2DRep(ViewMan2D viewMan)  {
			if (IsInvisibleByMutator()) {
				return;
			}

			// Insert geometry data as native BaseObject into the document.
			// View managers may create and manage different proxies of
			// a given base object.
			if (viewMan is ViewManTopView) {
				// The outline is projected along z and closed before being drawn with the
				// properties' line and fill styles.
				Poly2  poly2      = new Poly2(elementPolygon, AxisType.z);
				poly2.Closed      = true;
				viewMan.InsertPoly2(this, poly2, Props.LineProps, Props.FillProps,
					V2DObjectBehaviorFlags.Default);
			}
			else {
				base.Insert2DRep(viewMan);
			}
		}

		public override object 		Clone() {
			TerrainElementWater		clone = new TerrainElementWater(this);

			// Clone gets a new identity, whereas CloneUndo keeps the original guid so the undo
			// copy stands for the same object.
			clone.objectGuid		= Guid.NewGuid();		// unique

			return(clone);
		}

		public override object 		CloneUndo() {
			TerrainElementWater		clone = new TerrainElementWater(this);
			return(clone);
		}

		protected override void		OnAppliedData(AppliedDataEventArgs eventArgs) {
			base.OnAppliedData(eventArgs);
			
			// Materials are refreshed for every kind of change before the geometry branches.
			Props.Material.UpdateVisuMaterials(this.visualizationMaterials);


			// something has changed in the data
			if (eventArgs == null || eventArgs.EventArgs == null) {
				// Without dialog event data everything is rebuilt and the element transformation
				// is applied to the new outline; ValueChanged only updates the visualization;
				// ValueApplied rebuilds geometry and visualization; any other reason stops after
				// the material refresh.
				ConstructSolidGeometry();
				this.elementPolygon.Transform(this.transformation.Matrix);
				this.visualizationObject = CreateVisualizationObject();
				return;
			}
			else if (eventArgs.EventArgs.Reason == DialogChangeReason.ValueChanged) {
				this.UpdateVisualizationObject();
				return;
			}
			else if (eventArgs.EventArgs.Reason == DialogChangeReason.ValueApplied) {
				ConstructSolidGeometry();
				this.visualizationObject = CreateVisualizationObject();
			}
		}
		
		public override string		GetTypeName(TypeNameCase nameCase) {
			switch (nameCase) {
				case TypeNameCase.Singular:
					return(ResourceHelper.GetString("strTerrainElementWater"));
				default:
					return(base.GetTypeName(nameCase));
			}
		}
		#endregion

		public override IList	PreparePageDialog(CyDialogPageArgs args) {
			if (args == null) return(null);

			args.PageDialog.Text = ResourceHelper.GetString("strTerrainDlgTitle");
			IList	addedPages = AddDialogPages(args);
			// Dialog events are handled in the background with lenient refreshing.
			args.PageDialog.DataEventHandling = PageEventHandlingType.Background | PageEventHandlingType.RefreshLenient;
			return(addedPages);
		}

		public override void	Move(Vector3 translation, bool createUndoEntry) {
			base.Move(translation, createUndoEntry);

			// The properties polygon is moved here only when it is a separate object from the
			// outline; when they are one object this step is skipped.
			if (!ReferenceEquals(this.elementPolygon, Props.Poly)) {
				Props.Poly.Translate(translation);
			}
		}

		public override void	Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry) {
			base.Rotate(center, axis, angle, createUndoEntry);

			if (!ReferenceEquals(this.elementPolygon, Props.Poly)) {
				Props.Poly.Rotate(center, axis, angle);
			}
		}
		#region 3D Visualization block

		public override ISceneNode	GetVisualizationObject() {
			// Noted before the base call, since the base builds the object when it is missing;
			// only a newly built object gets the extra update.
			bool			didConstruct = (this.visualizationObject == null);
			ISceneNode		visuObject = base.GetVisualizationObject();
			if (didConstruct) this.UpdateVisualizationObject();
			return(visuObject);
		}
		#endregion


		public sealed override void		ConstructSolidGeometry() {
			base.ClearSolidGeometry();
			// Returns early when the properties are missing, leaving elementPolygon as it was.
			if (visualizationObject != null) DisposeVisualizationObject(false);

			TerrainElementWaterProperties	wProps = Props;
			if (wProps == null) {
				return;
			}

			if (Props.Style == Style.Lake || Props.Style == Style.Horizontal) { // the water tool's horizontal surface
				Poly3		poly = wProps.Poly;
				// A clockwise polygon is cloned before reversal so the properties polygon keeps
				// its winding; a counter-clockwise one is used as is, making the outline the same
				// object as Props.Poly.
				if (poly.Winding == Util.WindingRule.CW) {
					poly = (Poly3) poly.Clone();
					poly.Revert();
				}
				this.elementPolygon = poly;
			}
			else {
				this.elementPolygon = TerrainMath.ExtrudePathToPolygon(Props.Poly, wProps.Width);
			}
		}

		public override void			OnReconstructSolidGeometry() {
			base.OnReconstructSolidGeometry();
			ConstructSolidGeometry();
			// The rebuilt outline is transformed by the element matrix; when it is Props.Poly
			// itself, that polygon is transformed in place.
			this.elementPolygon.Transform(this.transformation.Matrix);
		}

		public override void			OnReconstructReferences() {
			base.OnReconstructReferences();
			// Only a missing base texture of the first visualization material is filled from the
			// properties material.
			if (this.visualizationMaterials != null && this.visualizationMaterials.Count > 0)
				if (this.visualizationMaterials[0].BaseTexture == null)
					this.visualizationMaterials[0].BaseTexture = Props.Material.VisuMaterial.BaseTexture;
		}


		#region Save and Load block

		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Normal)]
		public TerrainElementWaterProperties Props {
			// Null when the chain holds no water properties.
			get { return objectProps.GetTypedObject(typeof(TerrainElementWaterProperties)) as TerrainElementWaterProperties; }
		}

		public override Torvolio.CyMath.Geo3D.Poly3 ElementPolygon {
			get {
				// Builds the outline on first access; it stays null if ConstructSolidGeometry
				// finds no properties.
				if (elementPolygon == null) ConstructSolidGeometry();
				return(elementPolygon);
			}
		}

		public override Transform3D TextureTransform {
			get { return Props.TextureTransform; }
		}

		public override void			Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry) {
			base.Reshape(reshapeData, createUndoEntry);

			if (reshapeData != null && reshapeData.newGeo != null) {
				// get the new polygon and assign it to the properties
				TerrainElementWaterProperties	tup	= Props;
				Poly3			basePoly			= reshapeData.newGeo as Poly3;
				if (basePoly != null && tup != null) {
					// replace points in properties with reshaped ones
					tup.Poly = new Poly3(basePoly);
					ConstructSolidGeometry();

					Torvolio.CaltaRa.Model.BEnvironment	env = AECManager.GetEnvironment(objectDocument);
					if (env != null) env.Terrain.TerrainObject.Rebuild(false);
				}
			}
		}

		public override IGeo3D       GeometricData {
			get  {
				TerrainElementWaterProperties	tup	= Props;
				// Returns a new object each call built from the properties polygon, not the
				// outline, projected along z through a Poly2; null without properties.
				if (tup != null) return new Poly3(new Poly2(tup.Poly, AxisType.z));
				return null;
			}
		}

		public double Height {
			get  {
				return Props.Height;
			}
		}

		public double HeightBelowGround {
			get  {
				return Props.HeightBelowGround;
			}
		}

		#endregion

		#region ITerrainAreaAndVolumeProvider Member

		/// <summary>
		/// Plain stored values; nothing in this class computes or assigns them.
		/// </summary>
		public double		Area {
			get; set;
		}

		public double		VolumeAboveGround {
			get; set;
		}

		public double		VolumeBelowGround {
			get; set;
		}
		#endregion
		#region ITerrainVolumeAndDigDataProvider Member

		public CySolid.Solid	ExcavationSolid {
			get; set;
		}

		#endregion
	}
}
