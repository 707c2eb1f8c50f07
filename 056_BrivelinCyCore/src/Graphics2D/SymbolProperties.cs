/*
 * Holds a symbol's placement settings: width, height, angle, the aspect-ratio and keep-width
 * flags, whether scaling applies, and a line and fill that replace those of the symbol's objects.
 * Width and Height raise DimensionsChanged only when they really change, and ApplyScaling derives
 * both from the parent symbol's own bounding box. The parent is read as a BSymbol for the aspect
 * ratio, the empty-fill list and scaling. Serialization is versioned: writing always uses version
 * 2, while reading accepts older data with fewer fields.
 */
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

namespace Torvolio.CyCore.Graphics2D
{
#region SymbolProperties

[System.Serializable]
  public class SymbolProperties : BaseProperties, Torvolio.CyGUI.Base.ICyDialogPageProvider
  {

  #region public SymbolProperties

  /// <summary>
  /// New properties start at version 1, unrotated, with the aspect ratio free and the width kept.
  /// WithScaling starts true from its field initializer.
  /// </summary>
  public SymbolProperties( System.Type baseObjectType, int subType, double width, double height)
    : base( baseObjectType, subType)
  {
    DataVersion = 1;

    _Width = width;
    _Height = height;
    _Angle = 0.0;
    _KeepAspectRatio = false;
    _KeepWidth = true;
  }

  /// <summary>
  /// Every field, including WithScaling, is copied through _CopyValuesTo, which duplicates the line
  /// and fill.
  /// </summary>
  public SymbolProperties(SymbolProperties source)
    :  base( source)
  { 
    if (source == null)
      throw new Torvolio.PrilaZo.BaseArgumentNullException("source");

    source._CopyValuesTo( this);
  }
  #endregion


  #region protected SymbolProperties (deserialization constructor)

  /// <summary>
  /// The base constructor reads DataVersion before these reads. Version 0 data has no aspect flags,
  /// so both stay false, and only version 2 carries line and fill, which otherwise stay null.
  /// WithScaling is not stored, so every loaded object has it true.
  /// </summary>
  protected SymbolProperties( SerializationInfo info, StreamingContext context)
    : base(info, context)
  {
    _Width = info.GetDouble("Width");
    _Height = info.GetDouble("Height");
    _Angle = info.GetDouble("Angle");
    if( DataVersion >= 1)
    {
      _KeepAspectRatio = info.GetBoolean("bAspectRatio");
      _KeepWidth = info.GetBoolean("bKeepWidth");
    }
    // Version 2 adds the line and fill that replace those of the symbol's objects.
    if( DataVersion >= 2)
    {
      _LineProps = (Torvolio.CyGUI.Drawing.LineProperties)info.GetValue("LineProps", typeof(Torvolio.CyGUI.Drawing.LineProperties));
      _FillProps = (Torvolio.CyGUI.Drawing.FillProperties)info.GetValue("FillProps", typeof(Torvolio.CyGUI.Drawing.FillProperties));
    }

  }
  #endregion


  #region public methods

  #region CopyValuesTo

  /// <summary>
  /// Copying onto itself does nothing, and a destination that is not a SymbolProperties is refused
  /// with an exception.
  /// </summary>
  public override void CopyValuesTo( Torvolio.CyGUI.Base.CyDialogData destination)
  {
    if (destination == null)
      throw new Torvolio.PrilaZo.BaseArgumentNullException("destination");

    if (destination == this)
      return;

    SymbolProperties subXY = destination as SymbolProperties;
    if (subXY == null)
      throw new Torvolio.PrilaZo.BaseArgumentException("Es kann nur auf SubXYProperties kopiert werden.");

    _CopyValuesTo(subXY);
  }
  #endregion


  #region AddDialogPages

  /// <summary>
  /// Adds no pages itself: it raises the adding event and then the added event with the same
  /// arguments, so handlers supply the pages. It always reports true.
  /// </summary>
  public bool AddDialogPages( CyDialogPageArgs args)
  {
    AddDialogPagesEventArgs ea = new AddDialogPagesEventArgs(args);
    FireAddingDialogPages( ea);
    FireAddedDialogPages( ea);

    return true;
  }
  #endregion


  #region Clone

  public override object Clone()
  {
    return new SymbolProperties(this);
  }
  #endregion


  #region GetObjectData

