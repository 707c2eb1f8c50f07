/*
 * Gives access to the options of the data line band. KeepTogether passes straight through.
 * Suppress, ForceSumCalculation and ZebraPattern catch LL_UnknownProperty_Exception, so a node
 * lacking them reads as empty or null instead of throwing.
 */
namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <para>Provides access to properties for lines with the inner band type.</para>
  /// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_print_proj_line_concept.htm">general line explanation</a>.</para>
  /// </summary>
  public class ListLabelDomPropertyDataLinesOptions : ListLabelDomItem
  {
    #region methods for internal use

    internal ListLabelDomPropertyDataLinesOptions(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region KeepTogether
    public string KeepTogether
    {
      get
      {
        // No guard here: an unknown-property error from GetProperty propagates to the caller.
        return GetProperty("KeepTogether");
      }
      set
      {
        SetProperty("KeepTogether", value);
      }
    }
    #endregion

    #region Suppress
    public string Suppress
    {
      get
      {
        try
        {
          // Returns an empty string if the property is unknown, so an empty result covers both an
          // unset and an unavailable property.
          return GetProperty("Suppress");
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
          // Writes to an unknown property are swallowed and nothing changes on the node.
          SetProperty("Suppress", value);
        }
        catch (LL_UnknownProperty_Exception)
        {
          // do nothing
        }
      }
    }
    #endregion

    #region ForceSumCalculation
    public string ForceSumCalculation
    {
      get
      {
        try
        {
          return GetProperty("ForceSumCalculation");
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
          SetProperty("ForceSumCalculation", value);
        }
        catch (LL_UnknownProperty_Exception)
        {
          // do nothing
        }
      }
    }
    #endregion

    #region ZebraPattern
    public ListLabelDomPropertyFillingExt ZebraPattern
    {
      get
      {
        try
        {
          // Returns null instead of a wrapper when the zebra pattern sub-object is unknown, so
          // callers must check for null before using it.
          return new ListLabelDomPropertyFillingExt(GetObject("ZebraPattern"));
        }
        catch (LL_UnknownProperty_Exception)
        {
          return null;
        }
      }
    }
    #endregion

    #endregion    
    #endregion    
  }
}
