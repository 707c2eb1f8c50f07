/*
 * Describes a cone or frustum primitive in a CSG tree by bottom radius, top radius, height and
 * segment count, with separate top and bottom cap materials next to the inherited side material.
 * ComputeSolid takes one of two paths. When either radius is near zero, it assembles the surface
 * itself through _CreatePolyList, with each polygon tagged with its material. Otherwise it asks
 * Solid.Frustrum for the shape. Either way the result is centred on the origin along z before the
 * node's transformation is applied.
 */
using System;
using System.Runtime.Serialization;
using System.Collections.Generic;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Public;

namespace Torvolio.CySolid.Csg
{
	[Serializable]
	public class CsgNodeCone : CsgNodeSolid
	{
		private const double _DEF_BOTTOM_RADIUS_ = 1.0;
		/// <summary>
		/// The top radius default is small but above the 1e-05 threshold used in _CreatePolyList,
		/// so that helper would still give the default a top cap.
		/// </summary>
		private const double _DEF_TOP_RADIUS_ = 0.01;
		private const double _DEF_HEIGHT_ = 1.0;
		private const int _DEF_SEGMENT_ = 16;

		private double bottomRadius;
		private double topRadius;
		private double height;
		private int segments;
		private int topMatIndex;
		private int bottomMatIndex;

		public CsgNodeCone(CsgTreeNode parentNode)
			: base(parentNode)
		{
			textureModeParams = new TextureModeParams(TextureMode.Cylindric);
			name = ResourceHelper.GetString("strCone");
			bottomRadius = _DEF_BOTTOM_RADIUS_;
			topRadius = _DEF_TOP_RADIUS_;
			height = _DEF_HEIGHT_;
			segments = _DEF_SEGMENT_;
			topMatIndex = matIndex;
			bottomMatIndex = matIndex;
		}

		public CsgNodeCone(CsgNodeCone source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			bottomRadius = source.bottomRadius;
			topRadius = source.topRadius;
			height = source.height;
			segments = source.segments;
			topMatIndex = source.topMatIndex;
			bottomMatIndex = source.bottomMatIndex;
		}

