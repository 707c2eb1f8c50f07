namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// The triangles <see cref="ToolTriangle"/> makes: isosceles (base and height point) or
	/// equilateral (base only).
	/// </summary>
	public enum TriangleType
	{
		ISOCELES,
		EQUILATERAL
	}
}
