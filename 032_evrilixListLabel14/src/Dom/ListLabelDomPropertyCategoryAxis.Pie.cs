namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <para>Provides access to the category axis properties "Label", "CoordinateLabel" and "CoordinateLabelPosition" of the pie chart.</para>
  /// <para>"WithCoordinateLabel" temporarily replaces the value of the "WithCoordinateLabel" property for heavy data.</para>
  /// </summary>
  public class ListLabelDomPropertyCategoryAxisPie : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Shares the parent and handle of the given item.
    /// </summary>
    internal ListLabelDomPropertyCategoryAxisPie(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }

    #endregion

    #region public properties

    #region Scripting properties

    #region CoordinateLabelPie

    /// <summary>
    /// Provides access to the coordinate label properties. Coordinate labels are used only in pie charts.
    /// </summary>
    /// <value></value>
    public ListLabelDomPropertyChartLabelPie CoordinateLabelPie
    {
      get
      {
        // Not cached; each read calls GetObject again and returns a new wrapper.
        return new ListLabelDomPropertyChartLabelPie(GetObject("CoordinateLabelPie"));
      }
    }
    #endregion

    #region CoordinateLabelOthers

    /// <summary>
    /// Provides access to the coordinate label properties for the residual value. Coordinate labels are used only in pie charts.
    /// </summary>
    /// <value></value>
    public ListLabelDomPropertyChartLabelCoordinateOthers CoordinateLabelOthers
    {
      get
      {
        return new ListLabelDomPropertyChartLabelCoordinateOthers(GetObject("CoordinateLabelOthers"));
      }
    }
    #endregion

    #region CoordinateLabelPlacement

    public string CoordinateLabelPlacement
    {
      get
      {
        // Unlike the non-pie category axis, none of these pie properties catch unknown-property
        // errors, so a missing name throws to the caller.
        return GetProperty("CoordinateLabelPlacement");
      }
      set
      {
        SetProperty("CoordinateLabelPlacement", value);
      }
    }
    #endregion

    #region MinimumPercentage

    public string MinimumPercentage
    {
      get
      {
        // Passed through as a string with no range check here.
        return GetProperty("MinimumPercentage");
      }
      set
      {
        SetProperty("MinimumPercentage", value);
      }
    }
    #endregion

    #region SamplesForDesigner

    public string SamplesForDesigner
    {
      get
      {
        return GetProperty("SamplesForDesigner");
      }
      set
      {
        SetProperty("SamplesForDesigner", value);
      }
    }
    #endregion

    #region Sorted

    public string Sorted
    {
      get
      {
        return GetProperty("Sorted");
      }
      set
      {
        SetProperty("Sorted", value);
      }
    }
    #endregion

    #region Value

    public string Value
    {
      get
      {
        return GetProperty("Value");
      }
      set
      {
        SetProperty("Value", value);
      }
    }
    #endregion

    #region Filter

    public string Filter
    {
      get
      {
        return GetProperty("Filter");
      }
      set
      {
        SetProperty("Filter", value);
      }
    }
    #endregion    
    #endregion    
      #endregion    
  }
}
