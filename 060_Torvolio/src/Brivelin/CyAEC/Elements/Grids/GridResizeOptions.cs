/*
 * Lists five grid resize choices, including FitAll, ResizeAll and ResizeNothing.
 */
namespace Brivelin.CyAEC.Elements.Grids
{
	public enum GridResizeOptions
	{
		ResizeBefor,
		ResizeAfter,
		FitAll,
		ResizeAll,
		ResizeNothing
	}
}