  /// <summary>
  /// Always written as version 2 so that the deserialization constructor reads the aspect flags
  /// and the replacing line and fill back.
  /// </summary>
  public override void GetObjectData (SerializationInfo info, StreamingContext context)
  {
    // Set before base.GetObjectData so that the base writes version 2; the live object is also
    // left at version 2.
    DataVersion = 2;
    
    base.GetObjectData(info, context);

    info.AddValue("Width", _Width);
    info.AddValue("Height", _Height);
    info.AddValue("Angle", _Angle);
    info.AddValue("bAspectRatio", _KeepAspectRatio);
    info.AddValue("bKeepWidth", _KeepWidth);
    info.AddValue("LineProps", _LineProps);
    info.AddValue("FillProps", _FillProps);
  }
  #endregion

  #endregion


  #region public properties

  /// <summary>
  /// The line the symbol's objects are drawn with instead of their own; null: their own.
  /// </summary>
  public Torvolio.CyGUI.Drawing.LineProperties LineProps
  {
    get { return _LineProps; }
    set { _LineProps = value; }
  }

  /// <summary>
  /// The fill the symbol's filled objects are drawn with instead of their own; null: their own.
  /// </summary>
  public Torvolio.CyGUI.Drawing.FillProperties FillProps
  {
    get { return _FillProps; }
    set { _FillProps = value; }
  }

  /// <summary>
  /// The positions (in the symbol's object list) of the objects of the symbol these properties
  /// belong to whose fill is empty; none without a symbol.
  /// </summary>
  public System.Collections.Generic.List<int> EmptyFillPropsIndizies
  {
    get
    {
      // A new list is built on every read, so changing it does not touch the symbol. Objects with
      // no fill are not listed: fills of a non-empty style, Empty, null and Empty give [1, 3].
      System.Collections.Generic.List<int> indices = new System.Collections.Generic.List<int>();
      BSymbol symbol = this.Parent as BSymbol;
      if (symbol != null)
      {
        for (int i = 0; i < symbol.V2DObjects.Count; i++)
        {
          Torvolio.CyGUI.Drawing.FillProperties fill = symbol.V2DObjects[i].FillProps;
          if (fill != null && fill.FillStyle == Torvolio.CyGUI.Drawing.FillStyle.Empty)
            indices.Add(i);
        }
      }
      return indices;
    }
  }

  #region Width

  [AssignablePropertyAttribute(typeof(ResourceHelper), "strWidth", AssignablePropertyType.edit)]
  public double Width
  {
    get { return _Width; }
    set
    {
      // Only a change beyond NearEqual's tolerance stores the value and raises DimensionsChanged.
      // Height works the same way; Angle and the flags raise nothing.
      if( !Util.NearEqual(_Width, value))
      {
        _Width = value;
        FireDimensionsChanged();
      }
    }
  }
  #endregion


  #region Height

  [AssignablePropertyAttribute(typeof(ResourceHelper), "strHeight", AssignablePropertyType.edit)]
  public double Height
  {
    get { return _Height; }
    set
    {
      if( !Util.NearEqual(_Height, value))
      {
        _Height = value;
        FireDimensionsChanged();
      }
    }
  }
  #endregion
  

  #region Angle

  [AssignablePropertyAttribute(typeof(ResourceHelper), "strAngle", AssignablePropertyType.edit)]
  public double Angle
  {
    get { return _Angle; }
    set { _Angle = value; }
  }
  #endregion


  [AssignablePropertyAttribute(typeof(ResourceHelper), "strKeepAspectRatio", AssignablePropertyType.edit)]
  public bool KeepAspectRatio
  {
    get { return _KeepAspectRatio; }
    set { _KeepAspectRatio = value; }
  }


  [AssignablePropertyAttribute(typeof(ResourceHelper), "strKeepWidth", AssignablePropertyType.edit)]
  public bool KeepWidth
  {
    get { return _KeepWidth; }
    set { _KeepWidth = value; }
  }

  /// <summary>
  /// Not serialized, so it is true after loading; copies take it over through _CopyValuesTo.
  /// </summary>
  public bool WithScaling
  {
    get { return _WithScaling; }
    set { _WithScaling = value; }
  }


  #region DimensionsChanged

