using System;
using System.Runtime.Serialization;
using System.Collections.Generic;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// Node in a Constructive Solid Geometry tree, representing a right circular cylinder.
	/// </summary>
	[Serializable]
	public class CsgNodeCylinder : CsgNodeSolid
	{
		#region Fields
		/// <summary>
		/// Radius, height and segments are taken unchanged from their source; no setter or
		/// constructor clamps them, so zero or negative values reach ComputeSolid as they are.
		/// </summary>
		private double _radius = 0.0;
		private double _height = 0.0;
		private int _segments = 0;
		private int _topMatIndex = 0;
		private int _botMatIndex = 0;

		private const double _defaultRadius = 1.0;
		private const double _defaultHeight = 1.0;
		private const int _defaultSegments = 16;
		#endregion

		/// <summary>
		/// Default constructor.
		/// </summary>
		/// <param name="parentNode">Parent tree node.</param>
		public CsgNodeCylinder(CsgTreeNode parentNode) : base(parentNode)
		{
			// Texture mode is fixed per shape type and is neither serialized nor copied, so every
			// constructor path must set it itself.
			textureModeParams = new TextureModeParams(TextureMode.Cylindrical);
			name = ResourceHelper.GetString("strCylinder");
			_radius = _defaultRadius;
			_height = _defaultHeight;
			_segments = _defaultSegments;
			// Top and bottom start with the body material taken from the base constructor, so a
			// new cylinder is one material until changed.
			_topMatIndex = matIndex;
			_botMatIndex = matIndex;
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">Source node.</param>
		/// <exception cref="BaseArgumentNullException">source is a null reference.</exception>
		public CsgNodeCylinder(CsgNodeCylinder source) : base(source)
		{
			if (source == null) // source == null?
				throw new BaseArgumentNullException("source");
			else
			{
				_radius = source.Radius;
				_height = source._height;
				_segments = source._segments;
				_topMatIndex = source._topMatIndex;
				_botMatIndex = source._botMatIndex;
			}
		}

		/// <exclude/>
		protected CsgNodeCylinder(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			textureModeParams = new TextureModeParams(TextureMode.Cylindrical);
			_radius = info.GetDouble("radius");
			_height = info.GetDouble("height");
			_segments = info.GetInt32("segments");
			// Older streams hold no separate top or bottom index, so they fall back to the body
			// material read by the base constructor.
			_topMatIndex = matIndex;
			_botMatIndex = matIndex;
			try
			{
				// Eight members marks the older layout; only streams with more entries carry the
				// two cap indices.
				if (info.MemberCount > 8) // backward compatibility
				{
					//name, materialIndex, radius, height, segments already read
					_topMatIndex = info.GetInt32("topMatIndex");
					_botMatIndex = info.GetInt32("bottomMatIndex");
				}
			}
			catch (Exception x)
			{
				// A failed read of the cap indices is logged and the body-material fallback stays,
				// so loading never fails on them.
				Logging.Log(this, x);
			}
		}

		/// <summary>
		/// See IClonable interface description.
		/// </summary>
		/// <returns>Cloned object.</returns>
		public override object Clone()
		{
			return new CsgNodeCylinder(this);
		}

		/// <summary>
		/// Provides all the information needed to serialize a CsgNodeCylinder object.
		/// </summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Serialization context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context); // store base class fields
			info.AddValue("radius", _radius); // store own fields
			info.AddValue("height", _height);
			info.AddValue("segments", _segments);
			info.AddValue("topMatIndex", _topMatIndex);
			info.AddValue("bottomMatIndex", _botMatIndex);
		}

		/// <summary>
		/// Radius of the cylinder.
		/// </summary>
		public double Radius
		{
			get
			{
				return _radius;
			}
			set
			{
				_radius = value;
			}
		}

		/// <summary>
		/// Height of the cylinder.
		/// </summary>
		public double Height
		{
			get
			{
				return _height;
			}
			set
			{
				_height = value;
			}
		}

		/// <summary>
		/// Number of segments of the surface.
		/// </summary>
		public int Segments
		{
			get
			{
				return _segments;
			}
			set
			{
				_segments = value;
			}
		}

		/// <summary>
		/// Material index of cylinder top.
		/// </summary>
		public int TopMatIndex
		{
			get
			{
				return _topMatIndex;
			}
			set
			{
				_topMatIndex = value;
			}
		}

		/// <summary>
		/// Material index of cylinder bottom.
		/// </summary>
		public int BottomMatIndex
		{
			get
			{
				return _botMatIndex;
			}
			set
			{
				_botMatIndex = value;
			}
		}

		/// <summary>
		/// Computes the node's solid.
		/// </summary>
		/// <returns>Node's solid.</returns>
		public override Solid ComputeSolid(Transform3DList texTransformList)
		{
			// build solid from parameters
			Solid solid = new Solid();
			solid.Cylinder(_radius, _height, _segments, _topMatIndex, _botMatIndex, matIndex);
			// Centres the cylinder on its local origin along z; with height 2 it spans z = -1 to
			// +1.
			solid.Translate(0, 0, -0.5 * _height);

			// build transient solid info
			solidInfo = new CsgSolidInfo(solid, this);
			solidInfo.RecalcTexcoords();
			solidInfo.TransformToFinal();
			solidInfo.GetVisualizationObjectInternal();

			// transform own solid
			solid.Transform(transformation);
			return solid;
		}

		/// <summary>
		/// Copies primitive node parameters.
		/// </summary>
		/// <param name="destNode">Destination node.</param>
		public override void CopyNodeParams(CsgNodeSolid destNode)
		{
			if(destNode == null || this == destNode)
				return;
			CsgNodeCylinder nc = destNode as CsgNodeCylinder;
			if(nc == null)
				return;

			// copy values
			destNode.Name = name;
			destNode.MaterialIndex = matIndex;
			nc.Radius = _radius;
			nc.Height = _height;
			nc.Segments = _segments;
			// Cap indices are set through the fields while the body material goes through the
			// MaterialIndex property.
			nc._topMatIndex = _topMatIndex;
			nc._botMatIndex = _botMatIndex;
		}

		/// <summary>
		/// Read default values from a configuration container.
		/// </summary>
		/// <param name="configCategory">Configuration container.</param>
		public override void ReadDefaults(CyConfigCategory configCategory)
		{
			if(configCategory == null)
				return;

			// fetch values
			name = configCategory.GetValue("Name", ResourceHelper.GetString("strCylinder"));
			// Defaults cover only name and dimensions; material indices are not part of the
			// configuration.
			_radius = configCategory.GetValue("Radius", _defaultRadius);
			_height = configCategory.GetValue("Height", _defaultHeight);
			_segments = configCategory.GetValue("Segments", _defaultSegments);
		}

		/// <summary>
		/// Write default values to a configuration container.
		/// </summary>
		/// <param name="configCategory">Configuration container.</param>
		public override void WriteDefaults(CyConfigCategory configCategory)
		{
			if(configCategory == null)
				return;

			// assign values
			configCategory.SetValue("Name", name);
			configCategory.SetValue("Radius", _radius);
			configCategory.SetValue("Height", _height);
			configCategory.SetValue("Segments", _segments);
		}

		/// <summary>
		/// Solid's width.
		/// </summary>
		public override double SolidWidth
		{
			get
			{
				// Width is the diameter: radius 1.5 gives 3.0, and setting 3.0 stores radius 1.5.
				return 2.0 * _radius;
			}
			set
			{				
				_radius = 0.5 * value;
			}
		}

		/// <summary>
		/// Solid's depth.
		/// </summary>
		public override double SolidDepth
		{
			get
			{
				// A round cross-section has equal width and depth, so depth forwards to width and
				// setting either changes the radius.
				return SolidWidth;
			}
			set
			{
				SolidWidth = value;
			}
		}

		/// <summary>
		/// Solid's height.
		/// </summary>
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

		/// <summary>
		/// Collects all material indices used by this node.
		/// </summary>
		/// <param name="indexList">List of used material indices.</param>
		internal override void CollectUsedMaterialIndices(List<int> indexList)
		{
			// call base method first
			base.CollectUsedMaterialIndices(indexList);

			// add own material indices
			if(!indexList.Contains(_topMatIndex))
				indexList.Add(_topMatIndex);
			// Duplicates are skipped, so the list stays a set even when both caps share one
			// material.
			if(!indexList.Contains(_botMatIndex))
				indexList.Add(_botMatIndex);
		}

		/// <summary>
		/// Adjust all material indices used by this node with offset.
		/// </summary>
		/// <param name="offset">Offset.</param>
		internal override void FixMaterialIndices(int offset)
		{
			// call base method first
			base.FixMaterialIndices(offset);

			// adjust own material indices
			_topMatIndex += offset;
			// The offset is added with no range check; a negative offset can give negative
			// indices.
			_botMatIndex += offset;
		}

		/// <summary>
		/// Adjust all material indices used by this node via a map.
		/// </summary>
		/// <param name="oldIndices">Old indices.</param>
		/// <param name="newIndices">New indices.</param>
		internal override void FixMaterialIndices(List<int> oldIndices, List<int> newIndices)
		{
			// call base method first
			base.FixMaterialIndices(oldIndices, newIndices);

			// adjust own material indices
			int i = oldIndices.IndexOf(_topMatIndex);
			// An index not found in oldIndices, or with no matching newIndices entry, is left
			// unchanged.
			if(i >= 0 && i < newIndices.Count)
				_topMatIndex = newIndices[i];
			i = oldIndices.IndexOf(_botMatIndex);
			if(i >= 0 && i < newIndices.Count)
				_botMatIndex = newIndices[i];
		}

		/// <summary>
		/// Updates all material indices accoding to a removed one.
		/// </summary>
		/// <param name="removedIndex">Removed index.</param>
		/// <param name="materialCount">Material count.</param>
		internal override void FixMaterialIndices(int removedIndex, int materialCount)
		{
			// call base method first
			base.FixMaterialIndices(removedIndex, materialCount);

			// adjust own material indices
			_topMatIndex = AdjustMaterialIndex(_topMatIndex, removedIndex, materialCount);
			_botMatIndex = AdjustMaterialIndex(_botMatIndex, removedIndex, materialCount);
		}
	}
}
