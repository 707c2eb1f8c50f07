/*
 * Declares a flags enumeration whose only member is None, with value zero.
 */
namespace Torvolio.DalbeNia {

    [ System.Flags]
    public enum ViewerToolbarFlags {

        None = 0
    }  
}
