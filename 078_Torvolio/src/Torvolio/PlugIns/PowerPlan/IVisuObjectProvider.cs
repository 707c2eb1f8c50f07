using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.PowerPlan
{
    /// <summary>
    /// An object that holds its own 3D scene node.
    /// </summary>
    public interface IVisuObjectProvider
    {
        ISceneNode GetVisualizationObject();
    }
}
