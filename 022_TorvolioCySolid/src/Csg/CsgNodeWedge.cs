using System;
using System.Runtime.Serialization;
using System.Collections.Generic;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// Node in a Constructive Solid Geometry tree, representing a wedge.
	/// </summary>
	[Serializable]
	public class CsgNodeWedge : CsgNodeSolid
	{
		#region Fields
		/// <summary>
		/// Wedge dimensions are stored without clamping, so zero or negative values reach
		/// ComputeSolid as they are.
		/// </summary>
		private double _width = 0.0;
		private double _depth = 0.0;
		private double _height = 0.0;
		private int _topMatIndex = 0;
		private int _botMatIndex = 0;

		private const double _defaultWidth = 1.0;
		private const double _defaultDepth = 1.0;
		private const double _defaultHeight = 1.0;
		#endregion

		/// <summary>
		/// Default constructor.
		/// </summary>
		/// <param name="parentNode">Parent tree node.</param>
		public CsgNodeWedge(CsgTreeNode parentNode) : base(parentNode)
		{
			// Texture mode is fixed per shape type and is neither serialized nor copied, so every
			// constructor path must set it itself.
			textureModeParams = new TextureModeParams(TextureMode.Standard);
			name = ResourceHelper.GetString("strWedge");
			_width = _defaultWidth;
			_depth = _defaultDepth;
			_height = _defaultHeight;
			// Top and bottom start with the body material taken from the base constructor.
			_topMatIndex = matIndex;
			_botMatIndex = matIndex;
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">Source node.</param>
		/// <exception cref="BaseArgumentNullException">source is a null reference.</exception>
		public CsgNodeWedge(CsgNodeWedge source) : base(source)
		{
			if (source == null) // source == null?
				throw new BaseArgumentNullException("source");
			else
			{
				_width = source._width;
				_depth = source._depth;
				_height = source._height;
				_topMatIndex = source._topMatIndex;
				_botMatIndex = source._botMatIndex;
			}
		}

		/// <exclude/>
		protected CsgNodeWedge(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			textureModeParams = new TextureModeParams(TextureMode.Standard);
			_width = info.GetDouble("width");
			_depth = info.GetDouble("depth");
			_height = info.GetDouble("height");
			// Older streams hold no cap indices, so they fall back to the body material read by
			// the base constructor.
			_topMatIndex = matIndex;
			_botMatIndex = matIndex;
			try
			{
				// Only streams with more than eight entries carry the separate top and bottom
				// indices.
				if (info.MemberCount > 8) // backward compatibility
				{
					//name, materialIndex, width, depth, height already read
					_topMatIndex = info.GetInt32("topMatIndex");
					_botMatIndex = info.GetInt32("bottomMatIndex");
				}
			}
			catch (Exception x)
			{
				// A failed read is logged and the fallback stays, so an old file still loads.
				Logging.Log(this, x);
			}
		}

		/// <summary>
		/// See IClonable interface description.
		/// </summary>
		/// <returns>Cloned object.</returns>
		public override object Clone()
		{
			return new CsgNodeWedge(this);
		}

		/// <summary>
		/// Provides all the information needed to serialize a CsgNodeWedge object.
		/// </summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Serialization context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context); // store base class fields
			info.AddValue("width", _width); // store own fields
			info.AddValue("depth", _depth);
			info.AddValue("height", _height);
			info.AddValue("topMatIndex", _topMatIndex);
			info.AddValue("bottomMatIndex", _botMatIndex);
		}

		/// <summary>
		/// Width of the node's wedge.
		/// </summary>
		public double Width
		{
			get
			{
				return _width;
			}
			set
			{
				_width = value;
			}
		}

		/// <summary>
		/// Depth of the node's wedge.
		/// </summary>
		public double Depth
		{
			get
			{
				return _depth;
			}
			set
			{
				_depth = value;
			}
		}

		/// <summary>
		/// Height of the node's wedge.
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
		/// Material index of the top of the node's wedge.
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
		/// Material index of the bottom of the node's wedge.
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
			Solid wedge = new Solid();
			Poly3List faces = new Poly3List(5);
			// Gives one material per face in the order the faces are added below: bottom, left,
			// front, back, top. The order must match the faces.
			int[] info = new int[5] {_botMatIndex, matIndex, matIndex, matIndex, _topMatIndex};

			// bottom
			Poly3 face = new Poly3();
			// The wedge sits in the box from origin to (width, depth, height); the top is the
			// slope from the x = width bottom edge up to the x = 0 top edge.
			face.Points.Add(new Vector3(0.0, _depth, 0.0));
			face.Points.Add(new Vector3(_width, _depth, 0.0));
			face.Points.Add(new Vector3(_width, 0.0, 0.0));
			face.Points.Add(new Vector3(0.0, 0.0, 0.0));
			faces.Add(face);

			// left
			face = new Poly3();
			face.Points.Add(new Vector3(0.0, 0.0, 0.0));
			face.Points.Add(new Vector3(0.0, 0.0, _height));
			face.Points.Add(new Vector3(0.0, _depth, _height));
			face.Points.Add(new Vector3(0.0, _depth, 0.0));
			faces.Add(face);

			// front
			face = new Poly3();
			// Front and back are triangles because the slope meets the bottom at x = width.
			face.Points.Add(new Vector3(_width, 0.0, 0.0));
			face.Points.Add(new Vector3(0.0, 0.0, _height));
			face.Points.Add(new Vector3(0.0, 0.0, 0.0));
			faces.Add(face);

			// back
			face = new Poly3();
			face.Points.Add(new Vector3(0.0, _depth, 0.0));
			face.Points.Add(new Vector3(0.0, _depth, _height));
			face.Points.Add(new Vector3(_width, _depth, 0.0));
			faces.Add(face);

			// top
			face = new Poly3();
			// The sloped top face takes the top material.
			face.Points.Add(new Vector3(_width, _depth, 0.0));
			face.Points.Add(new Vector3(0.0, _depth, _height));
			face.Points.Add(new Vector3(0.0, 0.0, _height));
			face.Points.Add(new Vector3(_width, 0.0, 0.0));
			faces.Add(face);

			// construct
			wedge.Construct(faces, info);
			// Centres the wedge's bounding box on the origin; with width 2, depth 4, height 6 it
			// moves by (-1, -2, -3).
			wedge.Translate(-0.5 * _width, -0.5 * _depth, -0.5 * _height);

			// build transient solid info
			solidInfo = new CsgSolidInfo(wedge, this);
			solidInfo.RecalcTexcoords();
			solidInfo.TransformToFinal();
			solidInfo.GetVisualizationObjectInternal();

			// transform own solid
			wedge.Transform(transformation);
			return wedge;
		}

		/// <summary>
		/// Copies primitive node parameters.
		/// </summary>
		/// <param name="destNode">Destination node.</param>
		public override void CopyNodeParams(CsgNodeSolid destNode)
		{
			if(destNode == null || this == destNode)
				return;
			CsgNodeWedge nw = destNode as CsgNodeWedge;
			if(nw == null)
				return;

			// copy values
			destNode.Name = name;
			destNode.MaterialIndex = matIndex;
			nw.Width = _width;
			nw.Depth = _depth;
			nw.Height = _height;
			// Cap indices are set through the fields while the body material goes through the
			// MaterialIndex property.
			nw._topMatIndex = _topMatIndex;
			nw._botMatIndex = _botMatIndex;
		}

		/// <summary>
		/// Read default values from a configuration container.
		/// </summary>
		/// <param name="configCategory">Configuration category.</param>
		public override void ReadDefaults(CyConfigCategory configCategory)
		{
			if(configCategory == null)
				return;

			// fetch values
			name = configCategory.GetValue("Name", ResourceHelper.GetString("strWedge"));
			// Defaults cover only name and dimensions; material indices are not part of the
			// configuration.
			_width = configCategory.GetValue("Width", _defaultWidth);
			_depth = configCategory.GetValue("Depth", _defaultDepth);
			_height = configCategory.GetValue("Height", _defaultHeight);
		}

		/// <summary>
		/// Write default values to a configuration container.
		/// </summary>
		/// <param name="configCategory">Configuration category.</param>
		public override void WriteDefaults(CyConfigCategory configCategory)
		{
			if(configCategory == null)
				return;

			// assign values
			configCategory.SetValue("Name", name);
			configCategory.SetValue("Width", _width);
			configCategory.SetValue("Depth", _depth);
			configCategory.SetValue("Height", _height);
		}

		/// <summary>
		/// Solid's width.
		/// </summary>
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

		/// <summary>
		/// Solid's depth.
		/// </summary>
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
			// Duplicates are skipped, so the list stays a set when caps share a material.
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
