namespace Torvolio.CaltaRa.Elements.Wall
{
	/// <summary>
	/// Reference line a wall is aligned to; Layer aligns to a wall layer.
	/// </summary>
	public enum CenterlineAdjustmentType
	{
		Axis,
		Outside,
		Inside,
		Layer,
		// The callers name these for the same lines.
		Adhere = Layer, Center = Axis, Inner = Inside, None = Axis, Outer = Outside,
	}
}
