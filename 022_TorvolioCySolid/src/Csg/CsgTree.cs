using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// Constructive Solid Geometry tree.
	/// </summary>
	[Serializable]
	public class CsgTree : ICloneable, ISerializable, IDeserializationCallback
	{
		#region Fields
		/// <summary>
		/// Reset to the current version whenever the tree is serialized.
		/// </summary>
		private int _commonVersion = _currentVersion;
		private readonly CsgTreeNode _root;

		/// <summary>
		/// Current version of the CsgTree class.
		/// </summary>
		private const int _currentVersion = 1;
		#endregion

		/// <summary>
		/// Constructor for creating a primitive CSG tree.
		/// </summary>
		/// <param name="primitiveType">Primitive type of solid.</param>
		public CsgTree(PrimitiveType primitiveType)
		{
			switch(primitiveType)
			{
				case PrimitiveType.Box:
					_root = new CsgNodeBox((CsgTreeNode)null);
					break;
				case PrimitiveType.Cone:
					_root = new CsgNodeCone((CsgTreeNode)null);
					break;
				case PrimitiveType.Cylinder:
					_root = new CsgNodeCylinder((CsgTreeNode)null);
					break;
				case PrimitiveType.Sphere:
					_root = new CsgNodeSphere((CsgTreeNode)null);
					break;
				case PrimitiveType.Torus:
					_root = new CsgNodeTorus((CsgTreeNode)null);
					break;
				case PrimitiveType.Wedge:
					_root = new CsgNodeWedge((CsgTreeNode)null);
					break;
				case PrimitiveType.Pyramid:
					_root = new CsgNodePyramid((CsgTreeNode)null);
					break;
				case PrimitiveType.Extrusion:
				case PrimitiveType.Polygon:
					_root = new CsgNodeExtrusion((CsgTreeNode)null);
					break;
				case PrimitiveType.Rotation:
					_root = new CsgNodeRotation((CsgTreeNode)null);
					break;
				case PrimitiveType.Sweep:
					_root = new CsgNodeSweep((CsgTreeNode)null);
					break;
				case PrimitiveType.Plane:
					// The plane primitive is made with flag true, while a split-plane tree passes
					// false.
					_root = new CsgNodePlane(null, true);
					break;
				default:
					throw new BaseNotImplementedException("Chosen primitve not implemented yet.");
			}
		}

		/// <summary>
		/// Constructor for creating a boolean operation CSG tree.
		/// </summary>
		/// <param name="operandOne">First operand.</param>
		/// <param name="operandTwo">Second operand.</param>
		/// <param name="booleanOperation">Boolean operation type.</param>
		public CsgTree(CsgTree operandOne, CsgTree operandTwo, BooleanOperation booleanOperation)
		{
			_root = new CsgNodeOperation(null, booleanOperation);
			// Operands are cloned so the new tree never shares nodes with its source trees.
			_root.Leaves.Add(operandOne._root.Clone() as CsgTreeNode);
			_root.Leaves.Add(operandTwo._root.Clone() as CsgTreeNode);
			// Clones keep their source's parent pointer, so parents are relinked from the new root
			// down.
			_root.SetParent(null);
		}

		/// <summary>
		/// Constructor for creating a merging CSG tree.
		/// </summary>
		/// <param name="subject">First operand.</param>
		/// <param name="operands">The operands to merge with the first one.</param>
		public CsgTree(CsgTree subject, List<CsgTree> operands)
		{
			_root = new CsgNodeOperation(null, BooleanOperation.Merge);
			_root.Leaves.Add(subject._root.Clone() as CsgTreeNode);
			// Merge takes the subject first, then the operands in list order; with an empty list
			// it has one leaf and ComputeSolid throws.
			foreach(CsgTree operand in operands)
			{
				_root.Leaves.Add(operand._root.Clone() as CsgTreeNode);
			}
			_root.SetParent(null);
		}

		/// <summary>
		/// Constructor for creating a split plane CSG tree.
		/// </summary>
		/// <param name="subject">Subject tree.</param>
		/// <param name="splitPlane">Split plane.</param>
		public CsgTree(CsgTree subject, Plane splitPlane)
		{
			_root = new CsgNodePlane(null, false);
			((CsgNodePlane)_root).Plane.CopyValuesFrom(splitPlane);
			_root.Leaves.Add(subject._root.Clone() as CsgTreeNode);
			_root.SetParent(null);
		}

		/// <summary>
		/// Root-node based constructor for loading from scene file or undo memento.
		/// </summary>
		/// <param name="rootNode">Root node to use.</param>
		public CsgTree(CsgTreeNode rootNode)
		{
			// a detached copy of the specified node becomes the root
			_root = rootNode.GetRoot();
			// Clones keep their source's parent pointer, so parents are relinked from the new root
			// down.
			_root.SetParent(null);
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">Source tree.</param>
		/// <exception cref="BaseArgumentNullException">source is a null reference.</exception>
		public CsgTree(CsgTree source)
		{
			if(source == null) // source == null?
				throw new BaseArgumentNullException("source");
			else
			{
				_commonVersion = source._commonVersion;
				// Clones keep the source's parent pointer; SetParent relinks them to this tree.
				_root = source._root.Clone() as CsgTreeNode;
				_root.SetParent(null);
			}
		}

		/// <exclude/>
		protected CsgTree(SerializationInfo info, StreamingContext context)
		{
			_commonVersion = info.GetInt32("version");
			// Child nodes may not be fully restored at this point, so parent links are set in
			// OnDeserialization.
			_root = (CsgTreeNode)info.GetValue("root", typeof(CsgTreeNode));
			// no call to _root.SetParent(null) yet; this will be done later in OnDeserialization
		}

		/// <summary>
		/// See IClonable interface description.
		/// </summary>
		/// <returns>Cloned object.</returns>
		public virtual object Clone()
		{
			return new CsgTree(this);
		}
		
		/// <summary>
		/// Provides all the information needed to serialize a CsgTree object.
		/// </summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Serialization context.</param>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Saving always writes the current version, whatever version was loaded.
			_commonVersion = _currentVersion;
			info.AddValue("version", _commonVersion);
			info.AddValue("root", _root);
		}
		
		/// <summary>
		/// Post-process deserialized properties.
		/// </summary>
		/// <param name="sender">Sending object.</param>
		public void OnDeserialization(object sender)
		{
			// set called now to make _root member complete already
			_root.SetParent(null);
		}

		/// <summary>
		/// Root node of the CSG tree.
		/// </summary>
		public CsgTreeNode Root
		{			
			get
			{
				return _root;
			}			
		}

		/// <summary>
		/// Checks wether the current object could be copied to a given one.
		/// </summary>
		/// <param name="destTree">Destination tree.</param>
		/// <returns>True if copyable, false otherwise.</returns>
		public bool IsCopyableTo(CsgTree destTree)
		{
			// Compares only node types and child layout, not values; CopyValuesTo depends on this
			// match.
			return _root.HasEqualStructure(destTree._root);
		}

		/// <summary>
		/// Copies all parameters to a given tree destination.
		/// </summary>
		/// <param name="destTree">Destination tree.</param>
		public void CopyValuesTo(CsgTree destTree)
		{
			if(destTree == null) // null?
				throw new BaseArgumentNullException("destination");
			else if(destTree == this) // self?
				return;
			else
				_root.CopyValuesTo(destTree._root);
		}
	}
}
