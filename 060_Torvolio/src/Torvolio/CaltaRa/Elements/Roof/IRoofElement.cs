/*
 * Contract for a roof part bound to a parent RoofCrease: SetParentRoofCrease links the two, and
 * the two callbacks are notified when the parent changes or rebuilds.
 */
using Torvolio.CyCore;
using Torvolio.CyMath;


namespace Torvolio.CaltaRa.Elements.Roof
{
    public interface IRoofElement
    {
        Vector3 RefNormal { get; }
        double Width { get; set; }
        void SetParentRoofCrease(RoofCrease roofCrease) ;
        void OnParentChanged();
        void OnParentRebuilt();
    }
}
