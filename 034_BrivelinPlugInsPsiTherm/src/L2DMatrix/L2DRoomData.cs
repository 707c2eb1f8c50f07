using System;
using System.Collections.Generic;
using DraraLio.Fem2DHeat.Plot;

namespace Brivelin.PlugIns.PsiTherm.L2DMatrix
{
	/// <summary>
	/// One room of the L2D matrix: its id, the ids of its neighbour rooms and, per neighbour, the
	/// heat flow (W/m) that a unit temperature in this room drives to it.
	/// </summary>
	[Serializable]
	public class L2DRoomData
	{
		private int roomID;
		private List<int> neigIdList = new List<int>();
		private List<double> heatFlowList = new List<double>();
		[NonSerialized]
		private PlotElementList femPlot;

		public L2DRoomData(int roomID)
		{
			this.roomID = roomID;
		}

		public int RoomID
		{
			get { return roomID; }
		}

		public List<int> NeigIdList
		{
			get { return neigIdList; }
		}

		public List<double> HeatFlowList
		{
			get { return heatFlowList; }
		}

		/// <summary>
		/// Temperature field of this room's unit-load solution.
		/// </summary>
		public PlotElementList FemPlot
		{
			get { return femPlot; }
			set { femPlot = value; }
		}
	}
}
