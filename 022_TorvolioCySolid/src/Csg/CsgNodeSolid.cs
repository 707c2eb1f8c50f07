using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Public;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// CSG tree node containing a solid. This is a base class for all primitive solids.
	/// </summary>
	[Serializable]
	public abstract class CsgNodeSolid : CsgTreeNode
	{
		/// <summary>
		/// Material index.
		/// </summary>
		protected int matIndex;
		/// <summary>
		/// Texture mode parameters.
		/// </summary>
		protected TextureModeParams textureModeParams;

		#region Constructors

		/// <summary>
		/// Create new CSG tree node containing a solid.
		/// </summary>
		/// <param name="parentNode">Parent node. It is optional and can be null.</param>
		protected CsgNodeSolid(CsgTreeNode parentNode)
			: this(parentNode, true) { }

		/// <summary>
		/// Create new CSG tree node containing a solid.
		/// </summary>
		/// <param name="parentNode">Parent node. It is optional and can be null.</param>
		/// <param name="hasParams">If true, node has parameters.</param>
		protected CsgNodeSolid(CsgTreeNode parentNode, bool hasParams)
			: base(parentNode, hasParams)
		{
			// Subclass constructors copy matIndex into their extra face indices, so it holds this
			// value before they run.
			this.matIndex = 0;
		}

		/// <summary>
		/// Create copy of CSG tree node containing a solid.
		/// </summary>
		/// <param name="source">Source node.</param>
		protected CsgNodeSolid(CsgNodeSolid source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			this.matIndex = source.matIndex;
			this.textureModeParams = source.textureModeParams;
		}

		#endregion

		#region Serialization

		/// <summary>
		/// Deserialization constructor.
		/// </summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Streaming context.</param>
		protected CsgNodeSolid(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Only matIndex is read back here. Each subclass deserialization constructor sets
			// textureModeParams itself.
			this.matIndex = info.GetInt32("matIndex");
		}

		/// <summary>
		/// Populates a <see cref="SerializationInfo" /> with the data needed to serialize the target object.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo" /> to populate with data.</param>
		/// <param name="context">The destination (<see cref="StreamingContext" />) for this serialization.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("matIndex", matIndex);
		}

		#endregion

		#region Public properties

		/// <summary>
		/// Material index.
		/// </summary>
		public int MaterialIndex
		{
			get { return matIndex; }
			set { matIndex = value; }
		}

		/// <summary>
		/// Texture mode parameters.
		/// </summary>
		public TextureModeParams TextureModeParams
		{
			get { return textureModeParams; }
		}

		/// <summary>
		/// Type of the primitive.
		/// </summary>
		public PrimitiveType PrimitiveType
		{
			get
			{
				// The result is picked by runtime type. A new primitive subclass that is not
				// listed here reports Complex.
				if (this is CsgNodeBox)
					return PrimitiveType.Box;
				if (this is CsgNodeCone)
					return PrimitiveType.Cone;
				if (this is CsgNodeCylinder)
					return PrimitiveType.Cylinder;
				if (this is CsgNodeSphere)
					return PrimitiveType.Sphere;
				if (this is CsgNodeTorus)
					return PrimitiveType.Torus;
				if (this is CsgNodeWedge)
					return PrimitiveType.Wedge;
				if (this is CsgNodePyramid)
					return PrimitiveType.Pyramid;
				if (this is CsgNodeExtrusion)
					return PrimitiveType.Extrusion;
				if (this is CsgNodeRotation)
					return PrimitiveType.Rotation;
				if (this is CsgNodeSweep)
					return PrimitiveType.Sweep;
				if (this is CsgNodePlane)
					return PrimitiveType.Plane;
				return PrimitiveType.Complex;
			}
		}

		/// <summary>
		/// Depending solid width.
		/// </summary>
		public abstract double SolidWidth { get; set; }

		/// <summary>
		/// Depending solid depth.
		/// </summary>
		public abstract double SolidDepth { get; set; }

		/// <summary>
		/// Depending solid height.
		/// </summary>
		public abstract double SolidHeight { get; set; }

		#endregion

		#region Public methods

		/// <summary>
		/// Copy node parameters to another node.
		/// </summary>
		/// <param name="destNode"> Destination node.</param>
		public abstract void CopyNodeParams(CsgNodeSolid destNode);

		/// <summary>
		/// Read default values of the node from configuration files.
		/// </summary>
		/// <param name="configCategory">Config category.</param>
		public abstract void ReadDefaults(CyConfigCategory configCategory);

		/// <summary>
		/// Write default values of the node to configuration files.
		/// </summary>
		/// <param name="configCategory">Config category.</param>
		public abstract void WriteDefaults(CyConfigCategory configCategory);

		#endregion

		#region Private methods

		/// <summary>
		/// An index is added only if it is absent, so the list stays free of duplicates. Subclasses
		/// add their extra face indices after this one.
		/// </summary>
		internal virtual void CollectUsedMaterialIndices(List<int> indices)
		{
			if (!indices.Contains(matIndex))
				indices.Add(matIndex);
		}

		/// <summary>
		/// Shifts the index past materials already in a list. For example, index 2 with
		/// materialCount 5 becomes 7.
		/// </summary>
		internal virtual void FixMaterialIndices(int materialCount)
		{
			matIndex += materialCount;
		}

		/// <summary>
		/// The two lists are parallel. The position of matIndex in sourceIndices picks its new
		/// value in destIndices. If it is not found, or that position is out of range, the index is
		/// left unchanged.
		/// </summary>
		internal virtual void FixMaterialIndices(List<int> sourceIndices, List<int> destIndices)
		{
			int index = sourceIndices.IndexOf(matIndex);
			if (index >= 0 && index < destIndices.Count)
				matIndex = destIndices[index];
		}

		internal virtual void FixMaterialIndices(int removedIndex, int materialCount)
		{
			matIndex = AdjustMaterialIndex(matIndex, removedIndex, materialCount);
		}

		/// <summary>
		/// Adjust index of the material in the material list after some material removal.
		/// </summary>
		/// <param name="index">Orginal material index.</param>
		/// <param name="removedIndex">Removed material index.</param>
		/// <param name="materialCount">Material count.</param>
		/// <returns>Material index after material removal.</returns>
		protected static int AdjustMaterialIndex(int index, int removedIndex, int materialCount)
		{
			// An index equal to the removed one falls back to 0. Higher indices move down by one,
			// and the result is clamped to 0..materialCount-1. For example, with removedIndex 2
			// and materialCount 4: 2 becomes 0, 3 becomes 2, and 1 stays 1. A materialCount of 0
			// yields -1.
			if (index == removedIndex)
				index = 0;

			if (index > removedIndex)
				index--;

			if (index < 0)
				index = 0;

			if (index >= materialCount)
				index = materialCount - 1;

			return index;
		}

		#endregion
	}
}
