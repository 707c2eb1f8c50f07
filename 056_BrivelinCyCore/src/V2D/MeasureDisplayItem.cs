using Torvolio.CyMath;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// A measure shown in a front (elevation) view: the distance from <see cref="Start"/> to
	/// <see cref="End"/> (front plane coordinates), its line drawn <see cref="Offset"/> to the left
	/// of the way from start to end.
	/// </summary>
	public class MeasureDisplayItem
	{
		private readonly Vector2 start;
		private readonly Vector2 end;
		private readonly double offset;

		public MeasureDisplayItem(Vector2 start, Vector2 end, double offset)
		{
			this.start = new Vector2(start);
			this.end = new Vector2(end);
			this.offset = offset;
		}

		public Vector2 Start
		{
			get { return this.start; }
		}

		public Vector2 End
		{
			get { return this.end; }
		}

		public double Offset
		{
			get { return this.offset; }
		}
	}
}
