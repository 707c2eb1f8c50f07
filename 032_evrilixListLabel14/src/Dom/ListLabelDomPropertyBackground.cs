/*
 * Wraps a chart's background node. Visible and Rounding are plain string values read and written
 * by name. Filling, Frame and Shadow return typed wrappers around sub-objects fetched with
 * GetObject. These sub-object properties have no setters, so changes go through the returned
 * wrapper.
 */
namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <para>Provides access to the style, frame and background properties of the chart.</para>
  /// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_print_ch_back.htm">general explanation</a>.</para>
  /// </summary>
  public class ListLabelDomPropertyBackground : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Reuses the given item's Parent and Handle, so this object reads and writes that same node.
    /// </summary>
    internal ListLabelDomPropertyBackground(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region Visible

    public string Visible
    {
      get
      {
        return GetProperty("Visible");
      }
      set
      {
        SetProperty("Visible", value);
      }
    }
    #endregion

    #region Filling

    public ListLabelDomPropertyFillingChart Filling
    {
      get
      {
        // A new wrapper is built on every access, so two reads give two distinct instances over
        // the same sub-object.
        return new ListLabelDomPropertyFillingChart(GetObject("Filling"));
      }
    }
    #endregion

    #region Frame

    public ListLabelDomPropertyRectangleFrame Frame
    {
      get
      {
        return new ListLabelDomPropertyRectangleFrame(GetObject("Frame"));
      }
    }
    #endregion

    #region Rounding

    public string Rounding
    {
      get
      {
        return GetProperty("Rounding");
      }
      set
      {
        SetProperty("Rounding", value);
      }
    }
    #endregion

    #region Shadow

    public ListLabelDomPropertyShadow Shadow
    {
      get
      {
        return new ListLabelDomPropertyShadow(GetObject("Shadow"));
      }
    }
    #endregion    
    
    #endregion    

    #endregion    
  }
}
