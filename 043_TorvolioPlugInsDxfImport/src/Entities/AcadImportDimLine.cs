using System;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;

using TeighaX;
using Form = System.Windows.Forms.Form;

namespace Torvolio.PlugIns.DxfImport.Entities
{
  /// <summary>
  /// An import entity class for AutoTORVOLIO(r) - Entities of type 'IAcadDimRotated' or 'IAcadDimAligned'.
  /// </summary>
  [Serializable]
  public class AcadImportDimLine : AcadImportEntity, IMultiObjectEntity
  {
    #region Private members
    // ---------------------------------------------------------

    /// <summary>
    /// Determines, whether the specified internal <see cref="Torvolio.CyCore.Measurement.BMeasureLine"/> is
    /// an aligned or a rotated measure line.
    /// </summary>
    private bool ctorIsAligned;

    /// <summary>
    /// Stores the internal definition point 1.
    /// </summary>
    private readonly Vector3 p1;

    /// <summary>
    /// Stores the internal definition point 2.
    /// </summary>
    private readonly Vector3 p2;

    /// <summary>
    /// Stores the internal position
    /// </summary>
    private readonly Vector3 pos;

    /// <summary>
    /// Stores the margin style.
    /// </summary>
    private MarginStyle marginStyle;

    /// <summary>
    /// Determines, if the margin shows a filled arrow head.
    /// </summary>
    private bool marginFilled;

    /// <summary>
    /// Stores the length of the margin arrow head.
    /// </summary>
    private double marginLength;

    /// <summary>
    /// Stores the length to extend the 'dimension line'.
    /// </summary>
    private double dimLineExtend;

    /// <summary>
    /// Stores the length to extend the 'extension line'.
    /// </summary>
    private double extLineExtend;

    /// <summary>
    /// Stores the length to offset of the 'extension line'.
    /// </summary>
    private double extLineOffset;

    ///<summary>
    /// Stores the suppress whether to suppress the extension line.
    ///</summary>
    private Boolean extLineSupressed;

    /// <summary>
    /// Stores the visual line properties.
    /// </summary>
    private LineProperties props;

    /// <summary>
    /// Stores the visual text properties.
    /// </summary>
    private readonly TextData textData;

    /// <summary>
    /// Stores the non-scaled text to display.
    /// </summary>
    private string text;

    /// <summary>
    /// Stores the font to use.
    /// </summary>
    private System.Drawing.Font font;

    /// <summary>
    /// Stores the non-scaled world text height.
    /// </summary>
    private double worldHeight;

    /// <summary>
    /// Stores the text-width of the "worldHeight".
    /// </summary>
    private double worldWidth;

    /// <summary>
    /// Determines whether the object was Disposed.
    /// </summary>
    private bool isDisposed;
    // ---------------------------------------------------------
    #endregion Private members

    #region Construction/Destruction
    // ---------------------------------------------------------

    /// <summary>
    /// Creates a new instance of the <see cref="AcadImportDimLine"/> class.
    /// </summary>
    /// <param name="entity">A valid instance of a class implementing the <see cref="IAcadEntity"/> interface.</param>
    /// <param name="color">The color to use during image-import.</param>
    /// <param name="scaling">An existing import scaling.</param>
    public AcadImportDimLine( IAcadEntity entity, System.Drawing.Color color, double scaling )
      : base( entity )
    {
      // These defaults stay in effect if init fails; the points keep their initial values and the
      // measured text is then built from them.
      p1 = new Vector3();
      p2 = new Vector3();
      pos = new Vector3();
      marginStyle = MarginStyle.ArrowRight;
      marginFilled = false;
      marginLength = 0.2;
      dimLineExtend = 0.1;
      extLineExtend = 0.1;
      extLineOffset = 0.2;
      extLineSupressed = true;
      props = new LineProperties();
      textData = new TextData();
      textData.HAlign = HAlignment.Center;
      textData.VAlign = VAlignment.Middle;
      props.LineColor = color;
      textData.Color = color;
      worldHeight = 0.1;
      worldWidth = 0.1;
      // A failure in init is logged, not rethrown, so construction always finishes with whatever
      // init filled in before the failure.
      try
      {
        init( entity, scaling );
      }
      catch ( Exception ex )
      {
        Logging.Log( this, ex );
      }
      // Points are scaled here, after init, while init scales the lengths itself, so each value is
      // multiplied exactly once. Example: scaling 10 turns a span of 2.5 into 25.
      p1.Scale( scaling, scaling, scaling );
      p2.Scale( scaling, scaling, scaling );
      pos.Scale( scaling, scaling, scaling );
      // The displayed text is the scaled span between p1 and p2, not any text stored in the
      // drawing's dimension.
      double d = p1.GetDistanceTo( p2 );
      try
      {
        // Any failure while reading the unit settings or formatting falls back to two decimals in
        // the current culture, e.g. 25 becomes "25.00".
        Unit unit = Application.Settings.Unit.Units[ 1 ];
        text = unit.FormatValue( d, false );
      }
      catch ( Exception ex )
      {
        Logging.Log( this, ex );
        text = d.ToString( "f2" );
      }
      // Created last so that it reflects the text settings written by init.
      font = textData.CreateFont();
    }

