/*
 * Delegate type for handlers receiving render progress through RenderProgressEventArgs.
 */
namespace Torvolio.CyVisu.Public
{
    public delegate void ProgressEventFunc(object sender, RenderProgressEventArgs e);

}
