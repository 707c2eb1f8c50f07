/*
 * Gives a fixed factory name and creates scene renderers that are handed this factory.
 */
using Torvolio.CyVisu.Public;

namespace App.Rendering
{
    internal class BaseRendererFactory : IRendererFactory
    {
        public string Name { get { return "BaseRenderer"; } }
        public IRenderer CreateRenderer() { return new SceneRenderer(this); }
    }
}