    /// <summary>
    /// Copy-Ctor.
    /// </summary>
    public AcadImportDimLine( AcadImportDimLine source )
      : base( source )
    {
      // Points, line properties and text data are cloned so the copy can be translated, edited or
      // disposed without touching the source.
      p1 = (Vector3) source.p1.Clone();
      p2 = (Vector3) source.p2.Clone();
      pos = (Vector3) source.pos.Clone();
      marginStyle = source.marginStyle;
      marginFilled = source.marginFilled;
      marginLength = source.marginLength;
      dimLineExtend = source.dimLineExtend;
      extLineExtend = source.extLineExtend;
      extLineOffset = source.extLineOffset;
      extLineSupressed = source.extLineSupressed;
      props = (LineProperties) source.props.Clone();
      textData = (TextData) source.textData.Clone();
      text = source.text;
      // Each instance builds its own font, because Dispose frees it.
      font = textData.CreateFont();
      worldHeight = source.worldHeight;
      worldWidth = source.worldWidth;
    }

    /// <summary>
    /// Deserialization Ctor for Typ AcadImportDimRotated.
    /// </summary>
    protected AcadImportDimLine( SerializationInfo info, StreamingContext context )
      : base( info, context )
    {
      // Keys must stay identical to those written in GetObjectData.
      p1 = (Vector3) info.GetValue( "p1", typeof( Vector3 ) );
      p2 = (Vector3) info.GetValue( "p2", typeof( Vector3 ) );
      pos = (Vector3) info.GetValue( "pos", typeof( Vector3 ) );
      marginStyle = (MarginStyle) info.GetValue( "marginStyle", typeof( MarginStyle ) );
      marginFilled = info.GetBoolean( "marginFilled" );
      marginLength = info.GetDouble( "marginLength" );
      dimLineExtend = info.GetDouble( "dimLineExtend" );
      extLineExtend = info.GetDouble( "extLineExtend" );
      extLineOffset = info.GetDouble( "extLineOffset" );
      props = (LineProperties) info.GetValue( "LineProps", typeof( LineProperties ) );
      textData = (TextData) info.GetValue( "textData", typeof( TextData ) );
      text = info.GetString( "text" );
      // The font is not stored; it is rebuilt from the restored text data.
      font = textData.CreateFont();
      worldHeight = info.GetDouble( "worldHeight" );
      worldWidth = info.GetDouble( "worldWidth" );
      // Older serialized data may lack this value.
      try
      {
        // This key is spelled differently from the field name and must match GetObjectData
        // exactly.
        extLineSupressed = info.GetBoolean( "extLineSuppressed" );
      }
      catch ( Exception )
      {
        // A missing key makes GetBoolean throw; the fallback matches the constructor default.
        extLineSupressed = true;
      }
    }

    /// <summary>
    /// Returns a clone of this instance.
    /// </summary>
    /// <returns>A copy of this instance.</returns>
    public override Object Clone()
    {
      return new AcadImportDimLine( this );
    }

