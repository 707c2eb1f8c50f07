using System.CodeDom;

namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// Provides access to the methods that scripting uses to generate a single- or multi-charts value axis collection.
  /// </summary>
  internal class ListLabelDomPropertyValueAxisPie2DArray : ListLabelDomItem
  {
    #region methods for internal use
    /// <summary>
    /// Shares the parent and handle of the given item.
    /// </summary>
    internal ListLabelDomPropertyValueAxisPie2DArray(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region this
    public ListLabelDomPropertyValueAxisPie2D this[int index]
    {
      get
      {
        // There is no bounds check. Only an unknown-property error becomes null, and any other
        // exception from the base indexer propagates.
        try
        {
          return new ListLabelDomPropertyValueAxisPie2D(base[index]);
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

  /// <summary>
  /// Provides access to the methods that scripting uses to generate a single- or multi-charts value axis collection.
  /// </summary>
  internal class ListLabelDomPropertyValueAxisPie3DArray : ListLabelDomItem
  {
    #region methods for internal use

    internal ListLabelDomPropertyValueAxisPie3DArray(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region this
    public ListLabelDomPropertyValueAxisPie3D this[int index]
    {
      get
      {
        // Same null-on-unknown behaviour as the 2D array.
        try
        {
          return new ListLabelDomPropertyValueAxisPie3D(base[index]);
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
