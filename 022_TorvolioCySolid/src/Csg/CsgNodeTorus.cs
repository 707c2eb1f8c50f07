/*
 * Describes a torus primitive in a CSG tree by ring radius, tube radius and two segment counts,
 * with one material and radial texture mapping. ComputeSolid builds the ring through Solid.Torus
 * and turns it a quarter turn about y. It derives texture coordinates and normals from that
 * untransformed shape, then applies the node's transformation. The generic extents are derived
 * from the two radii, so resizing the node changes those radii.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Public;

namespace Torvolio.CySolid.Csg
{
	[Serializable]
	public class CsgNodeTorus : CsgNodeSolid
	{
		private const double _DEF_TORUSRADIUS_ = 1.0;
		private const double _DEF_TUBERADIUS_ = 0.5;
		private const int _DEF_TUBESEGMENT_ = 16;
		private const int _DEF_TORUSSEGMENT_ = 16;

		private double torusRadius;
		private double tubeRadius;
		private int tubeSegments;
		private int torusSegments;

		public CsgNodeTorus(CsgTreeNode parentNode)
			: base(parentNode)
		{
			textureModeParams = new TextureModeParams(TextureMode.Radial);
			name = ResourceHelper.GetString("strTorus");
			torusRadius = _DEF_TORUSRADIUS_;
			tubeRadius = _DEF_TUBERADIUS_;
			tubeSegments = _DEF_TUBESEGMENT_;
			torusSegments = _DEF_TORUSSEGMENT_;
		}

		public CsgNodeTorus(CsgNodeTorus source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			torusRadius = source.torusRadius;
			tubeRadius = source.tubeRadius;
			tubeSegments = source.tubeSegments;
			torusSegments = source.torusSegments;
		}

		protected CsgNodeTorus(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			textureModeParams = new TextureModeParams(TextureMode.Radial);
			
			torusRadius = info.GetDouble("torusRadius");
			tubeRadius = info.GetDouble("tubeRadius");
			tubeSegments = info.GetInt32("tubeSegments");
			torusSegments = info.GetInt32("torusSegments");
		}

		#region ICloneable Members

		public override object Clone()
		{
			return new CsgNodeTorus(this);
		} 

		#endregion

		#region ISerializable Members

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("tubeRadius", tubeRadius);
			info.AddValue("torusRadius", torusRadius);
			info.AddValue("tubeSegments", tubeSegments);
			info.AddValue("torusSegments", torusSegments);
		}

		#endregion

		public double TorusRadius
		{
			get
			{
				return torusRadius;
			}
			set
			{
				torusRadius = value;
			}
		}

		public double TubeRadius
		{
			get
			{
				return tubeRadius;
			}
			set
			{
				tubeRadius = value;
			}
		}

		public int TubeSegments
		{
			get
			{
				return tubeSegments;
			}
			set
			{
				tubeSegments = value;
			}
		}

		public int TorusSegments
		{
			get
			{
				return torusSegments;
			}
			set
			{
				torusSegments = value;
			}
		}

		#region CsgNodeSolid Members

		public override Solid ComputeSolid(Transform3DList texTransformList)
		{
			Solid torus = new Solid();
			// Torus takes torusSegments before tubeSegments, the reverse of the field order.
			torus.Torus(torusRadius, tubeRadius,
				torusSegments, tubeSegments, matIndex);

			//Drehe Torus so, dass Hauptachse in Z-Richtung liegt.
			torus.Rotate(Vector3.zeroVector, Vector3.unitY, .5 * Math.PI);

			solidInfo = new CsgSolidInfo(torus, this);
			solidInfo.RecalcTexcoords();
			// Normals are always recomputed for the torus, after the quarter-turn rotation.
			solidInfo.RecalcNormals();
			solidInfo.TransformToFinal();
			solidInfo.GetVisualizationObjectInternal();

			torus.Transform(transformation);
			return torus;
		}

		public override void CopyNodeParams(CsgNodeSolid destNode)
		{
			if (destNode == null || this == destNode)
				return;

			CsgNodeTorus node = destNode as CsgNodeTorus;
			if (node == null)
				return;

			destNode.Name = name;
			destNode.MaterialIndex = matIndex;
			node.TorusRadius = torusRadius;
			node.TubeRadius = tubeRadius;
			node.tubeSegments = tubeSegments;
			node.TorusSegments = torusSegments;
		}

		public override void ReadDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;
			// The radii fall back to the node's current values instead of constants, while the
			// segment counts fall back to their constants.
			name = configCategory.GetValue<string>("Name",
				ResourceHelper.GetString("strTorus"));
			torusRadius = configCategory.GetValue<double>("TorusRadius", torusRadius);
			tubeRadius = configCategory.GetValue<double>("TubeRadius", tubeRadius);
			torusSegments = configCategory.GetValue<int>("TorusSegments", _DEF_TORUSSEGMENT_);
			tubeSegments = configCategory.GetValue<int>("TubeSegments", _DEF_TUBESEGMENT_);
		}

		public override void WriteDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;
			configCategory.SetValue("Name", name);
			configCategory.SetValue("TorusRadius", torusRadius);
			configCategory.SetValue("TubeRadius", tubeRadius);
			configCategory.SetValue("TubeSegments", tubeSegments);
			configCategory.SetValue("TorusSegments", torusSegments);
		}

		public override double SolidWidth
		{
			get
			{
				// Outer diameter: ring radius 1 and tube radius 0.5 give 3.
				return 2 * torusRadius + 2 * tubeRadius;
			}
			// Keeps the tube and solves for the ring radius, so 5 with tube 0.5 gives ring radius
			// 2. A width no larger than the tube's diameter shrinks the tube to half the width and
			// sets the ring radius to 0, so 0.8 gives tube 0.4.
			set
			{
				if (value <= 2 * tubeRadius)
				{
					tubeRadius = .5 * value;
					torusRadius = 0;
				}
				else
					torusRadius = (value - 2 * tubeRadius) * .5;
			}
		}

		/// <summary>
		/// Depth reads and writes the same value as width, so both follow the width setter's rules.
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

		/// <summary>
		/// Height is the tube diameter; setting it changes only the tube radius, so the width grows
		/// with it: height 2 with ring radius 1 makes width 4.
		/// </summary>
		public override double SolidHeight
		{
			get
			{
				return 2 * tubeRadius;
			}
			set
			{
				tubeRadius = .5 * value;
			}
		} 
		#endregion
	}
}
