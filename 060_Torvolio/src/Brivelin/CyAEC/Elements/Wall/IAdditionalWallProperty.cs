/*
 * Contract for extra wall properties: Compute, with clip defaulting to false, and a hook that runs
 * after the wall is clipped.
 */
namespace Brivelin.CyAEC.Elements.Wall
{
	public interface IAdditionalWallProperty
	{
		void Compute(bool clip = false);

		void AfterWallClipped();
	}
}