		/// <summary>
		/// Restores like the box, but with a threshold of nine entries because segments adds one
		/// more field; streams with nine or fewer entries leave both caps on matIndex, and a read
		/// failure is only logged.
		/// </summary>
		protected CsgNodeCone(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			textureModeParams = new TextureModeParams(TextureMode.Cylindric);
			
			bottomRadius = info.GetDouble("bottomRadius");
			topRadius = info.GetDouble("topRadius");
			height = info.GetDouble("height");
			segments = info.GetInt32("segments");
			topMatIndex = matIndex;
			bottomMatIndex = matIndex;

			try
			{
				//Achtung: Achten auf Umtopfen. :)
				if(info.MemberCount > 9)
				{
					topMatIndex = info.GetInt32("topMatIndex");
					bottomMatIndex = info.GetInt32("bottomMatIndex");
				}
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		#region ICloneable Members

		public override object Clone()
		{
			return new CsgNodeCone(this);
		}

		#endregion

		#region ISerializable Members

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("bottomRadius", bottomRadius);
			info.AddValue("topRadius", topRadius);
			info.AddValue("height", height);
			info.AddValue("segments", segments);
			info.AddValue("topMatIndex", topMatIndex);
			info.AddValue("bottomMatIndex", bottomMatIndex);
		}
		
		#endregion

		public double TopRadius
		{
			get
			{
				return topRadius;
			}
			set
			{
				topRadius = value;
			}
		}

		public double BottomRadius
		{
			get
			{
				return bottomRadius;
			}
			set
			{
				bottomRadius = value;
			}
		}

		public double Height
		{
			get
			{
				return height;
			}
			set
			{
				height = value;
			}
		}

		public int Segments
		{
			get
			{
				return segments;
			}
			set
			{
				segments = value;
			}
		}

		public int TopMatIndex
		{
			get
			{
				return topMatIndex;
			}
			set
			{
				topMatIndex = value;
			}
		}

		public int BottomMatIndex
		{
			get
			{
				return bottomMatIndex;
			}
			set
			{
				bottomMatIndex = value;
			}
		}

		#region CsgNodeSolid Members

		public override Solid ComputeSolid(Transform3DList texTransformList)
		{
			Solid cone = new Solid();
			//Kegel mit 0 Radie sind unschön beim Triangulieren.
			if (Util.NearZero(bottomRadius) || Util.NearZero(topRadius))
			{
				Poly3List polyList = _CreatePolyList();
				if (polyList != null)
				{
					int[] mids = new int[polyList.Count];
					for (int i = 0; i < mids.Length; i++)
						mids[i] = (int)polyList[i].Tag;
					cone.Construct(polyList, mids);
				}
			}
			else
			{
				// Frustrum receives the top material before the bottom one, and the following
				// shift by half the height centres the cone: height 2 moves the solid down by 1.
				cone.Frustrum(bottomRadius, topRadius,
					height, segments, topMatIndex,
					bottomMatIndex, matIndex);
				//Kegel muss mittig liegen.
				cone.Translate(0, 0, -0.5 * height);
			}

			// Texture coordinates are computed on the centred, untransformed cone; normals are
			// recomputed only on the hand-built path.
			solidInfo = new CsgSolidInfo(cone, this);
			solidInfo.RecalcTexcoords();

			//Kegel mit 0 Radie sind unschön beim Triangulieren.
			if (Util.NearZero(bottomRadius) || Util.NearZero(topRadius))
				solidInfo.RecalcNormals();

			solidInfo.TransformToFinal();
			solidInfo.GetVisualizationObjectInternal();
			
			// The node's transformation is applied to the returned solid only after the solid info
			// has been built.
			cone.Transform(transformation);
			return cone;
		}

		public override void CopyNodeParams(CsgNodeSolid destNode)
		{
			// Copies nothing to a null target, to the node itself, or to a node of another type.
			if (destNode == null || this == destNode)
				return;

			CsgNodeCone node = destNode as CsgNodeCone;
			if (node == null)
				return;

			destNode.Name = name;
			destNode.MaterialIndex = matIndex;
			node.BottomRadius = bottomRadius;
			node.TopRadius = topRadius;
			node.Height = height;
			node.Segments = segments;
			node.topMatIndex = topMatIndex;
			node.bottomMatIndex = bottomMatIndex;
		}

		/// <summary>
		/// Reads name, radii, height and segment count, each falling back to its constant; cap
		/// materials are not part of the configuration.
		/// </summary>
		public override void ReadDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;
			name = configCategory.GetValue<string>("Name",
				ResourceHelper.GetString("strCone"));
			bottomRadius = configCategory.GetValue<double>("BottomRadius", _DEF_BOTTOM_RADIUS_);
			topRadius = configCategory.GetValue<double>("TopRadius", _DEF_TOP_RADIUS_);
			height = configCategory.GetValue<double>("Height", _DEF_HEIGHT_);
			segments = configCategory.GetValue<int>("Segments", _DEF_SEGMENT_);
		}

		public override void WriteDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;
			configCategory.SetValue("Name", name);
			configCategory.SetValue("BottomRadius", bottomRadius);
			configCategory.SetValue("TopRadius", topRadius);
			configCategory.SetValue("Height", height);
			configCategory.SetValue("Segments", segments);
		}

		public override double SolidWidth
		{
			get
			{
				// Width is the larger diameter: bottom 1 and top 0.01 give 2.
				return 2 * Util.Max(bottomRadius, topRadius);
			}
			set
			{
				// Scales both radii by the same factor, keeping the cone's taper; setting 4 when
				// the width is 2 doubles them to 2 and 0.02.
				double factor = value / SolidWidth;
				bottomRadius *= factor;
				topRadius *= factor;
			}
		}

