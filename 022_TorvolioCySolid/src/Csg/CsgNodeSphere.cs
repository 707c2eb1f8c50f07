/*
 * Describes a sphere primitive in a CSG tree by radius and two segment counts, using a single
 * material and radial texture mapping. ComputeSolid builds the sphere through Solid.Sphere and
 * derives texture coordinates and the visualization object from the untransformed geometry. It
 * then applies the node's transformation. All three generic extents equal the diameter.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Public;

namespace Torvolio.CySolid.Csg
{
	[Serializable]
	public class CsgNodeSphere : CsgNodeSolid
	{
		private const double _DEF_RADIUS_ = 1.0;

		private const int _DEF_VERT_SEG_ = 16;

		private const int _DEF_HORI_SEG_ = 16;

		private double radius;

		/// <summary>
		/// Anzahl der vertikalen Unterteilungen.
		/// </summary>
		private int verticalSegments;

		/// <summary>
		/// Anzahl der horizontalen Unterteilungen.
		/// </summary>
		private int horizontalSegments;

		public CsgNodeSphere(CsgTreeNode parentNode)
			: base(parentNode)
		{
			textureModeParams = new TextureModeParams(TextureMode.Radial);
			name = ResourceHelper.GetString("strSphere");
			radius = _DEF_RADIUS_;
			verticalSegments = _DEF_VERT_SEG_;
			horizontalSegments = _DEF_HORI_SEG_;
		}

		public CsgNodeSphere(CsgNodeSphere source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
			
			radius = source.Radius;
			verticalSegments = source.verticalSegments;
			horizontalSegments = source.horizontalSegments;
		}

		/// <summary>
		/// All three values must be present in the stream; there are no optional entries and no
		/// fallback here.
		/// </summary>
		protected CsgNodeSphere(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			textureModeParams = new TextureModeParams(TextureMode.Radial);
			
			radius = info.GetDouble("radius");
			verticalSegments = info.GetInt32("verticalSegments");
			horizontalSegments = info.GetInt32("horizontalSegments");
		}

		#region ICloneable Members

		public override object Clone()
		{
			return new CsgNodeSphere(this);
		}

		#endregion

		#region ISerializable Members

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("radius", radius);
			info.AddValue("verticalSegments", verticalSegments);
			info.AddValue("horizontalSegments", horizontalSegments);
		}

		#endregion

		public double Radius
		{
			get
			{
				return radius;
			}
			set
			{
				radius = value;
			}
		}

		public int VerticalSegments
		{
			get
			{
				return verticalSegments;
			}
			set
			{
				verticalSegments = value;
			}
		}

		public int HorizontalSegments
		{
			get
			{
				return horizontalSegments;
			}
			set
			{
				horizontalSegments = value;
			}
		}

		#region CsgNodeSolid Members

		public override Solid ComputeSolid(Transform3DList texTransformList)
		{
			Solid sphere = new Solid();

			// Only matIndex is passed, so the whole surface shares one material and this class
			// adds no indices of its own to renumber.
			sphere.Sphere(radius, verticalSegments,
				horizontalSegments, matIndex);

			// The solid info is built before the transformation, so texture coordinates are
			// derived from the sphere's local shape.
			solidInfo = new CsgSolidInfo(sphere, this);
			solidInfo.RecalcTexcoords();
			solidInfo.TransformToFinal();
			solidInfo.GetVisualizationObjectInternal();

			sphere.Transform(transformation);
			return sphere;
		}

		public override void CopyNodeParams(CsgNodeSolid destNode)
		{
			// Returns without copying for a null target, the node itself, or a node that is not a
			// sphere.
			if (destNode == null || this == destNode)
				return;

			CsgNodeSphere node = destNode as CsgNodeSphere;
			if (node == null)
				return;

			destNode.Name = name;
			destNode.MaterialIndex = matIndex;
			node.Radius = radius;
			node.VerticalSegments = verticalSegments;
			node.HorizontalSegments = horizontalSegments;
		}

		public override void ReadDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;
			// Name, radius and both segment counts fall back to their constants; WriteDefaults
			// stores the same keys.
			name = configCategory.GetValue<string>("Name",
				ResourceHelper.GetString("strSphere"));
			radius = configCategory.GetValue<double>("Radius", _DEF_RADIUS_);
			verticalSegments = configCategory.GetValue<int>("VerticalSegments", _DEF_VERT_SEG_);
			horizontalSegments = configCategory.GetValue<int>("HorizontalSegments", _DEF_HORI_SEG_);
		}

		public override void WriteDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;
			configCategory.SetValue("Name", name);
			configCategory.SetValue("Radius", radius);
			configCategory.SetValue("HorizontalSegments", horizontalSegments);
			configCategory.SetValue("VerticalSegments", verticalSegments);
		}

		public override double SolidWidth
		{
			get
			{
				// Width is the diameter; setting it halves the value into the radius, so 3 gives
				// radius 1.5.
				return 2 * radius;
			}
			set
			{
				radius = 0.5 * value;
			}
		}

		/// <summary>
		/// Depth and height both route through SolidWidth, so setting any one extent resizes the
		/// sphere uniformly: height 3 also makes width and depth 3.
		/// </summary>
		public override double SolidDepth
		{
			get
			{
				return SolidWidth;
			}
			set
			{
				SolidWidth = value;
			}
		}

		public override double SolidHeight
		{
			get
			{
				return SolidWidth;
			}
			set
			{
				SolidWidth = value;
			}
		} 
		#endregion
	}
}
