/*
 * Reports the factory name "RendererImage" and creates a RayTracingRenderer that is handed this
 * factory instance.
 */
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;

namespace App.Rendering
{
    //! \brief Factory for the image renderer
    internal class RendererImageFactory : IRendererFactory
    {
        public string Name
        {
            get { return "RendererImage"; }
        }

        public IRenderer CreateRenderer()
        {
            return new RayTracingRenderer( this );
        }
    }
}