		/// <summary>
		/// Depth reads and writes the same value as width, so setting either one rescales both
		/// radii.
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
				return Height;
			}
			set
			{
				Height = value;
			}
		} 
		#endregion

		#region Fixing IDs

		/// <summary>
		/// Adds both cap materials only if they are not already listed, after the base class has
		/// added its own.
		/// </summary>
		internal override void CollectUsedMaterialIndices(List<int> matIds)
		{
			base.CollectUsedMaterialIndices(matIds);
			if (!matIds.Contains(topMatIndex))
				matIds.Add(topMatIndex);
			if (!matIds.Contains(bottomMatIndex))
				matIds.Add(bottomMatIndex);
		}

		internal override void FixMaterialIndices(int shiftCount)
		{
			base.FixMaterialIndices(shiftCount);
			topMatIndex += shiftCount;
			bottomMatIndex += shiftCount;
		}

		/// <summary>
		/// Each cap index is replaced by the replaceIds entry at the position where it occurs in
		/// newIds; indices that are not found, or have no partner at that position, stay as they
		/// are.
		/// </summary>
		internal override void FixMaterialIndices(List<int> newIds, List<int> replaceIds)
		{
			base.FixMaterialIndices(newIds, replaceIds);
			int topIndex = newIds.IndexOf(topMatIndex);
			if (topIndex >= 0 && topIndex < replaceIds.Count)
				topMatIndex = replaceIds[topIndex];
			int bottomIndex = newIds.IndexOf(bottomMatIndex);
			if (bottomIndex >= 0 && bottomIndex < replaceIds.Count)
				bottomMatIndex = replaceIds[bottomIndex];
		}

		internal override void FixMaterialIndices(int id, int newId)
		{
			base.FixMaterialIndices(id, newId);
			topMatIndex = AdjustMaterialIndex(topMatIndex, id, newId);
			bottomMatIndex = AdjustMaterialIndex(bottomMatIndex, id, newId);
		}

		#endregion

		#region Compute helper
		/// <summary>
		/// Returns null for zero height, fewer than three segments, or two zero radii. Otherwise
		/// each segment adds one side polygon, plus a top and a bottom cap triangle for each radius
		/// above 1e-05. With 16 segments and a zero top radius, that gives 16 side triangles and 16
		/// bottom triangles, 32 polygons in all.
		/// </summary>
		private Poly3List _CreatePolyList()
		{
			//Teste nach allen unmöglichen Parameter.
			if (Util.NearZero(height) || 
				segments < 3 ||
				(Util.NearZero(topRadius) && Util.NearZero(bottomRadius)))
				return null;
			//Sonderfall - Kegel.
			Poly3List polyList = new Poly3List(segments + 2);
			// Angle step per segment: 16 segments give pi/8, and segment i spans from i to i + 1
			// times this step.
			double startAngle = 2 * Math.PI / segments;
			for (int i = 0; i < segments; i++)
			{
				// sinStartAngle holds the start angle itself; cosStartAngle and sinEndAngle are
				// its cosine and sine, and cosEndAngle and sinEndAngle2 are those of the next
				// angle.
				double sinStartAngle = i * startAngle;
				double cosStartAngle = Math.Cos(sinStartAngle);
				double sinEndAngle = Math.Sin(sinStartAngle);
				double cosEndAngle = Math.Cos(sinStartAngle + startAngle);
				double sinEndAngle2 = Math.Sin(sinStartAngle + startAngle);
				
				//Generiere Polygone.
				Poly3 poly3 = new Poly3(4, true);
				// Side polygons carry the inherited side material in Tag, which ComputeSolid reads
				// back as the polygon's material.
				poly3.Tag = matIndex;
				//Original Parameter.
				if (topRadius > 1e-05 &&
					bottomRadius > 1e-05)
				{
					// Both radii present: a quad from top-start down to bottom-start, across to
					// bottom-end and up to top-end.
					Vector3 vec = new Vector3();
					vec.x = topRadius * cosStartAngle;
					vec.y = topRadius * sinEndAngle;
					vec.z = height * 0.5;
					poly3.Points.Add(vec);

					vec = new Vector3();
					vec.x = bottomRadius * cosStartAngle;
					vec.y = bottomRadius * sinEndAngle;
					vec.z = -height * 0.5;
					poly3.Points.Add(vec);

					vec = new Vector3();
					vec.x = bottomRadius * cosEndAngle;
					vec.y = bottomRadius * sinEndAngle2;
					vec.z = -height * 0.5;
					poly3.Points.Add(vec);

					vec = new Vector3();
					vec.x = topRadius * cosEndAngle;
					vec.y = topRadius * sinEndAngle2;
					vec.z = height * 0.5;
					poly3.Points.Add(vec);
				}
				else if (topRadius > 1e-05)
				{
					// Only the top radius present: the bottom collapses to the apex on the axis at
					// minus half the height, leaving a triangle.
					Vector3 vec = new Vector3();
					vec.x = topRadius * cosStartAngle;
					vec.y = topRadius * sinEndAngle;
					vec.z = height * 0.5;
					poly3.Points.Add(vec);

					vec = new Vector3();
					vec.x = 0;
					vec.y = 0;
					vec.z = -height * 0.5;
					poly3.Points.Add(vec);

					vec = new Vector3();
					vec.x = topRadius * cosEndAngle;
					vec.y = topRadius * sinEndAngle2;
					vec.z = height * 0.5;
					poly3.Points.Add(vec);
				}
				else
				{
					// Only the bottom radius present: the apex sits on the axis at plus half the
					// height.
					Vector3 vec = new Vector3();
					vec.x = 0;
					vec.y = 0;
					vec.z = height * 0.5;
					poly3.Points.Add(vec);

					vec = new Vector3();
					vec.x = bottomRadius * cosStartAngle;
					vec.y = bottomRadius * sinEndAngle;
					vec.z = -height * 0.5;
					poly3.Points.Add(vec);

					vec = new Vector3();
					vec.x = bottomRadius * cosEndAngle;
					vec.y = bottomRadius * sinEndAngle2;
					vec.z = -height * 0.5;
					poly3.Points.Add(vec);
				}
				polyList.Add(poly3);
				//Für Deckel & Boden.
				if (topRadius > 1e-05)
				{
					// Top cap wedge from the axis centre through the start point, then the end
					// point, tagged with the top material.
					Poly3 topPoly3 = new Poly3(3, true);
					topPoly3.Tag = topMatIndex;
					Vector3 vec = new Vector3();
					vec.x = 0;
					vec.y = 0;
					vec.z = height * 0.5;
					topPoly3.Points.Add(vec);

					vec = new Vector3();
					vec.x = topRadius * cosStartAngle;
					vec.y = topRadius * sinEndAngle;
					vec.z = height * 0.5;
					topPoly3.Points.Add(vec);

					vec = new Vector3();
					vec.x = topRadius * cosEndAngle;
					vec.y = topRadius * sinEndAngle2;
					vec.z = height * 0.5;
					topPoly3.Points.Add(vec);
					polyList.Add(topPoly3);
				}
				if (bottomRadius > 1e-05)
				{
					Poly3 bottomPoly3 = new Poly3(3, true);
					bottomPoly3.Tag = bottomMatIndex;
					// The bottom cap wedge lists the end point before the start point, the reverse
					// of the top wedge, so the two caps are wound in opposite directions.
					Vector3 vec = new Vector3();
					vec.x = 0;
					vec.y = 0;
					vec.z = -height * 0.5;
					bottomPoly3.Points.Add(vec);

					vec = new Vector3();
					vec.x = bottomRadius * cosEndAngle;
					vec.y = bottomRadius * sinEndAngle2;
					vec.z = -height * 0.5;
					bottomPoly3.Points.Add(vec);

					vec = new Vector3();
					vec.x = bottomRadius * cosStartAngle;
					vec.y = bottomRadius * sinEndAngle;
					vec.z = -height * 0.5;
					bottomPoly3.Points.Add(vec);
					polyList.Add(bottomPoly3);
				}
			}
			return polyList;
		} 
		#endregion
	}
}
