/*
 * Gives access to a list's line definitions grouped by band. Each band collection is built on
 * first access from the named sub-object and cached in a field, so later reads return the same
 * instance. Data lets errors from GetObject escape. Header, GroupHeader, GroupFooter and Footer
 * return null when the lookup throws LL_UnknownProperty_Exception.
 */
namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// Provides scripting access to the defined list lines, e.g. the DataLine, properties. The DataLine properties contain a description of the appearance of each line of the list. Note that by using the Suppress and ForceSumCalculation properties of the Property::StandardLineOptions object you can temporarily prevent calculation and display of line information.
  /// </summary>
  public class ListLabelDomPropertyTableLines : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Takes the Parent and Handle of the given item.
    /// </summary>
    internal ListLabelDomPropertyTableLines(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region Details
    /// <summary>
    /// Cached Data collection; it stays null until the first read of Data and is then kept for the
    /// life of this wrapper.
    /// </summary>
    ListLabelDomCollectionTableLinesData dataLineCollection;
    public ListLabelDomCollectionTableLinesData Data
    {
      get
      {
        if (dataLineCollection == null)
        {
          // Built once, so callers that read Data twice get the same object.
          dataLineCollection = new ListLabelDomCollectionTableLinesData(GetObject("Data"));
        }
        return dataLineCollection;
      }
    }
    #endregion

    #region ColumnHeader
    ListLabelDomCollectionTableLinesHeader headerLineCollection;
    public ListLabelDomCollectionTableLinesHeader Header
    {
      get
      {
        // If GetObject throws for an unknown "Header", the catch returns null and the field stays
        // null, so the next read tries the lookup again.
        try
        {
          if (headerLineCollection == null)
          {
            headerLineCollection = new ListLabelDomCollectionTableLinesHeader(GetObject("Header"));
          }
          return headerLineCollection;
        }
        catch (LL_UnknownProperty_Exception)
        {
          // Callers must check for null, since a node without a "Header" property gives null
          // instead of an empty collection.
          return null;
        }
      }
    }
    #endregion

    #region GroupHeader
    ListLabelDomCollectionTableLinesGroupHeader groupHeaderLineCollection;
    public ListLabelDomCollectionTableLinesGroupHeader GroupHeader
    {
      get
      {
        try
        {
          if (groupHeaderLineCollection == null)
          {
            groupHeaderLineCollection = new ListLabelDomCollectionTableLinesGroupHeader(GetObject("GroupHeader"));
          }
          return groupHeaderLineCollection;
        }
        catch (LL_UnknownProperty_Exception)
        {
          // Same rule as Header: an unknown property gives null, and no result is cached.
          return null;
        }
      }
    }
    #endregion

    #region GroupFooter
    ListLabelDomCollectionTableLinesGroupFooter groupFooterLineCollection;
    public ListLabelDomCollectionTableLinesGroupFooter GroupFooter
    {
      get
      {
        try
        {
          if (groupFooterLineCollection == null)
          {
            groupFooterLineCollection = new ListLabelDomCollectionTableLinesGroupFooter(GetObject("GroupFooter"));
          }
          return groupFooterLineCollection;
        }
        catch (LL_UnknownProperty_Exception)
        {
          return null;
        }
      }
    }
    #endregion

    #region ColumnFooter
    ListLabelDomCollectionTableLinesFooter footerLineCollection;
    public ListLabelDomCollectionTableLinesFooter Footer
    {
      get
      {
        try
        {
          if (footerLineCollection == null)
          {
            footerLineCollection = new ListLabelDomCollectionTableLinesFooter(GetObject("Footer"));
          }
          return footerLineCollection;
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
