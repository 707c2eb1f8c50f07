namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <para>Provides access to the properties that affect the display of the object within its allocated space.</para>
  /// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_print_proj_objects_layout.htm">general explanation</a>.</para>
  /// </summary>
  public class ListLabelDomPropertyDisplay : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Shares the parent and handle of the given item.
    /// </summary>
    internal ListLabelDomPropertyDisplay(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public properties

    #region Scripting properties

    #region OriginalSize
    public string OriginalSize
    {
      get
      {
        // The display properties are plain string pass-throughs, and errors from GetProperty or
        // SetProperty reach the caller.
        return GetProperty("OriginalSize");
      }
      set
      {
        SetProperty("OriginalSize", value);
      }
    }
    #endregion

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

    #region Isotropic
    public string Isotropic
    {
      get
      {
        return GetProperty("Isotropic");
      }
      set
      {
        SetProperty("Isotropic", value);
      }
    }
    #endregion    
    
    #endregion    

    #endregion    
  }
}