    /// <summary>
    /// Non-sealed Dispose-Pattern implementation.
    /// </summary>
    /// <param name="disposing">Determines, if the dispose-pattern in my 'Dispose()' was called.</param>
    protected virtual void Dispose( Boolean disposing )
    {
      if ( !isDisposed )
      {
        if ( disposing )
        {
          // Dispose managed objects here
          if ( props != null )
          {
            // Fields are set to null so that a repeated call skips them.
            props.Dispose();
            props = null;
          }

          if ( font != null )
          {
            font.Dispose();
            font = null;
          }
        }
      }
      isDisposed = true;
    }

    /// <summary>
    /// Releases all resources 'owned' by this object.
    /// </summary>
    public void Dispose()
    {
      Dispose( true );
    }
    // ---------------------------------------------------------
    #endregion Construction/Destruction

    /// <summary>
    /// Performs serialization.
    /// </summary>
    /// <param name="info">A valid instance of <see cref="SerializationInfo"/>.</param>
    /// <param name="context">A valid instance of <see cref="StreamingContext"/>.</param>
    public override void GetObjectData( SerializationInfo info, StreamingContext context )
    {
      // The key names form the stored format; renaming one prevents reading existing data. The
      // font is not written.
      base.GetObjectData( info, context );
      info.AddValue( "p1", p1 );
      info.AddValue( "p2", p2 );
      info.AddValue( "pos", pos );
      info.AddValue( "marginStyle", marginStyle );
      info.AddValue( "marginFilled", marginFilled );
      info.AddValue( "marginLength", marginLength );
      info.AddValue( "dimLineExtend", dimLineExtend );
      info.AddValue( "extLineExtend", extLineExtend );
      info.AddValue( "extLineOffset", extLineOffset );
      info.AddValue( "extLineSuppressed", extLineSupressed );
      info.AddValue( "LineProps", props );
      info.AddValue( "textData", textData );
      info.AddValue( "text", text );
      info.AddValue( "worldHeight", worldHeight );
      info.AddValue( "worldWidth", worldWidth );
    }

    #region IMultiObjectEntity Members
    // ---------------------------------------------------------

    /// <summary>
    /// Gets a value indicating whether this object delivers more than one V2DObject.
    /// </summary>
    public bool DeliversObjectList
    {
      get
      {
        // The centre text is delivered through CreateAdditionalV2DObject, so no list is needed.
        return false;
      }
    }

    /// <summary>
    /// Creates the central text of this dim-line.
    /// </summary>
    /// <returns>The text.</returns>
    public V2DObject CreateAdditionalV2DObject()
    {
      // The angle follows the p1 to p2 direction in the XY plane only; z is dropped.
      double textAngle = BMeasureLine.GetMeasureTextAngle( new Vector2( p2.x - p1.x, p2.y - p1.y ) );
      return new V2DDimText( new Vector2( pos ), text, font, worldHeight, worldWidth, textData.Scaled, textAngle, textData.Color, 1, textData.HAlign, textData.VAlign, V2DObjectBehaviorFlags.Snapable | V2DObjectBehaviorFlags.Selectable, 10 );
    }

    /// <summary>
    /// Creates a list of 'V2DObject' elements which should be returned by 'CreateV2DObject()'.
    /// </summary>
    /// <returns>An instance of <see cref="V2DObjectList"/> or NULL (Nothing in Visual Basic) in C#.NET</returns>
    public V2DObjectList CreateAdditionalV2DObjectList()
    {
      return null;
    }
    // ---------------------------------------------------------
    #endregion IMultiObjectEntity Members

    #region AcadImportEntity
    // ---------------------------------------------------------

