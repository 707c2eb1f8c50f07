namespace Torvolio.PlugIns.PlanComposition.PlanChild
{
	/// <summary>
	/// A foil that lies in a plane of its own (its working plane), as the view of a plan child does.
	/// </summary>
	public interface IFoilPlane
	{
	}
}
