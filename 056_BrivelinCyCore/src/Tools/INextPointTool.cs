namespace Torvolio.CyCore.Tools
{
	using Torvolio.CyMath;

	/// <summary>
	/// A tool whose next point can also be typed as a distance and an angle from its last point
	/// (<see cref="NextPointOptionsControl"/>).
	/// </summary>
	public interface INextPointTool
	{
		/// <summary>
		/// The distance of the cursor from the last point.
		/// </summary>
		double CurrentDistance { get; }

		/// <summary>
		/// The angle of the line from the last point to the cursor.
		/// </summary>
		double CurrentAngle { get; }

		/// <summary>
		/// The last point given; the typed distance and angle start there (null before the first).
		/// </summary>
		Vector3 PreviousPoint { get; }
	}
}
