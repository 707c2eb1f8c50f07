using Torvolio.CyMath;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// A 2D drawing element (line, polyline, multi line...) that can be rotated in the view plane.
	/// </summary>
	public interface IGrapics2DElement
	{
		void RotateInViewPlane(Vector3 center, double angle);
	}
}