    /// <summary>
    /// Copies the actual <see cref="AcadImportDimLine"/> values to the destination.
    /// </summary>
    /// <param name="destEntity">A valid instance of <see cref="AcadImportDimLine"/>. Must not be null.</param>
    /// <exception cref="BaseArgumentNullException">Thrown when parameter 'destEntity' is null (Nothing in Visual Basic) in C#.NET</exception>
    /// <exception cref="BaseArgumentException">Thrown when parameter 'destEntity' is no 'AcadImportDimLine'.</exception>
    public override void CopyValuesTo( AcadImportEntity destEntity )
    {
      if ( destEntity == null )
        throw new BaseArgumentNullException( "destEntity" );
      // Copying onto itself does nothing.
      if ( ( Object ) destEntity == ( Object ) this )
        return;
      AcadImportDimLine entity = destEntity as AcadImportDimLine;
      if ( !( destEntity is AcadImportDimLine ) )
        throw new BaseArgumentException( "Parameter 'destEntity' is not of type 'AcadImportDimLine'!" );
      base.CopyValuesTo( destEntity );
      // Values are written into the destination's existing objects, so references to its points
      // and properties stay valid.
      entity.p1.CopyValuesFrom( p1 );
      entity.p2.CopyValuesFrom( p2 );
      entity.pos.CopyValuesFrom( pos );
      entity.marginStyle = marginStyle;
      entity.marginFilled = marginFilled;
      entity.marginLength = marginLength;
      entity.dimLineExtend = dimLineExtend;
      entity.extLineExtend = extLineExtend;
      entity.extLineOffset = extLineOffset;
      entity.extLineSupressed = extLineSupressed;
      entity.props.CopyValuesFrom( props );
      entity.textData.CopyValuesFrom( textData );
      entity.text = text;
      if ( entity.font != null )
        entity.font.Dispose();
      entity.font = entity.textData.CreateFont();
      entity.worldHeight = worldHeight;
      entity.worldWidth = worldWidth;
    }

    /// <summary>
    /// Creates a new instance of the import corresponding V2DObject.
    /// </summary>
    /// <returns>A new instance of <see cref="V2DObject"/> - Most likely an instance of any derived class.</returns>
    public override V2DObject CreateV2DObject()
    {
      return new V2DDimLine( new Vector2( p1 ), new Vector2( p2 ), new Vector2( pos ), marginStyle, marginFilled, marginLength, dimLineExtend, extLineExtend, extLineOffset, props, V2DObjectBehaviorFlags.All, extLineSupressed );
    }

    /// <summary>
    /// Adds the bounding box of this element to the boundaryBox if necessary.
    /// </summary>
    /// <param name="boundingBox">A valid instance of <see cref="BBox2"/>.</param>
    public override void AddBounds( BBox2 boundingBox )
    {
      // Grows the passed box in place, each axis checked on its own; it never shrinks the box.
      if ( p1.x < boundingBox.min.x )
        boundingBox.min.x = p1.x;
      if ( p1.y < boundingBox.min.y )
        boundingBox.min.y = p1.y;
      if ( p2.x < boundingBox.min.x )
        boundingBox.min.x = p2.x;
      if ( p2.y < boundingBox.min.y )
        boundingBox.min.y = p2.y;
      if ( p1.x > boundingBox.max.x )
        boundingBox.max.x = p1.x;
      if ( p1.y > boundingBox.max.y )
        boundingBox.max.y = p1.y;
      if ( p2.x > boundingBox.max.x )
        boundingBox.max.x = p2.x;
      if ( p2.y > boundingBox.max.y )
        boundingBox.max.y = p2.y;
    }

    /// <summary>
    /// Moves (translates) the entity about the specified distance.
    /// </summary>
    /// <param name="translation">The translation distance in the x,y parameter of a vector.</param>
    public override void Translate( Vector2 translation )
    {
      // z stays unchanged.
      p1.Translate( translation.x, translation.y, 0.0 );
      p2.Translate( translation.x, translation.y, 0.0 );
      pos.Translate( translation.x, translation.y, 0.0 );
    }
    // ---------------------------------------------------------
    #endregion AcadImportEntity

    /// <summary>
    /// Updates the values of worldWidth and worldHeight depending
    /// on the current text style setting (bold, italic, font).
    /// </summary>
    /// <param name="view">The view whose associated device-context is to be used.</param>
    public void UpdateWorldDimensions( IView view )
    {
      // A view that is not a Form falls back to the MDI main form for a device context; with
      // neither, the world sizes stay as they are.
      Form handle = view as Form;
      if ( handle == null )
        handle = Application.MDIForm;
      if ( handle != null )
      {
        System.Drawing.Graphics graphics = handle.CreateGraphics();
        double fNoOfLines = 1.0;
        V2DText.GetTextBoxDIN( graphics, font, V2DText.GetOutputText( text, ( view != null ? view.Document : null ), view ), ref worldHeight, ref worldWidth, ref fNoOfLines, false );
        graphics.Dispose();
        if ( textData.Scaled )
        {
          // Keeps the measured aspect ratio but takes the height from the text settings. Example:
          // measured 2 high and 8 wide gives 0.25; WorldHeight 0.5 on one line yields 0.5 high and
          // 2.0 wide. A zero width uses ratio 1, so width equals height.
          double d2 = ( worldWidth != 0.0 ) ? ( worldHeight / worldWidth ) : 1.0;
          worldHeight = (double) fNoOfLines * (double) textData.WorldHeight;
          worldWidth = worldHeight / d2;
        }
      }
    }

