/*
 * Represents a terrace on the terrain whose outline comes from the polygon in its properties. The
 * main constructor clones the given properties, re-creates the visualization materials, sets up
 * borders, builds the geometry and picks a name; the preview constructor skips naming and border
 * setup. ConstructSolidGeometry stores the outline in polyPoint in counter-clockwise order, and
 * polyPoint then drives the top-view drawing, ElementPolygon and GeometricData. Reshaping replaces
 * the polygon, rebuilds the outline and triggers a terrain rebuild. Area, the two volumes and the
 * excavation solid are plain auto-properties with no logic here.
 */
using System;
using System.Collections.Generic;

using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyMath;
using Torvolio.CyGUI.Base;
using Torvolio.CyVisu.Public;
using Torvolio.CySolid;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.Preview;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.V2D;
using Torvolio.CaltaRa.Materials;

namespace  Torvolio.CaltaRa.Elements.Terrain
{
	[Serializable]
	public class TerrainElementTerrace : BaseTerrainElement, ITerrainAreaAndVolumeProvider
	{
		/// <summary>
		/// Counter-clockwise outline; it stays null until ConstructSolidGeometry or the copy
		/// constructor sets it.
		/// </summary>
		private Poly3 polyPoint;

		#region === constructors, serialization, copy methods ====================
		public TerrainElementTerrace(Document doc, BasePropertiesCollList propsList)
			: base(doc)
		{
			// first clone all properties to prohibit changes of the original ones
			foreach(BaseProperties p in propsList)
			{
				// Each property object is cloned, so the element never shares property objects
				// with the caller's list.
				Properties.Add((BaseProperties)p.Clone());
			}

			// instantiate visuMats again. Because they will note be persisted or cloned along with
			// the BaseProperties objects, only the enhMats.
			TerrainElementTerraceProperties typedProps = Props;
			typedProps.Materials.CloneOrInstantiateVisuMaterials();
			typedProps.Materials.InstantiateVisuMaterials(true);
			typedProps.Materials.UpdateVisuMaterials(visualizationMaterials);

			InitBorderProps();

			ConstructSolidGeometry();
			// SetName searches the document for other terraces, so it is only called where a
			// document is given.
			SetName();
		}
		/// <summary>
		/// The properties are added by reference, without cloning, so the preview element works on
		/// the dialog's own object.
		/// </summary>
		internal TerrainElementTerrace(TerrainElementTerraceProperties properties)
			: base((Document)null)
		{
			// only used by Preview dialogs -> discard all unused initialization work
			this.objectProps.Add(properties);

			// instantiate visuMats again. Because they will note be persisted or cloned along with
			// the BaseProperties objects, only the enhMats.
			properties.Materials.InstantiateVisuMaterials(true);
			properties.Material.UpdateVisuMaterials(visualizationMaterials);

			ConstructSolidGeometry();
		}

		public TerrainElementTerrace(TerrainElementTerrace source)
			: base(source)
		{
			// The outline is copied, and this element's Props.Poly is set to that copy, so the
			// element and its properties share one polygon.
			polyPoint = new Poly3(source.polyPoint);
			Props.Poly = polyPoint;
			Props.Material.UpdateVisuMaterials(visualizationMaterials);
		}

		protected TerrainElementTerrace(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}
		#endregion

		#region === ICyBaseObject overrides ======================================
		#region === member Methods ===============================================

		protected sealed override void SetName()
		{
			// All terraces found in the document are handed to CreateName as base terrain
			// elements, so the new name is chosen with them in view.
			List<TerrainElementTerrace> terrElems = this.Document.FindBaseObjectsByType<TerrainElementTerrace>(false, null, true);
			List<BaseTerrainElement> baseTerrElems = new List<BaseTerrainElement>();
			baseTerrElems.AddRange(terrElems);
			CreateName(baseTerrElems, ResourceHelper.GetString("strTerrainElementTerrace"));
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
		}
		#endregion

		#region === member Methods for 2D representation =========================
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if(this.IsInvisibleByMutator())
			{
				return;
			}

			// Only the top view draws the outline, as a closed XY polygon with the properties'
			// line and fill styles. Other views, or a missing outline, use the base drawing.
			if(viewMan is ViewManTopView && this.polyPoint != null)
			{
				Poly2 poly = new Poly2(polyPoint, AxisType.XY);
				poly.Closed = true;
				viewMan.InsertPoly2(this, poly, this.Props.LineProps, this.Props.FillProps, V2DObjectBehaviorFlags.Default);
			}
			else
			{
				base.Insert2DRep(viewMan);
			}
		}
		#endregion

		#region === non-ICyBaseObject member Methods ==============================

		public override object Clone()
		{
			TerrainElementTerrace el = new TerrainElementTerrace(this);
			// Clone gives the copy a new Guid, while CloneUndo keeps the source's identity for the
			// undo copy.
			el.objectGuid = Guid.NewGuid();
			return el;
		}

		public override object CloneUndo()
		{
			TerrainElementTerrace el = new TerrainElementTerrace(this);
			return el;
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			if(nameCase == TypeNameCase.SingularText)
			{
				return ResourceHelper.GetString("strTerrainElementTerrace");
			}

			return base.GetTypeName(nameCase);
		}

