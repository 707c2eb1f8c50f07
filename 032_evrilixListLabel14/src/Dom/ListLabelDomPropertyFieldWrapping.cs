namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <para>Provides access to the properties used to define the appearance of a multi-line list or label project field.</para>
  /// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_print_proj_field_multiline.htm">general multi-line field explanation</a>.</para>
  /// </summary>
  public class ListLabelDomPropertyFieldWrapping : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Shares the parent and handle of the given item.
    /// </summary>
    internal ListLabelDomPropertyFieldWrapping(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region Line
    public string Line
    {
      get
      {
        // None of the wrapping properties guard against unknown names, so a failing GetProperty or
        // SetProperty throws to the caller.
        return GetProperty("Line");
      }
      set
      {
        SetProperty("Line", value);
      }
    }
    #endregion

    #region Force
    public string Force
    {
      get
      {
        return GetProperty("Force");
      }
      set
      {
        SetProperty("Force", value);
      }
    }
    #endregion

    #region FlowControl
    public string FlowControl
    {
      get
      {
        return GetProperty("FlowControl");
      }
      set
      {
        SetProperty("FlowControl", value);
      }
    }
    #endregion

    #endregion    
    
    #endregion    
  }
}
