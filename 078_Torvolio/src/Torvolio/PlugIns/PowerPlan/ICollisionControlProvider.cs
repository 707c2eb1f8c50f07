using Torvolio.CyMath.Geo2D;

namespace Torvolio.PlugIns.PowerPlan
{
    /// <summary>
    /// An object that others placed beside it must not overlap: it gives its 2D hit polygon.
    /// </summary>
    public interface ICollisionControlProvider
    {
        Poly2 Contour { get; }
    }
}
