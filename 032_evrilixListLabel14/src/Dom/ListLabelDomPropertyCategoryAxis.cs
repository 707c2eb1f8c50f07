/*
 * Presents a chart's category axis node. Label and coordinate label settings, and the Rows
 * collection, come back as fresh wrappers around sub-objects from GetObject.
 * CoordinateLabelPlacement and SourceMode pass straight through and let any lookup error escape.
 * SamplesForDesigner, Sorted, Filter and Value catch LL_UnknownProperty_Exception: they read as an
 * empty string and ignore writes when the node lacks that property.
 */
namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <Para>Provides access to the category axis properties in X/Y and other charts.</para>
  /// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_print_ch_category.htm">general explanation</a>.</para>
  /// </summary>
  public class ListLabelDomPropertyCategoryAxis : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Shares the wrapped item's Parent and Handle instead of creating a node.
    /// </summary>
    internal ListLabelDomPropertyCategoryAxis(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region CoordinateLabel

    /// <summary>
    /// Provides access to the coordinate label properties. Coordinate labels are used for all chart types except pie charts.
    /// </summary>
    /// <value></value>
    public ListLabelDomPropertyChartLabelCoordinate CoordinateLabel
    {
      get
      {
        // Each read builds a new wrapper over the "CoordinateLabel" sub-object; nothing is cached.
        return new ListLabelDomPropertyChartLabelCoordinate(GetObject("CoordinateLabel"));
      }
    }
    #endregion

    #region Label

    public ListLabelDomPropertyChartLabel Label
    {
      get
      {
        return new ListLabelDomPropertyChartLabel(GetObject("Label"));
      }
    }
    #endregion

    #region CoordinateLabelPlacement
    public string CoordinateLabelPlacement
    {
      get
      {
        return GetProperty("CoordinateLabelPlacement");
      }
      set
      {
        SetProperty("CoordinateLabelPlacement", value);
      }
    }
    #endregion

    #region SamplesForDesigner

    public string SamplesForDesigner
    {
      get
      {
        // An axis without this property reads as an empty string, so a caller cannot tell a
        // missing property from an empty value.
        try
        {
          return GetProperty("SamplesForDesigner");
        }
        catch (LL_UnknownProperty_Exception)
        {
          return string.Empty;
        }
      }
      set
      {
        // The write is silently dropped when the property is unknown, so a later read still
        // returns an empty string.
        try
        {
          SetProperty("SamplesForDesigner", value);
        }
        catch (LL_UnknownProperty_Exception)
        {
        }
      }
    }
    #endregion

    #region Sorted

    public string Sorted
    {
      get
      {
        try
        {
          return GetProperty("Sorted");
        }
        catch (LL_UnknownProperty_Exception)
        {
          return string.Empty;
        }
      }
      set
      {
        try
        {
          SetProperty("Sorted", value);
        }
        catch (LL_UnknownProperty_Exception)
        {
        }
      }
    }
    #endregion

    #region SourceMode

    public string SourceMode
    {
      get
      {
        // Unlike the guarded properties, an unknown-property failure here reaches the caller.
        return GetProperty("SourceMode");
      }
      set
      {
        SetProperty("SourceMode", value);
      }
    }
    #endregion

    #region Rows

    public ListLabelDomCollectionChartRows Rows
    {
      get
      {
        // A fresh collection wrapper over the "Rows" sub-object is returned on each access.
        return new ListLabelDomCollectionChartRows(GetObject("Rows"));
      }
    }
    #endregion

    #region Filter
    public string Filter
    {
      get
      {
        // A node lacking "Filter" reads as an empty string, the same tolerant pattern as
        // SamplesForDesigner.
        try
        {
          return GetProperty("Filter");
        }
        catch (LL_UnknownProperty_Exception)
        {
          return string.Empty;
        }
      }
      set
      {
        try
        {
          SetProperty("Filter", value);
        }
        catch (LL_UnknownProperty_Exception)
        {
          // do nothing
        }
      }
    }
    #endregion

    #region Value
    public string Value
    {
      get
      {
        // Value follows the same rule: it is empty on read and a no-op on write if the node has no
        // such property.
        try
        {
          return GetProperty("Value");
        }
        catch (LL_UnknownProperty_Exception)
        {
          return string.Empty;
        }
      }
      set
      {
        try
        {
          SetProperty("Value", value);
        }
        catch (LL_UnknownProperty_Exception)
        {
          // do nothing
        }
      }
    }
    #endregion

    #endregion    
    #endregion    
  }
}
