using System.Collections.Generic;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Tools.MultiSelection;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// Moves the dimension lines of the selected measures: a measure keeps its measured points
	/// and only changes its distance from them (<see cref="BMeasure.MoveDistance"/>); other
	/// selected objects are moved as by <see cref="ToolMove"/>.
	/// </summary>
	public class ToolMoveMeasure : ToolMove
	{
		public ToolMoveMeasure(Document doc, BFoil foil)
			: base(doc, foil, ToolMoveFlags.None)
		{
		}

		protected override void MoveSelectedObjects(Vector3 lastPos, bool undo = true)
		{
			if (Util.NearZero(this.translation.LengthSquared))
			{
				return;
			}

			List<MultiSelectionModification> others = new List<MultiSelectionModification>();
			foreach (MultiSelectionModification modification in this.transformableObjects)
			{
				BMeasure measure = modification.TransformableObject as BMeasure;
				if (measure != null)
				{
					measure.MoveDistance(this.translation - lastPos);
				}
				else
				{
					others.Add(modification);
				}
			}

			if (others.Count == 0)
			{
				return;
			}
			List<MultiSelectionModification> all = this.transformableObjects;
			this.transformableObjects = others;
			try
			{
				base.MoveSelectedObjects(lastPos, undo);
			}
			finally
			{
				this.transformableObjects = all;
			}
		}
	}
}
