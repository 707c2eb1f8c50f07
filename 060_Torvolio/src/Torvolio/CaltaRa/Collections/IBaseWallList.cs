/*
 * Declares Copy on the BaseWall list interface, returning a BaseWallList.
 */
namespace Torvolio.CaltaRa.Collections
{
    public partial interface IBaseWallList: IBaseWallCollection
    {
        BaseWallList Copy();
    }
}