    #region Auxiliary Methods
    // --------------------------------------------------------

    /// <summary>
    /// Gets the visual line properties.
    /// </summary>
    public LineProperties LineProps
    {
      get
      {
        return props;
      }
    }

    /// <summary>
    /// Gets the visual text properties.
    /// </summary>
    public TextData TextData
    {
      get
      {
        return textData;
      }
    }

    /// <summary>
    /// Initializes the 'AcadImportDimRotated'.
    /// </summary>
    /// <param name="entity">An instance of 'IAcadDimRotated' or 'IAcadDimAligned'.</param>
    /// <param name="scaling">An existing entity import scaling.</param>
    /// <exception cref="BaseArgumentException">Thrown when parameter 'entity' is no 'IAcadDimRotaded' or 'IAcadDimAligned'.</exception>
    private void init( IAcadEntity entity, double scaling )
    {
      Object filerBuffer = null;
      Object filerDataBuffer = null;
      IAcadDimRotated dim1 = entity as IAcadDimRotated;
      IAcadDimAligned dim2 = entity as IAcadDimAligned;
      // Any other entity type throws; the constructor logs this and keeps its defaults.
      if ( dim1 == null && dim2 == null )
        throw new BaseArgumentException( "Entity is not an 'IAcadDimRotated' or 'IAcadDimAligned'.", "entity" );
      this.ctorIsAligned = dim2 != null;
      IAcadDimension dim;
      if ( dim1 != null )
        dim = dim1;
      else
        dim = dim2;
      ( (IOdaBagFiler) ProgIdActivator.CreateInstance( "TeighaX.OdaBagFiler" ) ).ObjectToBuffer( (IAcadObject) dim, ref filerBuffer, ref filerDataBuffer );
      short[] typeBuffer = (short[]) filerBuffer;
      Object[] dataBuffer = (Object[]) filerDataBuffer;
      Vector3 v = null;
      for ( Int32 i = 0; i < typeBuffer.Length; i++ )
      {
        // Handle off relevant GroupCodes and keep in mind that UCS-Coords can be relative.
        Vector3 subst = null;
        // A repeated code overwrites the earlier value; each code-10 entry allocates a fresh v, so
        // only the last one survives.
        switch ( typeBuffer[ i ] )
        {
          case 13:
            subst = p1;
            break;
          case 14:
            subst = p2;
            break;
          case 11:
            subst = pos;
            break;
          case 10:
            v = new Vector3();
            subst = v;
            break;
        }
        if ( subst != null )
        {
          double[] dataArray = dataBuffer[ i ] as double[];
          // Entries whose value is not a three-element double array are skipped, leaving the
          // previous value.
          if ( ( dataArray != null ) && ( dataArray.Length == 3 ) )
          {
            subst.x = dataArray[ 0 ];
            subst.y = dataArray[ 1 ];
            subst.z = dataArray[ 2 ];
          }
        }
      }

      // Swap p2 and v if v is defined (v = 0, 0, 0 means: v ignored/not defined).
      if ( v != null && v != Vector3.zeroVector )
      {
        // After the swap p2 holds the code-10 point and v the former code-14 point.
        Vector3 currentp2 = new Vector3( p2 );
        p2.CopyValuesFrom( v );
        v.CopyValuesFrom( currentp2 );
      }

      // Copy all the other used dimension settings, too.
      marginFilled = false;
      // Lengths are scaled here, unlike the points, which the constructor scales after init
      // returns.
      if ( dim1 != null )
        marginLength = dim1.ArrowheadSize * scaling;
      else
        marginLength = dim2.ArrowheadSize * scaling;
      if ( dim1 != null )
        dimLineExtend = dim1.DimensionLineExtend * scaling;
      else
        dimLineExtend = dim2.DimensionLineExtend * scaling;
      if ( dim1 != null )
        extLineExtend = dim1.ExtensionLineExtend * scaling;
      else
        extLineExtend = dim2.ExtensionLineExtend * scaling;
      if ( dim1 != null )
        extLineOffset = dim1.ExtensionLineOffset * scaling;
      else
        extLineOffset = dim2.ExtensionLineOffset * scaling;
      // Either extension line being suppressed sets the single flag.
      if ( dim1 != null )
        extLineSupressed = dim1.ExtLine1Suppress || dim1.ExtLine2Suppress;
      else
        extLineSupressed = dim2.ExtLine1Suppress || dim2.ExtLine2Suppress;

      // Sanity fixes.
      if ( Math.Abs( dimLineExtend ) < 1e-3 && Math.Abs( extLineExtend ) < 1e-3 && Math.Abs( extLineOffset ) < 1e-3 )
      {
        // Dimension was not correctly converted by TeighaX.
        dimLineExtend = 0.1;
        extLineExtend = 0.1;
        extLineOffset = 0.0;
      }
      // Both thresholds compare already-scaled lengths, and the fallback values are not multiplied
      // by scaling.
      if ( marginLength < 1e-3 )
      {
        // Margin was not correctly converted by TeighaX.
        marginLength = 0.2;
      }

      // Correct/Adopt all the missing/needed properties.
      Line2 line = new Line2( new Vector2( p2 ), new Vector2( v ) );
      // Skipped when p2 and v coincide, since no direction can be derived from them.
      if ( Util.Abs( line.Length ) > 0.00001 )
      {
        // Moves p1 so that p1 to p2 is perpendicular to the line through p2 and v, keeping p1's
        // distance from that line. Example: p2 (0,0), v (10,0), p1 (3,5) gives foot (3,0), shift
        // (-3,0), new p1 (0,5).
        Vector2 p = line.PerpendicularPoint( new Vector2( p1 ) );
        Line2 line2 = new Line2( new Vector2( p1 ), p );
        line2.Translate( line.p1 - line2.p2 );
        p1.CopyValuesFrom( new Vector3( line2.p1 ) );
      }
      // Runs after the margin fallback so that the zero length set for the no-arrow types is kept.
      // Only the first arrowhead's type is read.
      switch ( dim1 != null ? dim1.Arrowhead1Type : dim2.Arrowhead1Type )
      {
        case AcDimArrowheadType.acArrowClosedBlank:
        case AcDimArrowheadType.acArrowClosed:
        case AcDimArrowheadType.acArrowBoxBlank:
        case AcDimArrowheadType.acArrowDatumBlank:
          marginStyle = MarginStyle.ArrowClosed;
          break;
        case AcDimArrowheadType.acArrowDot:
        case AcDimArrowheadType.acArrowDotSmall:
          marginStyle = MarginStyle.Circle;
          marginFilled = true;
          break;
        case AcDimArrowheadType.acArrowArchTick:
        case AcDimArrowheadType.acArrowOblique:
        case AcDimArrowheadType.acArrowUserDefined:
          marginStyle = MarginStyle.BackSlash;
          break;
        case AcDimArrowheadType.acArrowOrigin:
        case AcDimArrowheadType.acArrowOrigin2:
        case AcDimArrowheadType.acArrowDotBlank:
          marginStyle = MarginStyle.Circle;
          break;
        case AcDimArrowheadType.acArrowBoxFilled:
        case AcDimArrowheadType.acArrowDatumFilled:
          marginStyle = MarginStyle.ArrowClosed;
          marginFilled = true;
          break;
        case AcDimArrowheadType.acArrowIntegral:
        case AcDimArrowheadType.acArrowNone:
          marginStyle = MarginStyle.ArrowRight;
          marginLength = 0.0;
          break;
        default:
          marginStyle = MarginStyle.ArrowRight;
          break;
      }
      // The text height is a world height, scaled like the lengths; Scaled makes
      // UpdateWorldDimensions use it.
      textData.Scaled = true;
      textData.WorldHeight = dim.TextHeight * scaling;
    }
    // --------------------------------------------------------
    #endregion Auxiliary Methods
  }
}
