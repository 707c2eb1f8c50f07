/*
 * Base for terrain elements built on a 3D outline polygon (ElementPolygon) that subclasses supply.
 * Moving or rotating the element transforms that polygon and rebuilds the document's terrain when
 * the change is not negligible. Display goes through the base solids when any exist; otherwise it
 * is a flat two-sided mesh just above the terrain top level. The element also manages an optional
 * TerrainBorderProperties set: its materials are appended to visualizationMaterials, with MatIndex
 * set to the last index, and RebuildMaterialsAndSolids uses it to add a border solid. After
 * deserialization, missing border properties and a second material are filled in.
 */
#region Using Directives
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCatalog;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.PrilaZo;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using IGT = Infragistics.Win.UltraWinTree;

using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using System.Text;
using System.Windows.Forms;
#endregion

namespace Torvolio.CaltaRa.Elements.Terrain
{
	[Serializable]
	public class BaseTerrainElement : AECElement, IReshapeable ,  ISnapable, IForbiddenFoilsProvider
	{
		#region Constructor
		public BaseTerrainElement(Document doc) : base(doc)
		{
		}
		public BaseTerrainElement(BaseTerrainElement source) : base(source)
		{}
		protected BaseTerrainElement(SerializationInfo b, StreamingContext c) : base(b, c) { }
		#endregion

		#region Protected Methods
		public override string GetTypeName(TypeNameCase nameCase)
		{
			if (nameCase == TypeNameCase.NAME)
				return ResourceHelper.GetString("strTerrainElement");
			else
				return base.GetTypeName(nameCase);
		}
		#endregion

		#region IAttributable Implementation
		public override bool IsMutableBy(Modifications modification)
		{
			// Stretch or MoveVertex in any combination blocks the change; every other modification
			// is allowed.
			if(FlagSet.AnyFlagsSet(modification, Modifications.Stretch | Modifications.MoveVertex))
				return false;
			return true;
		}
		#endregion

		#region Public Methods
		public override Vector3 GetMutationOrigin(Modifications modification)
		{
			return new Vector3(ElementPolygon.GetCenter());
		}

		public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
		{
			// One offset is added per polygon vertex, namely origin minus vertex; false means
			// nothing was added because there is no outline.
			if (ElementPolygon != null && ElementPolygon.PointCount > 0)
			{
				Vector3 origin = GetMutationOrigin(modification);
				foreach (Vector3 pnt in ElementPolygon.Points)
				{
					toggleOffsets.Add(origin - pnt);
				}
				return true;
			}
			return false;
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			// The base move runs first, then the outline polygon is translated by the same vector
			// so it stays with the element.
			base.Move(translation, createUndoEntry);
			Poly3 geo = ElementPolygon;
			if (geo != null && geo.PointCount > 0)
				geo.Translate(translation);

			// Rebuilding the terrain is costly, so negligible moves of 1e-5 or less skip it. The
			// same threshold applies to the magnitude of the angle in Rotate.
			if (translation.Length > 0.00001)
			{
				// Without an environment for the document the terrain is not rebuilt.
				BEnvironment env = AECManager.GetEnvironment(Document);
				if (env != null)
					env.Terrain.TerrainObject.Rebuild(false);
			}
		}

		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			if (ElementPolygon != null && ElementPolygon.PointCount > 0)
			{
				ElementPolygon.Rotate(center, axis, angle);
			}
			// The absolute angle is tested, so -0.0001 triggers a rebuild while 0.000005 does not.
			if (Math.Abs(angle) > 0.00001)
			{
				BEnvironment env = AECManager.GetEnvironment(Document);
				if (env != null)
					env.Terrain.TerrainObject.Rebuild(false);
			}
		}


		public override object Clone()
		{
			return new BaseTerrainElement(this) { objectGuid = Guid.NewGuid() };
		}

		public override object CloneUndo()
		{
			return new BaseTerrainElement(this);
		}