  /// <summary>
  /// Adds and removes handlers without a lock. A new combined delegate is built from the value
  /// read, and CompareExchange stores it only if the field still holds that value; otherwise the
  /// loop repeats with the newer value, so concurrent changes are not lost.
  /// </summary>
  public event System.EventHandler DimensionsChanged
  {
    add
    {
      System.EventHandler handler = _DimensionsChanged;
      System.EventHandler compareHandler;
      do
      {
        compareHandler = handler;
        System.EventHandler newHandler = (System.EventHandler) System.Delegate.Combine(compareHandler, value);
        handler = System.Threading.Interlocked.CompareExchange<System.EventHandler>(ref _DimensionsChanged, newHandler, compareHandler);
      }
      while(handler != compareHandler);
    }
    remove
    {
      System.EventHandler handler = _DimensionsChanged;
      System.EventHandler compareHandler;
      do
      {
        compareHandler = handler;
        System.EventHandler newHandler = (System.EventHandler) System.Delegate.Remove(compareHandler, value);
        handler = System.Threading.Interlocked.CompareExchange<System.EventHandler>(ref _DimensionsChanged, newHandler, compareHandler);
      }
      while(handler != compareHandler);
    }
  }
  #endregion


  #region GetSymbolAspectRatio

  /// <summary>
  /// Width over height of the parent symbol's 2D content, e.g. a 40 x 20 box gives 2.0. Falls back
  /// to 1.0 when there is no parent symbol, no content, an empty box or a box of zero height.
  /// </summary>
  public double GetSymbolAspectRatio()
  {
    BSymbol symbol = Parent as BSymbol;
    if( symbol != null)
    {
      if( symbol.V2DObjects != null)
      {
        V2D.V2DBoundingBox vbox = symbol.V2DObjects.GetBoundingBox();
        if( !vbox.IsEmpty && vbox.Height != 0.0)
        {
          return vbox.Width / vbox.Height;
        }
      }
    }

    return 1.0;
  }
  #endregion


  #endregion


  #region public methods

  /// <summary>
  /// Scales relative to the symbol's own content size, not to the current Width and Height. With a
  /// 40 x 20 box, scaleX 2 and scaleY 0.5 give Width 80 and Height 10 and clear KeepAspectRatio,
  /// while equal scales set it. Without a parent symbol, content or a non-empty box, nothing
  /// changes. Unlike the setters, it raises DimensionsChanged on every applied call and then asks
  /// the dialog to refresh.
  /// </summary>
  public void ApplyScaling( double scaleX, double scaleY)
  {
    BSymbol symbol = Parent as BSymbol;
    if( symbol != null)
    {
      if( symbol.V2DObjects != null)
      {
        V2D.V2DBoundingBox vbox = symbol.V2DObjects.GetBoundingBox();
        if( !vbox.IsEmpty)
        {
          _Width = scaleX * vbox.Width;
          _Height = scaleY * vbox.Height;
          _KeepAspectRatio = Util.NearEqual(scaleX, scaleY);

          FireDimensionsChanged();
          FireUpdateDialog(null);
        }
      }
    }
  }
  #endregion


  #region protected methods

  /************************************************************************/
  /*** RAISING EVENTS *****************************************************/
  /************************************************************************/
  #region FireDimensionsChanged
  protected void FireDimensionsChanged()
  {
    // Reads the field once into a local, so a handler removed meanwhile on another thread cannot
    // leave the call with null.
    System.EventHandler handler = _DimensionsChanged;
    if( handler != null)
      handler(this, System.EventArgs.Empty);
  }

  /// <summary>
  /// Line and fill are duplicated so that source and destination can be edited independently; null
  /// stays null. Event handlers are not copied.
  /// </summary>
  private void _CopyValuesTo( SymbolProperties dest)
  {
    dest._Width = _Width;
    dest._Height = _Height;
    dest._Angle = _Angle;
    dest._KeepAspectRatio = _KeepAspectRatio;
    dest._KeepWidth = _KeepWidth;
    dest._WithScaling = _WithScaling;
    dest._LineProps = _LineProps != null ? new Torvolio.CyGUI.Drawing.LineProperties(_LineProps) : null;
    dest._FillProps = _FillProps != null ? (Torvolio.CyGUI.Drawing.FillProperties)_FillProps.Clone() : null;
  }
  #endregion
  /************************************************************************/
  #endregion
  private System.EventHandler _DimensionsChanged;

#region fields
  private double _Width;
  private double _Height;
  private double _Angle;
  private bool _KeepAspectRatio;
  private bool _KeepWidth;

  private bool _WithScaling = true;
  private Torvolio.CyGUI.Drawing.LineProperties _LineProps;
  private Torvolio.CyGUI.Drawing.FillProperties _FillProps;
#endregion

}// class SymbolProperties
  // ************************************************************************
#endregion
} // namespace
