/*
 * Exposes a field's horizontal alignment settings as two string properties. Each is read and
 * written by name through the base item's GetProperty and SetProperty, with no checking or
 * conversion here.
 */
namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <para>Accesses the horizontal alignment properties of the list or label project field.</para>
  /// </summary>
  public class ListLabelDomPropertyAlignmentHorizontal : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Passes the wrapped item's Parent and Handle to the base, so this view addresses the same
    /// node instead of creating a new one.
    /// </summary>
    internal ListLabelDomPropertyAlignmentHorizontal(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region Alignment
    public string Alignment
    {
      get
      {
        return GetProperty("Alignment");
      }
      set
      {
        SetProperty("Alignment", value);
      }
    }
    #endregion

    #region DecimalPosition
    public string DecimalPosition
    {
      get
      {
        return GetProperty("DecimalPosition");
      }
      set
      {
        SetProperty("DecimalPosition", value);
      }
    }
    #endregion

    #endregion    
    #endregion    
  }
}
