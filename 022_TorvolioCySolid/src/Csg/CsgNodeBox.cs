/*
 * Describes an axis-aligned box primitive in a CSG tree, holding its three extents and separate
 * top and bottom face materials next to the inherited side material. The node is created fresh,
 * copied, or restored from serialized data. ComputeSolid turns the stored parameters into a Solid
 * centred on the origin, then applies the node's transformation. Face materials take part in the
 * tree's material renumbering, and ReadDefaults and WriteDefaults exchange the name and extents
 * with a configuration category.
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
	public class CsgNodeBox : CsgNodeSolid
	{
		private const double _DEF_WIDTH_ = 1.0;

		private const double _DEF_DEPTH_ = 1.0;

		private const double _DEF_HEIGHT_ = 1.0;

		/// <summary>
		/// Extent along x; depth is y and height is z, matching the order of the vector passed to
		/// Solid.Box.
		/// </summary>
		private double width;

		private double depth;

		private double height;

		/// <summary>
		/// Material of the top face; it starts equal to the inherited matIndex, as does
		/// bottomMatIndex, until it is set or restored.
		/// </summary>
		private int topMatIndex;

		private int bottomMatIndex;

		public CsgNodeBox(CsgTreeNode parentNode)
			: base(parentNode)
		{
			textureModeParams = new TextureModeParams(TextureMode.Planar);
			name = ResourceHelper.GetString("strBox");
			width = _DEF_WIDTH_;
			depth = _DEF_DEPTH_;
			height = _DEF_HEIGHT_;
			topMatIndex = matIndex;
			bottomMatIndex = matIndex;
		}

		public CsgNodeBox(CsgNodeBox source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			width = source.width;
			depth = source.depth;
			height = source.height;
			topMatIndex = source.topMatIndex;
			bottomMatIndex = source.bottomMatIndex;
		}

		/// <summary>
		/// Restores the extents unconditionally, then reads the face materials only if the stream
		/// holds more than eight entries, a count that includes those written by the base class;
		/// with eight or fewer, both faces keep matIndex.
		/// </summary>
		protected CsgNodeBox(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			textureModeParams = new TextureModeParams(TextureMode.Planar);

			width = info.GetDouble("width");
			depth = info.GetDouble("depth");
			height = info.GetDouble("height");
			topMatIndex = matIndex;
			bottomMatIndex = matIndex;

			// A failure while reading is logged and swallowed, so construction still completes; if
			// topMatIndex was read before the failure, it keeps the read value.
			try
			{
				//Achtung: Achten auf Umtopfen. :)
				if(info.MemberCount > 8)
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
			return new CsgNodeBox(this);
		}

		#endregion

		#region ISerializable Members

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("width", width);
			info.AddValue("depth", depth);
			info.AddValue("height", height);
			info.AddValue("topMatIndex", topMatIndex);
			info.AddValue("bottomMatIndex", bottomMatIndex);
		}

		#endregion

		public double Width
		{
			get
			{
				return width;
			}
			set
			{
				width = value;
			}
		}

		public double Depth
		{
			get
			{
				return depth;
			}
			set
			{
				depth = value;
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
			// Solid.Box is followed by a shift of minus half of each extent; for width 2 an x span
			// of 0..2 becomes -1..1.
			Solid box = new Solid();
			box.Box(new Vector3(width, depth, height),
				bottomMatIndex, topMatIndex, matIndex);
			//Mittelpunkt bleibt wo er ist.
			box.Translate(-0.5 * width, -0.5 * depth, -0.5 * height);

			// The solid info is built from the centred, untransformed geometry; only afterwards is
			// the node's transformation applied to the returned box.
			solidInfo = new CsgSolidInfo(box, this);
			solidInfo.RecalcTexcoords();
			solidInfo.TransformToFinal();
			solidInfo.GetVisualizationObjectInternal();

			box.Transform(transformation);
			return box;
		}

		public override void CopyNodeParams(CsgNodeSolid destNode)
		{
			// Copies nothing when the target is null, the node itself, or not a box; otherwise it
			// copies name, side material, extents and both face materials.
			if (destNode == null || this == destNode)
				return;

			CsgNodeBox node = destNode as CsgNodeBox;
			if (node == null)
				return;

			destNode.Name = name;
			destNode.MaterialIndex = matIndex;
			node.Width = width;
			node.Depth = depth;
			node.Height = height;
			node.topMatIndex = topMatIndex;
			node.bottomMatIndex = bottomMatIndex;
		}

		/// <summary>
		/// Only name and extents come from the configuration, each falling back to its built-in
		/// constant; face materials are not stored there.
		/// </summary>
		public override void ReadDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;
			name = configCategory.GetValue<string>("Name", ResourceHelper.GetString("strBox"));
			width = configCategory.GetValue<double>("Width", _DEF_WIDTH_);
			depth = configCategory.GetValue<double>("Depth", _DEF_DEPTH_);
			height = configCategory.GetValue<double>("Height", _DEF_HEIGHT_);
		}

		public override void WriteDefaults(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return;
			configCategory.SetValue("Name", name);
			configCategory.SetValue("Width", width);
			configCategory.SetValue("Depth", depth);
			configCategory.SetValue("Height", height);
		}

		public override double SolidWidth
		{
			get
			{
				return Width;
			}
			set
			{
				Width = value;
			}
		}

		public override double SolidDepth
		{
			get
			{
				return Depth;
			}
			set
			{
				Depth = value;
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

		internal override void CollectUsedMaterialIndices(List<int> matIds)
		{
			base.CollectUsedMaterialIndices(matIds);
			// Face materials are added only if they are not already listed, after the base class
			// has added its own indices.
			if (!matIds.Contains(topMatIndex))
				matIds.Add(topMatIndex);
			if (!matIds.Contains(bottomMatIndex))
				matIds.Add(bottomMatIndex);
		}

		internal override void FixMaterialIndices(int shiftCount)
		{
			base.FixMaterialIndices(shiftCount);
			// Both faces move by the same offset; a shift of 3 turns index 2 into 5.
			topMatIndex += shiftCount;
			bottomMatIndex += shiftCount;
		}

		internal override void FixMaterialIndices(List<int> newIds, List<int> replaceIds)
		{
			base.FixMaterialIndices(newIds, replaceIds);
			// Looks up each face index in newIds and takes the entry at the same position in
			// replaceIds; with newIds [4, 7] and replaceIds [0, 1] an index of 7 becomes 1, while
			// an index missing from newIds or without a partner stays unchanged.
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
			// Runs the inherited AdjustMaterialIndex over both face indices with the same id pair
			// given to the base.
			topMatIndex = AdjustMaterialIndex(topMatIndex, id, newId);
			bottomMatIndex = AdjustMaterialIndex(bottomMatIndex, id, newId);
		}

		#endregion
	}
}
