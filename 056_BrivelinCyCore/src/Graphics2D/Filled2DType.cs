namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// The kind of shape a filled 2D object (<see cref="Filled2DProperties"/>) describes.
	/// </summary>
	public enum Filled2DType
	{
		Poly,
		Rectangle,
		Circle,
		Ellipse,
		Pie,
		Triangle,
		Arrow,
		// named by the tools and plug-ins, each its own
		Polygon,
		None,
		Shape,
		Rect,
		Hull,
		FILLED,
		Filled,
		PolygonWithBorder,
		NoFillLineType,
		NoFillFillType,
		NoFillFillAndLineType,
		CENTERED,
		QUADRANGLE,
		OVAL,
		ARC,
		INNER,
		TRIANGLEISOSCELES,
		OutlineAndFilled,
		Polyline
	}
}