		public override System.Collections.IList PreparePageDialog(CyDialogPageArgs args)
		{
			if(args == null)
			{
				return null;
			}

			args.PageDialog.Text = ResourceHelper.GetString("strTerrainDlgTitle");

			System.Collections.IList pages = AddDialogPages(args);
			args.PageDialog.DataEventHandling = PageEventHandlingType.PropChanged | PageEventHandlingType.PropUserDataChanged;

			return pages;
		}

		public override ISceneNode GetVisualizationObject()
		{
			// When no visualization object existed before the base call, UpdateVisualizationObject
			// runs once on the new one. An existing object is returned without an update.
			bool geometryChanged = (this.visualizationObject == null);

			ISceneNode v = base.GetVisualizationObject();

			if(geometryChanged)
			{
				UpdateVisualizationObject();
			}

			return v;
		}

		public sealed override void ConstructSolidGeometry()
		{
			// Clears the solid geometry and disposes any visualization object, so the next
			// GetVisualizationObject builds a fresh one.
			base.ClearSolidGeometry();

			// make sure the visualization object will reflect the changes
			if(visualizationObject != null)
			{
				DisposeVisualizationObject(false);
			}

			TerrainElementTerraceProperties props = this.Props;
			if(props == null)
			{
				return;
			}

			Poly3 newPoly = props.Poly;
			// A clockwise polygon is cloned and then reversed, leaving the properties' polygon
			// untouched; any other polygon is used by reference. For example, the clockwise
			// corners (0,0),(0,1),(1,1),(1,0) are stored as (1,0),(1,1),(0,1),(0,0).
			if(newPoly.Winding == Util.WindingRule.CW)
			{
				newPoly = (Poly3)newPoly.Clone();
				newPoly.Revert();
			}
			this.polyPoint = newPoly;
		}

		/// <summary>
		/// Implements the ICyBaseObject method.
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();
			ConstructSolidGeometry();
		}

		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();

			// Test whether a name has been set. This might not be the case if
			// the name was typed into the dialog data used for previeing but
			// the dialog was never finished by OK.
			if(String.IsNullOrEmpty(Props.ObjectName))
			{
				SetName();
			}
		}

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();

			// Fills in a missing base texture on the first visualization material from the
			// properties' material, and leaves an existing texture alone.
			if( this.visualizationMaterials != null && this.visualizationMaterials.Count > 0
				&& this.visualizationMaterials[0].BaseTexture == null)
			{
				this.visualizationMaterials[0].BaseTexture = Props.Material.VisuMaterial.BaseTexture;
			}
		}
		#endregion

		#region === members and member access methods ============================

		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.None)]
		public TerrainElementTerraceProperties Props
		{
			get
			{
				// Null when no TerrainElementTerraceProperties object is among the object
				// properties.
				return this.objectProps.GetTypedObject(typeof(TerrainElementTerraceProperties)) as TerrainElementTerraceProperties;
			}
		}

		public override Poly3 ElementPolygon
		{
			get
			{
				// The outline is built lazily on first access.
				if(polyPoint == null)
				{
					ConstructSolidGeometry();
				}
				return polyPoint;
			}
		}
		public override Transform3D TextureTransform
		{
			get
			{
				return Props.TextureTransform;
			}
		}
		#endregion
		#endregion

		#region === EditReshape and BaseTerrainElement ===========================

		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			base.Reshape(reshapeData, createUndoEntry);

			// Only a Poly3 in the new geometry is applied, and it is stored as a copy. The
			// environment's terrain is then rebuilt so that it follows the new outline.
			if(reshapeData != null && reshapeData.newGeo != null)
			{
				TerrainElementTerraceProperties p = this.Props;

				Poly3 poly = reshapeData.newGeo as Poly3;
				if(poly != null && p != null)
				{
					p.Poly = new Poly3(poly);
					ConstructSolidGeometry();

					BEnvironment env = AECManager.GetEnvironment(this.objectDocument);
					if(env != null)
					{
						env.Terrain.TerrainObject.Rebuild(false);
					}
				}
			}
		}
		#endregion

		public override bool IsModifiableBy(ReshapeModifications modification)
		{
			// Accepts every kind of reshape modification.
			return true;
		}

		#region ITerrainAreaAndVolumeProvider Member

		public override IGeo3D GeometricData
		{
			get
			{
				// Returns the outline flattened to XY and closed, or null when no properties are
				// present.
				if(this.Props != null)
				{
					Poly2 poly = new Poly2(this.ElementPolygon, AxisType.XY);
					poly.Closed = true;
					Poly3 poly3 = new Poly3(poly);
					return poly3;
				}

				return null;
			}
		}

		public double Height
		{
			get
			{
				return this.Props.Height;
			}
		}

		public double HeightBelowGround
		{
			get
			{
				return this.Props.HeightBelowGround;
			}
		}

		public double Area
		{
			get;
			set;
		}

		public double VolumeAboveGround
		{
			get;
			set;
		}

		public double VolumeBelowGround
		{
			get;
			set;
		}

		public Solid ExcavationSolid
		{
			get;
			set;
		}

		#endregion
	}
}
