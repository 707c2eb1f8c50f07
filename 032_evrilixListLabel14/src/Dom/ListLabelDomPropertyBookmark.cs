/*
 * Exposes a bookmark's Level and Text as strings. Each is passed by name to GetProperty and
 * SetProperty on the underlying node, and values are neither checked nor converted here.
 */
namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <para>Permits access to bookmark properties.</para>
  /// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_print_proj_bookmark.htm">general bookmark explanation</a>.</para>
  /// </summary>
  public class ListLabelDomPropertyBookmark : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Takes the Parent and Handle of the given item, so it views the same node under the bookmark
    /// type.
    /// </summary>
    internal ListLabelDomPropertyBookmark(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region Level
    public string Level
    {
      get
      {
        return GetProperty("Level");
      }
      set
      {
        SetProperty("Level", value);
      }
    }
    #endregion

    #region Text
    public string Text
    {
      get
      {
        return GetProperty("Text");
      }
      set
      {
        SetProperty("Text", value);
      }
    }
    #endregion    
    
    #endregion    

    #endregion    
  }
}