		public override ISceneNode GetVisualizationObject()
		{
			// With solids present, display is left to the base class. UpdateVisualizationObject
			// runs only when that base call created the node, so border-aware texture transforms
			// are applied once at creation.
			if (Solids.Count > 0)
			{
				bool isNew = visualizationObject == null;
				ISceneNode sceneNode = base.GetVisualizationObject();
				if (isNew)
					UpdateVisualizationObject();
				return sceneNode;
			}

			// Create visualization object, if it has not been created yet
			if (visualizationObject == null)
				visualizationObject = SceneManager.CreateGeometryNode();

			IGeometryNode node = visualizationObject as IGeometryNode;
			if (node == null)
				return null;

			// Init visualization object
			if (visualizationMaterials.Count > 0)
				node.Material.CopyFrom(visualizationMaterials[0], false);
			node.TextureTransform.CopyValuesFrom(TextureTransform);
			node.SolidMaterialIndex = 0;
			node.ClearGeometry();
			// Any earlier transform on the reused node is cleared before the mesh is rebuilt.
			node.TransformControl.Reset();

			// Create visualization object
			Triangle3List tris = Tesselator.Tesselate((Poly3)ElementPolygon.Clone());
			// Only x and y of the triangles are used; z is the terrain TopLevel plus 0.05. For
			// example, TopLevel 2 gives z 2.05, and with no environment the mesh lies at 0.05.
			double waterLevel = 0;
			BEnvironment env = AECManager.GetEnvironment(Document);
			if (env != null)
				waterLevel = env.Terrain.TopLevel;

			// As for terrain areas, every triangle is added once per side with opposite winding
			// and normals of +z and -z.
			foreach (Triangle3 face in tris)
			{
				node.AddVertex(face.p1.x, face.p1.y, waterLevel + 0.05, 0, 0, 1, face.p1.x, face.p1.y);
				node.AddVertex(face.p2.x, face.p2.y, waterLevel + 0.05, 0, 0, 1, face.p2.x, face.p2.y);
				node.AddVertex(face.p3.x, face.p3.y, waterLevel + 0.05, 0, 0, 1, face.p3.x, face.p3.y);
				node.AddFace();
				node.AddVertex(face.p3.x, face.p3.y, waterLevel + 0.05, 0, 0, -1, face.p3.x, face.p3.y);
				node.AddVertex(face.p2.x, face.p2.y, waterLevel + 0.05, 0, 0, -1, face.p2.x, face.p2.y);
				node.AddVertex(face.p1.x, face.p1.y, waterLevel + 0.05, 0, 0, -1, face.p1.x, face.p1.y);
				node.AddFace();
			}

			return visualizationObject;
		}

		#endregion

		#region IIntersectionCalculateable Implementation
		public override bool IsHandledByAECManagerIntersection() { return true; }
		#endregion

		protected override void UpdateVisualizationObject()
		{
			if (visualizationObject == null)
				return;

			// Without border properties the base update handles everything.
			if (Properties.GetTypedObject(typeof(TerrainBorderProperties)) == null)
			{
				base.UpdateVisualizationObject();
				return;
			}
			Transform3DList texTransList = new Transform3DList();

			// Texture transforms are gathered from every non-border AECProperties in collection
			// order, and the border's transforms are appended after them.
			foreach (BaseProperties prop in objectProps)
			{
				if (prop is TerrainBorderProperties)
					continue;
				AECProperties aecProp = prop as AECProperties;
				if (aecProp != null && aecProp.TextureTransformList != null)
				{
					texTransList.AddRange(aecProp.TextureTransformList);
				}
			}
			texTransList.AddRange(BorderProps.TextureTransformList);
			UpdateSceneNode(visualizationObject, texTransList);
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
		}

		#region Public Properties
		public virtual Poly3 ElementPolygon { get { return null; } }

		public virtual Transform3D TextureTransform { get { return null; } }
		#endregion

		#region IReshapeable Implementation

		public virtual bool IsModifiableBy(ReshapeModifications modification)
		{
			return true;
		}

		public bool AlwaysReshape3D
		{
			get { return false; }
		}

		public virtual IGeo3D GeometricData
		{
			get { return null; }
		}

		public virtual Plane ReshapePlane
		{
			get
			{
				// Yields null when there is no outline polygon.
				return ElementPolygon?.GetPolygonPlane();
			}
		}

