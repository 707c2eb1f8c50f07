using System;
using System.Collections.Generic;

namespace Brivelin.PlugIns.PsiTherm.L2DMatrix
{
	/// <summary>
	/// The rooms of a multi-temperature (L2D matrix) calculation: one entry per room with its
	/// neighbours and, after the calculation, the coupling heat flows to each of them.
	/// </summary>
	[Serializable]
	public class L2DRoomMatrix
	{
		private List<L2DRoomData> roomList = new List<L2DRoomData>();

		public List<L2DRoomData> RoomList
		{
			get { return roomList; }
		}

		/// <summary>
		/// True while no room holds a heat flow result (a flow other than 0).
		/// </summary>
		public bool IsEmptyHeatflow
		{
			get
			{
				foreach (L2DRoomData room in roomList)
				{
					foreach (double flow in room.HeatFlowList)
					{
						if (flow != 0.0)
						{
							return false;
						}
					}
				}
				return true;
			}
		}

		/// <summary>
		/// Drops the results of all rooms (heat flows and temperature plots); the rooms and their
		/// neighbours stay.
		/// </summary>
		public void ClearHeatFlows()
		{
			foreach (L2DRoomData room in roomList)
			{
				room.HeatFlowList.Clear();
				room.FemPlot = null;
			}
		}
	}
}
