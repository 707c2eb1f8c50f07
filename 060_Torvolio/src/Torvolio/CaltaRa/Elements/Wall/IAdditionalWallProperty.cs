
/*
 * Extra wall property contract: Compute's clip flag defaults to false, and AfterWallClipped is a
 * second hook.
 */
namespace Torvolio.CaltaRa.Elements.Wall
{
	public interface IAdditionalWallProperty
	{
		void Compute(bool clip = false);

		void AfterWallClipped();
	}
}
