/*
 * Exposes a chart title's Contents as a pass-through string, along with its font and output
 * formatter as wrappers around sub-objects.
 */
namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <para>Provides access to the title properties of the chart.</para>
  /// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_print_ch_titles.htm">general explanation</a>.</para>
  /// </summary>
  public class ListLabelDomPropertyChartTitle : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Reuses the given item's Parent and Handle, so the title wrapper reads the same node.
    /// </summary>
    internal ListLabelDomPropertyChartTitle(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region Contents

    public string Contents
    {
      get
      {
        return GetProperty("Contents");
      }
      set
      {
        SetProperty("Contents", value);
      }
    }
    #endregion

    #region Font
    public ListLabelDomPropertyFontExt Font
    {
      get
      {
        return new ListLabelDomPropertyFontExt(GetObject("Font"));
      }
    }
    #endregion

    #region OutputFormatter
    public ListLabelDomPropertyOutputFormatterBase OutputFormatter
    {
      get
      {
        // The "OutputFormatter" sub-object is first wrapped as the base formatter type and then
        // handed to SafeFormatterCast. The declared return type stays the base class, so a caller
        // needing type-specific properties has to cast the result.
        return ListLabelDomHelper.SafeFormatterCast(new ListLabelDomPropertyOutputFormatterBase(GetObject("OutputFormatter")));
      }
    }
    #endregion

    #endregion    
    #endregion    
  }
}
