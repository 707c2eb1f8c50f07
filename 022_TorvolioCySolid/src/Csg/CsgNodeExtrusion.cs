using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Public;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// CSG tree node containing an extruded solid primitive.
	/// </summary>
	[Serializable]
	public class CsgNodeExtrusion : CsgNodeSolid
	{
		/// <summary>
		/// Polygon in XY plane.
		/// </summary>
		private readonly Poly2 poly;
		/// <summary>
		/// Solid height.
		/// </summary>
		private double height;
		/// <summary>
		/// Material index of top face (face created by the polygon).
		/// </summary>
		private int topMatIndex;
		/// <summary>
		/// Material index of bottom face (face created by the polygon).
		/// </summary>
		private int botMatIndex;

		// default param values

		private const double defaultHeight = 1.00;

		#region Constructors

		/// <summary>
		/// Create new CSG tree node containing an extrusion.
		/// </summary>
		/// <param name="parentNode">Parent node. It is optional and can be null.</param>
		public CsgNodeExtrusion(CsgTreeNode parentNode)
			: base(parentNode)
		{
			this.textureModeParams = new TextureModeParams(TextureMode.PerPlanarFace);

			this.name = ResourceHelper.GetString("strExtrusion");
			// The default outline is a 1x1 square centred on the origin.
			this.poly = Poly2.CreateShapeRectangular(-0.5, -0.5, 0.5, 0.5);
			this.height = defaultHeight;

			this.topMatIndex = this.matIndex;
			this.botMatIndex = this.matIndex;
		}

		/// <summary>
		/// Create copy of CSG tree node containing an extrusion.
		/// </summary>
		/// <param name="source">Source node.</param>
		public CsgNodeExtrusion(CsgNodeExtrusion source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			// The clone gets its own Poly2 built from the source, so editing one outline does not
			// touch the other.
			this.poly = new Poly2(source.poly);
			this.height = source.height;

			this.topMatIndex = source.topMatIndex;
			this.botMatIndex = source.botMatIndex;
		}

		#endregion

		#region Serialization

		/// <summary>
		/// Deserialization constructor.
		/// </summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Streaming context.</param>
		protected CsgNodeExtrusion(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.textureModeParams = new TextureModeParams(TextureMode.PerPlanarFace);

			// There is no member-count check here. All four keys must be present in the stream.
			this.poly = (Poly2)info.GetValue("poly", typeof(Poly2));
			this.height = info.GetDouble("height");
			this.topMatIndex = info.GetInt32("topMatIndex");
			this.botMatIndex = info.GetInt32("bottomMatIndex");
		}

		/// <summary>
		/// Create copy of this object.
		/// </summary>
		/// <returns>Cloned object.</returns>
		override public object Clone()
		{
			return new CsgNodeExtrusion(this);
		}

		/// <summary>
		/// Populates a <see cref="SerializationInfo" /> with the data needed to serialize the target object.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo" /> to populate with data.</param>
		/// <param name="context">The destination (<see cref="StreamingContext" />) for this serialization.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("poly", poly);
			info.AddValue("height", height);
			info.AddValue("topMatIndex", topMatIndex);
			info.AddValue("bottomMatIndex", botMatIndex);
		}

		#endregion

		#region Public properties

		/// <summary>
		/// Polygon in XY plane.
		/// </summary>
		public Poly2 Poly
		{
			get { return poly; }
		}

		/// <summary>
		/// Solid height.
		/// </summary>
		public double Height
		{
			get { return height; }
			set { height = value; }
		}

		/// <summary>
		/// Material index of top face (face created by the polygon).
		/// </summary>
		public int TopMatIndex
		{
			get { return topMatIndex; }
			set { topMatIndex = value; }
		}

		/// <summary>
		/// Material index of bottom face (face created by the polygon).
		/// </summary>
		public int BottomMatIndex
		{
			get { return botMatIndex; }
			set { botMatIndex = value; }
		}

		#endregion

		#region Public methods

		/// <summary>
		/// Create and return solid corresponding to this node.
		/// </summary>
		/// <param name="texTransformList">Texture Transform List. It contains texture transformations for PerPlanarFace mode.</param>
		/// <returns>Created solid.</returns>
		public override Solid ComputeSolid(Transform3DList texTransformList)
		{
			Solid solid = new Solid();

			// The outline is placed at -height/2 and +height/2. For example, height 2 spans z
			// -1..1. Arguments are the top, bottom and side materials, in that order.
			solid.PolyBox(
				new Poly3(poly, -0.5 * height),
				new Poly3(poly, 0.5 * height),
				Solid.PolyBoxAutoFaceOrientation.CenterAndTopPolyWinding,
				topMatIndex, botMatIndex, matIndex);

			this.solidInfo = new CsgSolidInfo(solid, this);

			this.solidInfo.RecalcTexcoords();
			// Unlike the pyramid, vertex normals are recalculated before the move to the final
			// frame.
			this.solidInfo.RecalcNormals();
			this.solidInfo.TransformToFinal();
			this.solidInfo.RecalcNormals();
			solid.Transform(transformation);

			return solid;
		}

		/// <summary>
		/// Copy node parameters to another node.
		/// </summary>
		/// <param name="destNode">Destination node.</param>
		public override void CopyNodeParams(CsgNodeSolid destNode)
		{
			if (destNode == null || this == destNode)
				return;

			CsgNodeExtrusion extrusion = destNode as CsgNodeExtrusion;

			if (extrusion == null)
				return;

			destNode.Name = this.name;
			destNode.MaterialIndex = this.matIndex;
			// Values are copied into the existing readonly polygon instance rather than replacing
			// it.
			extrusion.poly.CopyValuesFrom(this.poly);
			extrusion.Height = this.height;
			extrusion.topMatIndex = this.topMatIndex;
			extrusion.botMatIndex = this.botMatIndex;
		}

		/// <summary>
		/// Read default values of the node from configuration files.
		/// </summary>
		/// <param name="configCategory">Config category.</param>
		public override void ReadDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;

			// Defaults cover the name and height only. The outline is not stored.
			this.name = configCategory.GetValue<string>("Name", ResourceHelper.GetString("strExtrusion"));
			this.height = configCategory.GetValue<double>("Height", defaultHeight);
		}

		/// <summary>
		/// Write default values of the node to configuration files.
		/// </summary>
		/// <param name="configCategory">Config category.</param>
		public override void WriteDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;

			configCategory.SetValue("Name", this.name);
			configCategory.SetValue("Height", this.height);
		}

		/// <summary>
		/// Depending solid width.
		/// </summary>
		public override double SolidWidth
		{
			// Width and depth come from the outline's bounding box. Their setters ignore the
			// value.
			get { return poly.GetBBox().Width; }
			set { }
		}

		/// <summary>
		/// Depending solid depth.
		/// </summary>
		public override double SolidDepth
		{
			get { return poly.GetBBox().Height; }
			set { }
		}

		/// <summary>
		/// Depending solid height.
		/// </summary>
		public override double SolidHeight
		{
			get { return Height; }
			set { Height = value; }
		}

		#endregion

		#region Private methods

		internal override void CollectUsedMaterialIndices(List<int> indices)
		{
			base.CollectUsedMaterialIndices(indices);

			// Top and bottom indices are added only if absent, so the list stays free of
			// duplicates.
			if (!indices.Contains(topMatIndex))
				indices.Add(topMatIndex);

			if (!indices.Contains(botMatIndex))
				indices.Add(botMatIndex);
		}

		internal override void FixMaterialIndices(int materialCount)
		{
			base.FixMaterialIndices(materialCount);
			topMatIndex += materialCount;
			botMatIndex += materialCount;
		}

		internal override void FixMaterialIndices(List<int> sourceIndices, List<int> destIndices)
		{
			base.FixMaterialIndices(sourceIndices, destIndices);

			int index = sourceIndices.IndexOf(topMatIndex);
			if (index >= 0 && index < destIndices.Count)
				topMatIndex = destIndices[index];

			index = sourceIndices.IndexOf(botMatIndex);
			if (index >= 0 && index < destIndices.Count)
				botMatIndex = destIndices[index];
		}

		internal override void FixMaterialIndices(int removedIndex, int materialCount)
		{
			base.FixMaterialIndices(removedIndex, materialCount);
			topMatIndex = AdjustMaterialIndex(topMatIndex, removedIndex, materialCount);
			botMatIndex = AdjustMaterialIndex(botMatIndex, removedIndex, materialCount);
		}

		#endregion
	}
}
