/*
 * Defines a serializable terrain-area element whose 2D outline is supplied by subclasses through
 * AreaPolygon. For display, the outline is triangulated into a flat mesh at height zero, drawn
 * from both sides. The base AreaPolygon returns null, so this class on its own yields an empty
 * geometry node. Snapping offers the element's 2D polygon, and only in plan views. A companion
 * list type deep-copies its areas.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;

using Torvolio.CyGUI.Base;

using Torvolio.CyMath;

using Torvolio.PrilaZo;

using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using UI = Infragistics.Win.UltraWinEditors;
using WF = System.Windows.Forms;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
namespace Torvolio.CaltaRa.Elements.Terrain
{
	[Serializable]
	public class BaseTerrainArea : AECElement, ISnapable
	{
		#region Constructor
		public BaseTerrainArea(Document doc) : base(doc) { }
		public BaseTerrainArea(BaseTerrainArea source) : base(source) { }
		protected BaseTerrainArea(SerializationInfo b, StreamingContext c) : base(b, c) { }
		#endregion

		#region Public Methods
		public override object Clone()
		{
			// Clone gives the copy a fresh objectGuid, so it becomes a separate element. CloneUndo
			// sets no new guid, so it serves as an undo snapshot of this element.
			return new BaseTerrainArea(this) {objectGuid = Guid.NewGuid()};
		}

		public override object CloneUndo()
		{
			return new BaseTerrainArea(this);
		}

		public override bool IsHandledByAECManagerIntersection() { return true; }

		public override string GetTypeName(TypeNameCase nameCase)
		{
			if (nameCase == TypeNameCase.NAME)
				return ResourceHelper.GetString("strTerrainArea");
			else
				return base.GetTypeName(nameCase);
		}
		#endregion

		#region Create Visualization Object
		public override ISceneNode GetVisualizationObject()
		{
			// The node is created on first use and then reused, but its material and geometry are
			// reset and rebuilt on every call.
			if (visualizationObject == null)
				visualizationObject = SceneManager.CreateGeometryNode();

			IGeometryNode node = visualizationObject as IGeometryNode;
			// Only the first visualization material is applied; with an empty list the node keeps
			// whatever material it already had.
			if (visualizationMaterials.Count > 0)
				node.Material.CopyFrom(visualizationMaterials[0], false);
			node.SolidMaterialIndex = 0;
			node.ClearGeometry();
			Poly2 poly = AreaPolygon;
			// A subclass without an outline gets a node with no geometry rather than null.
			if (poly == null)
				return visualizationObject;

			// Each triangle is emitted twice: first as p1,p2,p3 with normal +z, then reversed as
			// p3,p2,p1 with normal -z, so the flat area shows from above and below. The last two
			// arguments repeat x and y, so the texture follows world plan coordinates.
			foreach (Triangle2 face in Tesselator.Tesselate(poly))
			{
				node.AddVertex(face.p1.x, face.p1.y, 0, 0, 0, 1, face.p1.x, face.p1.y);
				node.AddVertex(face.p2.x, face.p2.y, 0, 0, 0, 1, face.p2.x, face.p2.y);
				node.AddVertex(face.p3.x, face.p3.y, 0, 0, 0, 1, face.p3.x, face.p3.y);
				node.AddFace();
				node.AddVertex(face.p3.x, face.p3.y, 0, 0, 0, -1, face.p3.x, face.p3.y);
				node.AddVertex(face.p2.x, face.p2.y, 0, 0, 0, -1, face.p2.x, face.p2.y);
				node.AddVertex(face.p1.x, face.p1.y, 0, 0, 0, -1, face.p1.x, face.p1.y);
				node.AddFace();

			}
			return visualizationObject;
		}
		#endregion

		#region IAttributable Implementation
		/// <summary>
		/// Only rotation is accepted as a modification, and any flag combination that includes
		/// Rotate passes.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			// Flags are tested with HasFlag, so Rotate|Move passes and Move alone does not.
			return modification.HasFlag(Modifications.Rotate);
		} 
		#endregion

		#region Public Properties
		public virtual Poly2 AreaPolygon { get { return null; } }

		#endregion

		#region ISnapable Implementation
		/// <summary>
		/// The `new` modifier hides the base CheckValid, and this version accepts any other snap
		/// object.
		/// </summary>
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
			// Non-2D view managers get null, so the area offers no snap geometry in 3D views.
			if (!(viewMan is ViewMan2D))
				return null;
			return new Torvolio.CyMath.Geo3D.Poly3((GetPoly2D((ViewMan2D)viewMan)));
		}

		public List<Type> IncludeSnapTypes
		{
			get { return null; }
		}

		public bool IgnoreSnapRadius
		{
			get { return false; }
		}
		#endregion
	}

	public class BaseTerrainAreaList : List<BaseTerrainArea>
	{
		public BaseTerrainAreaList() : base()
		{
		}
		public BaseTerrainAreaList(int capacity)
			: base(capacity)
		{
		}

		public BaseTerrainAreaList Copy()
		{
			// Each area is copied through Clone, so every copy receives its own new objectGuid.
			BaseTerrainAreaList copy = new BaseTerrainAreaList(Count);

			foreach (BaseTerrainArea area in this)
				copy.Add((BaseTerrainArea)area.Clone());

			return copy;
		}
	}
}
