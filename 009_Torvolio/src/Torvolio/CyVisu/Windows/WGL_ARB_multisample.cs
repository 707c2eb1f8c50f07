/*
 * Values equal SampleBuffersExt and SamplesExt, so either enum casts to the same int.
 */
namespace Torvolio.CyVisu.Windows
{
    public enum WGL_ARB_multisample : int
{
	SampleBuffersArb= 0x2041,
	SamplesArb= 0x2042

}
}
