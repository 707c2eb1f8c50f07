namespace evrilix.ListLabel14.Dom
{
  /// <summary>
  /// <para>Provides access to the property values used to define a row-relative, reserved free space area.</para>
  /// <para>Please see also the <a href="ms-help://IDH_ListLabelWin/ListLabelIndex/mnl_print_proj_list_relative_reserved_space.htm">general explanation</a>.</para>
  /// </summary>
  public class ListLabelDomPropertyReservedSpace : ListLabelDomItem
  {
    #region methods for internal use

    /// <summary>
    /// Shares the parent and handle of the given item.
    /// </summary>
    internal ListLabelDomPropertyReservedSpace(ListLabelDomItem item)
      : base(item.Parent, item.Handle)
    {
    }
    #endregion

    #region public methods

    #region Set
    /// <summary>
    /// Sets all properties.
    /// </summary>
    /// <param name="left">the left position in pixel</param>
    /// <param name="top">the top position in pixel</param>
    /// <param name="right">the width in pixel</param>
    /// <param name="bottom">the height in pixel</param>
    /// <example>
    /// <code>
    /// ListLabel List1 = new ListLabel();
    /// List1.PrintStart(this);
    /// List1.DetailLines.ReservedSpaceAbove.Set(50, 10, 20, 200);
    /// List1.PrintExit();
    /// </code>
    /// </example>
    public void Set(int left, int top, int right, int bottom)
    {
      // Writes four separate properties in the order Left, Top, Right, Bottom. If one write
      // throws, the earlier ones stay set. For example, Set(50, 10, 20, 200) writes "50", "10",
      // "20" and "200".
      Left = left.ToString();
      Top = top.ToString();
      Right = right.ToString();
      Bottom = bottom.ToString();
    }
    #endregion

    #endregion

    #region public properties

    #region Scripting properties

    #region Left
    /// <summary>
    /// <para>Gets or sets the left position (in px)for the reserved space in the line.</para>
    /// </summary>
    public string Left
    {
      get
      {
        // The value is stored as a string. Set is the only typed entry point, and these setters
        // accept any text.
        return GetProperty("Left");
      }
      set
      {
        SetProperty("Left", value);
      }
    }
    #endregion

    #region Top
    /// <summary>
    /// <para>Gets or sets the top position (in px)for the reserved space in the line.</para>
    /// </summary>
    public string Top
    {
      get
      {
        return GetProperty("Top");
      }
      set
      {
        SetProperty("Top", value);
      }
    }
    #endregion

    #region Right
    /// <summary>
    /// <para>Gets or sets the right position (in px)for the reserved space in the line.</para>
    /// </summary>
    public string Right
    {
      get
      {
        return GetProperty("Right");
      }
      set
      {
        SetProperty("Right", value);
      }
    }
    #endregion

    #region Bottom
    /// <summary>
    /// <para>Gets or sets the bottom position (in px)for the reserved space in the line.</para>
    /// </summary>
    public string Bottom
    {
      get
      {
        return GetProperty("Bottom");
      }
      set
      {
        SetProperty("Bottom", value);
      }
    }
    #endregion

    #endregion    
    #endregion    
  }
}
