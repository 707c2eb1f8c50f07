namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <para>Permits access to the column properties for the body area of the list.</para>
  /// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_print_proj_page_columns.htm">general page column property explanation</a>.</para>
  /// </summary>
  public class ListLabelDomPropertyDefaultColumns : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Exposes only Count and Distance. ListLabelDomPropertyColumns below has the same two plus the
    /// column break properties.
    /// </summary>
    internal ListLabelDomPropertyDefaultColumns(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region Count
    public string Count
    {
      get
      {
        // Stored as a string; there is no numeric check or range check here.
        return GetProperty("Count");
      }
      set
      {
        SetProperty("Count", value);
      }
    }
    #endregion

    #region Distance
    public string Distance
    {
      get
      {
        return GetProperty("Distance");
      }
      set
      {
        SetProperty("Distance", value);
      }
    }
    #endregion    
    #endregion  
      #endregion    
  }

  /// <summary>
  /// <para>Permits access to the column properties for the body area of the list.</para>
  /// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_print_proj_page_columns.htm">general page column property explanation</a>.</para>
  /// </summary>
  public class ListLabelDomPropertyColumns : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Shares the parent and handle of the given item. Unlike the guarded line properties, none of
    /// these properties catch unknown-property errors.
    /// </summary>
    internal ListLabelDomPropertyColumns(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region Count
    public string Count
    {
      get
      {
        return GetProperty("Count");
      }
      set
      {
        SetProperty("Count", value);
      }
    }
    #endregion

    #region Distance
    public string Distance
    {
      get
      {
        return GetProperty("Distance");
      }
      set
      {
        SetProperty("Distance", value);
      }
    }
    #endregion

    #region ColumnBreakCondition
    public string ColumnBreakCondition
    {
      get
      {
        // Passed through as a string with no evaluation here.
        return GetProperty("ColumnBreakCondition");
      }
      set
      {
        SetProperty("ColumnBreakCondition", value);
      }
    }
    #endregion

    #region ColumnBreakBefore
    public string ColumnBreakBefore
    {
      get
      {
        return GetProperty("ColumnBreakBefore");
      }
      set
      {
        SetProperty("ColumnBreakBefore", value);
      }
    }
    #endregion    

    #endregion    
    #endregion    
  }
}