		public virtual bool IsReshapeableNumeric
		{
			get { return true; }
		}

		public AllowedReshapeViews AllowedViews
		{
			get
			{
				// The setter ignores its value, so the allowed views stay VIEWS_25D.
				return AllowedReshapeViews.VIEWS_25D;
			}
			set
			{
			}
		}

		public bool ResizeAtOnce
		{
			get { return false; }
		}

		#endregion

		#region Border Properties

		public TerrainBorderProperties BorderProps
		{
			// Looks the border set up in Properties each time and returns null when it is absent,
			// which is why callers test for null.
			get { return (TerrainBorderProperties)Properties.GetTypedObject(typeof(TerrainBorderProperties)); }
		}

		public ISceneNode VisualizationObject
		{
			get { return visualizationObject; }
		}
		#endregion

		#region Ceate AEf Element name
		protected void CreateName(List<BaseTerrainElement> elements, string baseName)
		{
			// Candidate numbering starts at count+1. With three elements and base name "Bed", the
			// first try is "Bed 4"; if another element already has that name, "4" is replaced by
			// "5" and i = -1 restarts the scan from the first element. The element itself is
			// skipped.
			int nameExt = elements.Count + 1;
			string name = baseName + " " + nameExt;
			for (int i = 0; i < elements.Count; i++)
			{
				BaseTerrainElement storey = elements[i];
				if (storey == this)
					continue;
				AECProperties aecProp = storey.Properties.GetTypedObject(typeof(AECProperties)) as AECProperties;
				if (aecProp != null && aecProp.ObjectName == name)
				{
					name = name.Replace(nameExt++.ToString(), (nameExt).ToString());
					i = -1;
				}
			}

			AECProperties prop = Properties.GetTypedObject(typeof(AECProperties), true) as AECProperties;
			if (prop != null)
			{
				prop.ObjectName = name;
			}
		}
		

		/// <summary>
		/// Empty hook; OnDeserializationFinished calls it when an AECProperties name is empty.
		/// </summary>
		protected virtual void SetName()
		{
		}
		#endregion

		protected void InitBorderProps()
		{
			TerrainBorderProperties borderProps = BorderProps;
			if (borderProps != null)
			{
				// The border materials are instantiated and written into visualizationMaterials;
				// MatIndex is then the last index of that list after the update.
				borderProps.Materials.CloneOrInstantiateVisuMaterials();
				borderProps.Materials.InstantiateVisuMaterials(true);
				borderProps.Materials.UpdateVisuMaterials(visualizationMaterials);
				borderProps.MatIndex = visualizationMaterials.Count - 1;
			}
		}

		internal void RebuildMaterialsAndSolids()
		{
			// The material list is rebuilt from scratch. For each non-border AECProperties, its
			// materials and then, if Create is set, the border materials are written into
			// visualizationMaterials.
			visualizationMaterials.Clear();

			foreach (BaseProperties props in Properties)
			{
				AECProperties prop = props as AECProperties;
				if (prop == null || prop is TerrainBorderProperties)
					continue;
				prop.Materials.ResetVisuMaterialIndices();

				if (BorderProps != null)
					BorderProps.Materials.ResetVisuMaterialIndices();

				prop.Materials.UpdateVisuMaterials(visualizationMaterials);

				if (BorderProps != null && BorderProps.Create)
					BorderProps.Materials.UpdateVisuMaterials(visualizationMaterials);
			}

			// The element is taken out of the view managers before its solids and materials change
			// and is reinserted only after the new visualization object exists.
			Document.ViewManRemove(this, true);
			if (IsIntersectedByMutator())
			{
				DoMutation();
			}
			// The first two solids take the first two visualization materials.
			if (solids.Count > 0)
			{
				solids[0].MaterialInfo = VisualizationMaterials[0];
				if (solids.Count > 1)
					solids[1].MaterialInfo = VisualizationMaterials[1];
			}

			if (BorderProps != null && BorderProps.Create)
			{
				// The border solid is built from GeometricData and given the last visualization
				// material, then added to Solids.
				BorderProps.CreateSolid((Poly3)GeometricData);
				if(VisualizationMaterials.Count > 0 && BorderProps.BorderSolid != null)
					BorderProps.BorderSolid.MaterialInfo = VisualizationMaterials[VisualizationMaterials.Count - 1];
				if (BorderProps.BorderSolid != null)
					Solids.Add(BorderProps.BorderSolid);
			}

			CreateVisualizationObject();
			Document.ViewManInsert(this, false);
		}

