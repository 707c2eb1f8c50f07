/*
 * Keeps a countX by countY grid of BBox3 panel boxes and lets callers place a box into one cell.
 * The grid size is fixed at construction.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.PlugIns.RoofConstruction.RoofPanels
{
	public class PanelMatrixState
	{
		private readonly BBox3[,] arrPanelBBox;

		public PanelMatrixState(int countX, int countY)
		{
			arrPanelBBox = new BBox3[countX, countY];
		}

		internal bool this[int i, int j] { get{return true;}}

		internal void SetPanel(int xIndex, int yIndex, BBox3 panel)
		{
			// Indices outside either axis are dropped silently, with no exception.
			if (xIndex < 0 || xIndex >= arrPanelBBox.GetLength(0))
				return;

			if (yIndex < 0 || yIndex >= arrPanelBBox.GetLength(1))
				return;

			// The box is stored with its Tag cleared.
			panel.Tag = null;
			arrPanelBBox[xIndex, yIndex] = panel;
		}

		internal void SubstractPanel(Vector3 location, Poly3List lines)
		{
			int countX = arrPanelBBox.GetLength(0);
			int countY = arrPanelBBox.GetLength(1);

			for(int i = 0; i < countX; i++)
				for (int j = 0; j < countY; j++)
				{
				}
		}
	}
}
