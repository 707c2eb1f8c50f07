using System;

namespace DraraLio.FemTopology
{
	/// <summary>
	/// An element of the mesh: its node numbers (1-based, into the coordinate table) and its
	/// material number; the element kinds add their own matrices.
	/// </summary>
	[Serializable]
	public abstract class FemEleBase
	{
		protected int[] nodes;

		protected int matInd;

		protected FemEleBase(int matInd, params int[] nodes)
		{
			this.matInd = matInd;
			this.nodes = nodes;
		}

		public int[] Nodes
		{
			get { return nodes; }
		}

		public int MatInd
		{
			get { return matInd; }
		}
	}
}