		public void AddBorderSolid()
		{
			// Unlike RebuildMaterialsAndSolids, this sets no material on the border solid and does
			// not touch the view managers.
			if (BorderProps != null && BorderProps.Create)
				Solids.Add(BorderProps.CreateSolid(GeometricData as Poly3));
		}

		#region ISnapable Implementation
		public new bool CheckValid(ISnapable otherSnabObject)
		{
			return true;
		}

		public virtual SnapOptions SnapOptions
		{
			get { return SnapOptions.NONE; }
		}

		public Vector3List RestrictedDirs
		{
			get { return null; }
		}

		public IGeo3D GetSnapGeo(ViewMan viewMan)
		{
			// Snap geometry exists only in 2D views, as the element's plan polygon lifted into a
			// Poly3.
			if (!(viewMan is ViewMan2D))
				return null;
			return new Poly3((GetPoly2D((ViewMan2D)viewMan)));
		}

		public List<Type> IncludeSnapTypes
		{
			get { return null; }
		}
		#endregion


		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();
			// Check, if it has the needed border properties
			bool hasBorderProperties = false;
			AECProperties aecProp = null;

			foreach (BaseProperties property in Properties)
			{
				// Border properties are checked first, so they are never taken as aecProp; aecProp
				// ends up as the last other AECProperties found.
				if (property is TerrainBorderProperties)
				{
					hasBorderProperties = true;
					continue;
				}

				if (property is AECProperties)
				{
					aecProp = (AECProperties)property;
					if (string.IsNullOrEmpty(((AECProperties)property).ObjectName))
					{
						SetName();
					}
				}
			}
			// Water and path elements keep their properties as loaded and skip the border and
			// material repair below.
			if (this is TerrainElementWater || this is TerrainElementPath)
				return;

			if (!hasBorderProperties)
			{
				// A missing border set is copied from the defaults registered for
				// TerrainElementBed at index 0. If none exist, a default is created for this
				// element's type, registered in that list, and a copy is added here.
				BasePropertiesCollList typeProps = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(TerrainElementBed), 0);
				TerrainBorderProperties borderProp = typeProps.GetTypedObject(typeof(TerrainBorderProperties)) as TerrainBorderProperties;
				if (borderProp != null)
				{
					Properties.Add(new TerrainBorderProperties(borderProp));
				}
				else
				{
					borderProp = new TerrainBorderProperties(GetType(), 0);
					typeProps.Add(borderProp);
					Properties.Add(new TerrainBorderProperties(borderProp));
				}

			}
			if (aecProp != null)
			{
				// A single material is cloned and appended, and a single texture transform is
				// duplicated, so the element ends up with two of each.
				if (aecProp.Materials.Count == 1)
				{
					AECMaterial enmassMat = (AECMaterial)((AECMaterial)aecProp.Materials[0]).Clone();
					enmassMat.VisuMaterial.Clone();
					aecProp.Materials.Add(enmassMat);
					if (aecProp.TextureTransformList?.Count == 1)
						aecProp.TextureTransformList.Add(aecProp.TextureTransformList[0]);
				}
				aecProp.Materials.CloneOrInstantiateVisuMaterials();
				aecProp.Materials.InstantiateVisuMaterials(true);
				// For the types that reach this point, the block above ensures a border set was
				// found or added, and its materials go to the end of visualizationMaterials.
				BorderProps.Materials.InstantiateVisuMaterials(true);
				BorderProps.Materials.UpdateVisuMaterials(visualizationMaterials);
				BorderProps.MatIndex = visualizationMaterials.Count - 1;
			}
		}

		public List<Type> ForbiddenFoils
		{
			get
			{
				// A new list is built on each access, always holding just BFoilAEC.
				List<Type> types = new List<Type>();
				types.Add(typeof(BFoilAEC));
				return types;
			}
		}
	}
}
