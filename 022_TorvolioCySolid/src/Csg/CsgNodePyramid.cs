using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Public;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// CSG tree node containing a pyramid.
	/// </summary>
	[Serializable]
	public class CsgNodePyramid : CsgNodeSolid
	{
		/// <summary>
		/// Pyramid width.
		/// </summary>
		private double width;
		/// <summary>
		/// Pyramid depth.
		/// </summary>
		private double depth;
		/// <summary>
		/// Pyramid height;
		/// </summary>
		private double height;
		/// <summary>
		/// Material index of pyramid bottom.
		/// </summary>
		private int botMatIndex;

		// default param values

		private const double defaultWidth = 1.0;
		private const double defaultDepth = 1.0;
		private const double defaultHeight = 1.0;

		#region Constructors

		/// <summary>
		/// Create new CSG tree node containing a pyramid.
		/// </summary>
		/// <param name="parentNode">Parent node. It is optional and can be null.</param>
		public CsgNodePyramid(CsgTreeNode parentNode)
			: base(parentNode)
		{
			// textureModeParams is not serialized, so it is also set in the deserialization
			// constructor.
			this.textureModeParams = new TextureModeParams(TextureMode.PerPlanarFace);

			this.name = ResourceHelper.GetString("strPyramid");

			this.width = defaultWidth;
			this.depth = defaultDepth;
			this.height = defaultHeight;

			// The bottom starts with the same material as the sides.
			this.botMatIndex = this.matIndex;
		}

		/// <summary>
		/// Create copy of CSG tree node containing a pyramid.
		/// </summary>
		/// <param name="source">Source node.</param>
		public CsgNodePyramid(CsgNodePyramid source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			this.width = source.width;
			this.depth = source.depth;
			this.height = source.height;

			this.botMatIndex = source.botMatIndex;
		}

		#endregion

		#region Serialization

		/// <summary>
		/// Deserialization constructor.
		/// </summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Streaming context.</param>
		protected CsgNodePyramid(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.textureModeParams = new TextureModeParams(TextureMode.PerPlanarFace);

			this.width = info.GetDouble("width");
			this.depth = info.GetDouble("depth");
			this.height = info.GetDouble("height");

			this.botMatIndex = this.matIndex;

			try
			{
				// Streams with no more than 8 members carry no bottomMatIndex. The bottom then
				// keeps the side material.
				if (info.MemberCount > 8)
					this.botMatIndex = info.GetInt32("bottomMatIndex");
			}
			catch (System.Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Create copy of this object.
		/// </summary>
		/// <returns>Cloned object.</returns>
		override public object Clone()
		{
			return new CsgNodePyramid(this);
		}

		/// <summary>
		/// Populates a <see cref="SerializationInfo" /> with the data needed to serialize the target object.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo" /> to populate with data.</param>
		/// <param name="context">The destination (<see cref="StreamingContext" />) for this serialization.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("width", width);
			info.AddValue("depth", depth);
			info.AddValue("height", height);
			info.AddValue("bottomMatIndex", botMatIndex);
		}

		#endregion

		#region Public properties

		/// <summary>
		/// Pyramid width.
		/// </summary>
		public double Width
		{
			get { return width; }
			set { width = value; }
		}

		/// <summary>
		/// Pyramid depth.
		/// </summary>
		public double Depth
		{
			get { return depth; }
			set { depth = value; }
		}

		/// <summary>
		/// Pyramid height;
		/// </summary>
		public double Height
		{
			get { return height; }
			set { height = value; }
		}

		/// <summary>
		/// Material index of pyramid bottom.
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

			// The base rectangle lies at z=0 and the apex sits over its centre at z=height. Point
			// order sets each face's winding. The first polygon takes the bottom material,
			// matching the order in matIndices.
			Poly3 polyTop = new Poly3();
			polyTop.Points.Add(new Vector3(0, depth, 0));
			polyTop.Points.Add(new Vector3(width, depth, 0));
			polyTop.Points.Add(new Vector3(width, 0, 0));
			polyTop.Points.Add(new Vector3(0, 0, 0));

			Poly3 polyBack = new Poly3();
			polyBack.Points.Add(new Vector3(width, 0, 0));
			polyBack.Points.Add(new Vector3(0.5 * width, 0.5 * depth, height));
			polyBack.Points.Add(new Vector3(0, 0, 0));

			Poly3 polyRight = new Poly3();
			polyRight.Points.Add(new Vector3(width, depth, 0));
			polyRight.Points.Add(new Vector3(0.5 * width, 0.5 * depth, height));
			polyRight.Points.Add(new Vector3(width, 0, 0));

			Poly3 polyFront = new Poly3();
			polyFront.Points.Add(new Vector3(0, depth, 0));
			polyFront.Points.Add(new Vector3(0.5 * width, 0.5 * depth, height));
			polyFront.Points.Add(new Vector3(width, depth, 0));

			Poly3 polyLeft = new Poly3();
			polyLeft.Points.Add(new Vector3(0, 0, 0));
			polyLeft.Points.Add(new Vector3(0.5 * width, 0.5 * depth, height));
			polyLeft.Points.Add(new Vector3(0, depth, 0));

			Poly3List polys = new Poly3List(5);
			polys.Add(polyTop);
			polys.Add(polyBack);
			polys.Add(polyRight);
			polys.Add(polyFront);
			polys.Add(polyLeft);

			int[] matIndices = new int[] { botMatIndex, matIndex, matIndex, matIndex, matIndex };

			solid.Construct(polys, matIndices);

			// Centres the bounding box on the origin. For example, width 2, depth 2, height 1
			// spans x -1..1 and z -0.5..0.5.
			solid.Translate(-0.5 * width, -0.5 * depth, -0.5 * height);

			this.solidInfo = new CsgSolidInfo(solid, this);

			// Texture coordinates are computed in the local frame first, then moved to the final
			// frame. Face normals are recomputed before the node transformation is applied.
			this.solidInfo.RecalcTexcoords();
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

			// Only a destination of the same type is updated. Texture mode parameters are not
			// copied.
			CsgNodePyramid pyramid = destNode as CsgNodePyramid;

			if (pyramid == null)
				return;

			destNode.Name = this.name;
			destNode.MaterialIndex = this.matIndex;
			pyramid.Width = this.width;
			pyramid.Depth = this.depth;
			pyramid.Height = this.height;
			pyramid.botMatIndex = this.botMatIndex;
		}

		/// <summary>
		/// Read default values of the node from configuration files.
		/// </summary>
		/// <param name="configCategory">Config category.</param>
		public override void ReadDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;

			// Defaults cover the name and dimensions only. Material indices are untouched.
			this.name = configCategory.GetValue<string>("Name", ResourceHelper.GetString("strPyramid"));
			this.width = configCategory.GetValue<double>("Width", defaultWidth);
			this.depth = configCategory.GetValue<double>("Depth", defaultDepth);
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
			configCategory.SetValue("Width", this.width);
			configCategory.SetValue("Depth", this.depth);
			configCategory.SetValue("Height", this.height);
		}

		/// <summary>
		/// Depending solid width.
		/// </summary>
		public override double SolidWidth
		{
			get { return Width; }
			set { Width = value; }
		}

		/// <summary>
		/// Depending solid depth.
		/// </summary>
		public override double SolidDepth
		{
			get { return Depth; }
			set { Depth = value; }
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

			if (!indices.Contains(botMatIndex))
				indices.Add(botMatIndex);
		}

		internal override void FixMaterialIndices(int materialCount)
		{
			base.FixMaterialIndices(materialCount);
			botMatIndex += materialCount;
		}

		internal override void FixMaterialIndices(List<int> sourceIndices, List<int> destIndices)
		{
			base.FixMaterialIndices(sourceIndices, destIndices);

			// The bottom index is remapped by the same parallel-list rule as the side index.
			int index = sourceIndices.IndexOf(botMatIndex);
			if (index >= 0 && index < destIndices.Count)
				botMatIndex = destIndices[index];
		}

		internal override void FixMaterialIndices(int removedIndex, int materialCount)
		{
			base.FixMaterialIndices(removedIndex, materialCount);
			botMatIndex = AdjustMaterialIndex(botMatIndex, removedIndex, materialCount);
		}

		#endregion
	}
}
