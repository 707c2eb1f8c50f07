namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// The view map of a front (elevation) view (<see cref="ViewManFrontView"/>): objects that
	/// draw differently there than in the plan ask for it.
	/// </summary>
	public class FrontViewMap2D : ViewMap2D
	{
		public FrontViewMap2D(IView view, ViewManFrontView viewMan)
			: base(view, viewMan)
		{
		}
	}
}
