/*
 * Groups the per-band line options of a list. Each property fetches the named sub-object (Footer,
 * GroupFooter, GroupHeader, Data) with GetObject and wraps it in the matching options type.
 */
namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <para>Provides access to properties for the various line bands.</para>
  /// </summary>
  public class ListLabelDomPropertyLineOptions : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Builds from the given item's Parent and Handle, addressing the same node.
    /// </summary>
    internal ListLabelDomPropertyLineOptions(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region Footer
    public ListLabelDomPropertyFooterLinesOptions Footer
    {
      get
      {
        // Nothing is cached: every read creates a new wrapper over the sub-object, and any error
        // from GetObject reaches the caller.
        return new ListLabelDomPropertyFooterLinesOptions(GetObject("Footer"));
      }
    }
    #endregion

    #region GroupFooter
    public ListLabelDomPropertyGroupFooterLinesOptions GroupFooter
    {
      get
      {
        return new ListLabelDomPropertyGroupFooterLinesOptions(GetObject("GroupFooter"));
      }
    }
    #endregion

    #region GroupHeader
    public ListLabelDomPropertyGroupHeaderLinesOptions GroupHeader
    {
      get
      {
        return new ListLabelDomPropertyGroupHeaderLinesOptions(GetObject("GroupHeader"));
      }
    }
    #endregion

    #region Data
    public ListLabelDomPropertyDataLinesOptions Data
    {
      get
      {
        return new ListLabelDomPropertyDataLinesOptions(GetObject("Data"));
      }
    }
    #endregion

    #endregion    

    #endregion
  }
}
