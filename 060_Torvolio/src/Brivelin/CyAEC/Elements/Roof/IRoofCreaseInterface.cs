/*
 * Returns fastening lines for a roof crease axis type, and the wind zone string at a 2D position.
 */
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;

namespace Brivelin.CyAEC.Elements.Roof
{
    public interface IRoofCreaseInterface
    {
        Line3List GetFasteningLines(eRoofCreaseAxisType axisType);

        string GetWindZoneUnderPos(Vector2 pos);
    }
}
