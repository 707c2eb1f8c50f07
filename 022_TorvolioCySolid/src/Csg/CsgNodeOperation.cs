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
	/// Node in a Constructive Solid Geometry tree, representing a boolean operation.
	/// </summary>
	[Serializable]
	public class CsgNodeOperation : CsgTreeNode
	{
		#region Fields
		/// <summary>
		/// Only the operation kind is stored; the operands are the node's leaves.
		/// </summary>
		private BooleanOperation _booleanOperation;
		#endregion

		/// <summary>
		/// Default constructor.
		/// </summary>
		/// <param name="parentNode">Parent node.</param>
		/// <param name="booleanOperation">Boolean operation.</param>
		public CsgNodeOperation(CsgTreeNode parentNode, BooleanOperation booleanOperation) : base(parentNode, false)
		{
			_booleanOperation = booleanOperation;
			// The displayed name follows the operation, so the constructor and the Operation
			// setter both reset it.
			FixOperationName();
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">Source node.</param>
		/// <exception cref="BaseArgumentNullException">source is a null reference.</exception>
		public CsgNodeOperation(CsgNodeOperation source) : base(source)
		{
			if(source == null) // source == null?
				throw new BaseArgumentNullException("source");
			else
			{
				// The copy constructor does not call FixOperationName; the name comes from the
				// base copy.
				_booleanOperation = source._booleanOperation;
			}
		}

		/// <exclude/>
		protected CsgNodeOperation(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			_booleanOperation = (BooleanOperation)info.GetValue("operation", typeof(BooleanOperation));
		}

		/// <summary>
		/// See IClonable interface description.
		/// </summary>
		/// <returns>Cloned object.</returns>
		public override object Clone()
		{
			return new CsgNodeOperation(this);
		}

		/// <summary>
		/// Provides all the information needed to serialize a CsgNodeOperation object.
		/// </summary>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Serialization context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context); // store base class fields
			info.AddValue("operation", _booleanOperation); // store own fields
		}

		/// <summary>
		/// The current type of boolean operation.
		/// </summary>
		public BooleanOperation Operation
		{
			get
			{
				return _booleanOperation;
			}
			set
			{
				// The name is reset only on a real change, so a custom name survives setting the
				// same operation again.
				if(_booleanOperation != value)
				{
					_booleanOperation = value;
					FixOperationName();
				}
			}
		}

		/// <summary>
		/// Computes the node's solid.
		/// </summary>
		/// <returns>Node's solid.</returns>
		public override Solid ComputeSolid(Transform3DList texTransformList)
		{
			// fetch leaf solids
			if(IsLeaf || leaves.Count < 2)
				throw new BaseInvalidOperationException("Missing operands in boolean operation.");
			// All leaves are computed first, also for operations that use only the first two.
			List<Solid> solids = new List<Solid>(leaves.Count);
			foreach(CsgTreeNode node in leaves)
			{	
				solids.Add(node.ComputeSolid(texTransformList));
			}

			// perform boolean operation
			Solid resultSolid = null;
			switch(_booleanOperation)
			{
				case BooleanOperation.Merge:
					// Merge folds every further leaf into the first solid, so it accepts more than
					// two operands.
					for(int i = 1; i < solids.Count; i++)
					{	
						solids[0].Merge(solids[i]);
					}
					resultSolid = solids[0];
					break;

				case BooleanOperation.Union:
					// Union, intersection and difference use only the first two leaves; any more
					// are computed but ignored.
					solids[0].Union(solids[1]);
					resultSolid = solids[0];
					break;

				case BooleanOperation.Intersection:
					solids[0].Intersection(solids[1]);
					resultSolid = solids[0];
					break;

				case BooleanOperation.Difference:
					solids[0].Difference(solids[1]);
					resultSolid = solids[0];
					break;
			}
			// An operation value with no case leaves the result null, and null is returned with no
			// solid info set.
			if(resultSolid == null)
				return null;

			// build transient solid info
			if(IsRoot)
			{
				// collect absolute solid info of leaf nodes
				List<CsgTreeNode> leafNodes = CollectLeafNodes();
				List<CsgSolidInfo> absInfos = new List<CsgSolidInfo>(leafNodes.Count);
				foreach(CsgTreeNode leafNode in leafNodes)
					absInfos.Add(leafNode.SolidInfo);

				// rebuild info for result solid
				solidInfo = new CsgSolidInfo(resultSolid, this);
				solidInfo.RecalcNormals();
				solidInfo.TransformToFinal();
				solidInfo.ComputeFaceParameters(absInfos, texTransformList);
				solidInfo.GetVisualizationObjectInternal();
			}
			else
			{
				// copy result solid's info to node
				solidInfo = new CsgSolidInfo(solids[0], this);
				solidInfo.TransformToFinal();
			}
			
			// transform result solid
			resultSolid.Transform(transformation);
			return resultSolid;
		}

		/// <summary>
		/// Fixes the name of the boolean operation represented by the node.
		/// </summary>
		private void FixOperationName()
		{
			switch(_booleanOperation)
			{
				case BooleanOperation.Merge:
					name = ResourceHelper.GetString("strMerge");
					break;
				case BooleanOperation.Union:
					name = ResourceHelper.GetString("strUnion");
					break;
				case BooleanOperation.Intersection:
					name = ResourceHelper.GetString("strIntersection");
					break;
				case BooleanOperation.Difference:
					name = ResourceHelper.GetString("strDifference");
					break;
			}
		}
	}
}
