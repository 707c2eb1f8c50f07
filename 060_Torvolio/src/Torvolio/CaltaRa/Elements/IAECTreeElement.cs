/*
 * Contract for an element that rebuilds its tree from a sender element and untyped data.
 */
namespace Torvolio.CaltaRa.Elements
{
    public interface IAECTreeElement
    {
        void RebuildTree(AECElement sender, object data);
    }
}
