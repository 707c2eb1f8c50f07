using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

using Torvolio.CyCore;

using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.L2DMatrix;

namespace Brivelin.PlugIns.PsiTherm.Forms
{
	/// <summary>
	/// Multi-temperature calculation of a detail (L2D room matrix): the rooms are the room numbers
	/// of the detail's boundaries. Calculate sets up the room matrix (every room against every
	/// room), runs the room matrix calculation of the detail and shows the coupling heat flows (W/m) as a
	/// rooms x rooms table.
	/// </summary>
	public class PsiMultiTempSetDialog : Form
	{
		private readonly PsiDetailElement detail;
		private readonly IView view;
		private readonly DataGridView gridMatrix = new DataGridView();

		public PsiMultiTempSetDialog(PsiDetailElement detail, IView view)
		{
			this.detail = detail;
			this.view = view;

			Text = ResourceHelper.GetString("strMultiTempTitle");
			FormBorderStyle = FormBorderStyle.Sizable;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(520, 320);

			gridMatrix.SetBounds(12, 12, 496, 260);
			gridMatrix.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			gridMatrix.AllowUserToAddRows = false;
			gridMatrix.AllowUserToDeleteRows = false;
			gridMatrix.ReadOnly = true;
			gridMatrix.RowHeadersWidth = 80;

			Button btnCalculate = new Button();
			btnCalculate.Text = ResourceHelper.GetString("strMultiTempCalculate");
			btnCalculate.SetBounds(352, 283, 75, 25);
			btnCalculate.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			btnCalculate.Click += OnCalculateClick;
			Button btnClose = new Button();
			btnClose.Text = ResourceHelper.GetString("strClose");
			btnClose.DialogResult = DialogResult.OK;
			btnClose.SetBounds(433, 283, 75, 25);
			btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			CancelButton = btnClose;

			Controls.AddRange(new Control[] { gridMatrix, btnCalculate, btnClose });
			ShowMatrix();
		}

		/// <summary>
		/// The room numbers of the detail's boundaries, each once, in ascending order.
		/// </summary>
		private List<int> GetRoomNumbers()
		{
			List<int> rooms = new List<int>();
			foreach (BoundaryElement boundary in detail.GetBounds(false))
			{
				if (boundary.BoundProps != null && !rooms.Contains(boundary.BoundProps.RoomNumber))
				{
					rooms.Add(boundary.BoundProps.RoomNumber);
				}
			}
			rooms.Sort();
			return rooms;
		}

		/// <summary>
		/// Sets up the room matrix anew (every room with all rooms as neighbours, no results yet)
		/// and runs the calculation that solves one unit load per room and fills the heat flows.
		/// </summary>
		private void OnCalculateClick(object sender, EventArgs e)
		{
			List<int> rooms = GetRoomNumbers();
			L2DRoomMatrix matrix = new L2DRoomMatrix();
			foreach (int room in rooms)
			{
				L2DRoomData roomData = new L2DRoomData(room);
				foreach (int neighbour in rooms)
				{
					roomData.NeigIdList.Add(neighbour);
					roomData.HeatFlowList.Add(0.0);
				}
				matrix.RoomList.Add(roomData);
			}
			detail.PsiProps.RoomMatrix = matrix;

			Cursor = Cursors.WaitCursor;
			try
			{
				detail.PrepareCalculationFVM(view);
			}
			finally
			{
				Cursor = Cursors.Default;
			}
			ShowMatrix();
		}

		/// <summary>
		/// Shows the room matrix of the detail: one row and one column per room, the cells the
		/// coupling heat flows.
		/// </summary>
		private void ShowMatrix()
		{
			gridMatrix.Rows.Clear();
			gridMatrix.Columns.Clear();
			L2DRoomMatrix matrix = detail.PsiProps.RoomMatrix;
			if (matrix == null)
			{
				return;
			}
			foreach (L2DRoomData room in matrix.RoomList)
			{
				gridMatrix.Columns.Add("room" + room.RoomID.ToString(CultureInfo.InvariantCulture), room.RoomID.ToString(CultureInfo.CurrentCulture));
			}
			foreach (L2DRoomData room in matrix.RoomList)
			{
				int row = gridMatrix.Rows.Add();
				gridMatrix.Rows[row].HeaderCell.Value = room.RoomID.ToString(CultureInfo.CurrentCulture);
				for (int i = 0; i < room.HeatFlowList.Count && i < gridMatrix.Columns.Count; i++)
				{
					gridMatrix.Rows[row].Cells[i].Value = room.HeatFlowList[i].ToString("0.0000", CultureInfo.CurrentCulture);
				}
			}
		}
	}
}
