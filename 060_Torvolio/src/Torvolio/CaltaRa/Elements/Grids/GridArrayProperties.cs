using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Design;
using System.Xml.Serialization;
using System.Runtime.Serialization;

using Torvolio.CyGUI.Base;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Elements.Profile;

namespace Torvolio.CaltaRa.Elements.Grids
{
  #region Grid Row Element Properties ...

  [Serializable]
  public class BaseGridRowElementProperties : BaseGridArrayElementProperties
  {
    #region Construction ...

    /// <summary>
    /// Copy constructor: the base constructor copies the array settings, then the row-specific ones
    /// are copied.
    /// </summary>
    public BaseGridRowElementProperties( BaseGridRowElementProperties source ) : base(source)
    {
      source.CopyValuesToRow( this);
    }

    public BaseGridRowElementProperties( Type type, int subType ) : base(type, subType) {}

    public BaseGridRowElementProperties( ) : base(typeof(BaseGridRowElement), 0) {}

    #endregion


    #region Serialization ...

    protected BaseGridRowElementProperties( SerializationInfo si, StreamingContext context ) : base(si, context) {}

    #endregion


    #region Dialog Data

    /// <summary>
    /// The base call copies the shared array settings before the type check, so an unsuitable
    /// destination of the base type is already partly overwritten when the exception is thrown.
    /// </summary>
    public override void CopyValuesTo( CyDialogData destination )
    {
      if( null == destination )  
        throw new BaseArgumentNullException( "destination" );
	    
      if( destination == this ) 
        return;

      base.CopyValuesTo( destination );
        
      BaseGridRowElementProperties target = destination as BaseGridRowElementProperties;
      if( null == target )  
        throw new BaseArgumentException( "Parameter has not type 'BaseGridRowElementProperties'.", "destination" );

      CopyValuesToRow( target );
    }

    #endregion
    
    #region IClonable, Current Object Cloning ...

    public override object Clone( )
    {
      return new BaseGridRowElementProperties( this );
    }

    #endregion

    #region Hooking up settings to dialog
    /// <summary>
    /// Adds no page of its own; it only raises the adding and added events so that listeners can
    /// insert pages.
    /// </summary>
    public override bool AddDialogPages( CyDialogPageArgs args )
    {
      AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
      base.FireAddingDialogPages(eventArgs);
	
      base.FireAddedDialogPages(eventArgs);
      return true;
    }
    #endregion

    #region Helpers
    /// <summary>
    /// Holds no row-specific values yet, so only the base copy has any effect.
    /// </summary>
    private void CopyValuesToRow( BaseGridRowElementProperties source ) {}

    #endregion

    /// <summary>
    /// A null config category returns false without touching the line and fill defaults.
    /// </summary>
    public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      if (null == eventArgs.ConfigCategory) return false;
      return base.ReadDefaults(eventArgs);
    }

    public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      if (null == eventArgs.ConfigCategory) return false;
      return base.WriteDefaults(eventArgs);
    }

    /// <summary>
    /// Borders[0] is the space below this row, Borders[1] the space above, matching the
    /// before/after order of the array.
    /// </summary>
    public double BorderBottom
    {
      get {
        return Borders[0];
      }
    }
    public double BorderTop
    {
      get {
        return Borders[1];
      }
      set {
        Borders[1] = value;
      }
    }
  }

  #endregion

  #region Grid Array Element Properties (Row + Column) ...

  /// <summary>
  /// class for the arrays (row and column) properties
  /// </summary>
  [Serializable]
  public class BaseGridArrayElementProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
  {
    #region FIELDS ...
    /// <summary>
    /// Element grid size (height)
    /// </summary>
    private double _height;
    /// <summary>
    /// Element grid size (width)
    /// </summary>
    private double _width;
    /// <summary>
    /// Element grid size (height), which are real created
    /// </summary>
    private double _realHeight;
    /// <summary>
    /// Element grid size (width), which are real created
    /// </summary>
    private double _realWidth;

    /// <summary>
    /// fill properties for closed profile
    /// </summary>
    private readonly Torvolio.CyGUI.Drawing.FillProperties _fillProps = new Torvolio.CyGUI.Drawing.FillProperties(Torvolio.CyGUI.Drawing.FillStyle.kNone, System.Drawing.Color.Transparent);
    /// <summary>
    /// Linien properties for closed profile
    /// </summary>
    private readonly Torvolio.CyGUI.Drawing.LineProperties _lineProps = new Torvolio.CyGUI.Drawing.LineProperties(0f, System.Drawing.Color.Black);
    
    /// <summary>
    /// the profile file name (horizontal)
    /// </summary>
    private string _profileFileH;
    /// <summary>
    /// the profile file name (vertical)
    /// </summary>
    private string _profileFileV;

    /// <summary>
    /// flag whether to create profiles or not
    /// </summary>
    private bool _createProfiles = false;
    /// <summary>
    /// flag whether to draw help element or not
    /// </summary>
    private bool _drawHelpElement = false;

    /// <summary>
    /// the material id
    /// </summary>
    private int _materialId;
    /// <summary>
    /// the profile material id
    /// </summary>
    private int _profileMaterialId;

    #region Profile Material Options ...
    /// <summary>
    /// The texture transformation within the profile
    /// </summary>
    private readonly CyMath.Transform3D	_texTransformProfile;
    /// <summary>
    /// The texture offset
    /// </summary>
    private CyMath.Vector3 _profileOffset = new CyMath.Vector3();
    /// <summary>
    /// The texture scale
    /// </summary>
    private CyMath.Vector3 _profileScale = new CyMath.Vector3(1.0, 1.0, 1.0);
    #endregion

    /// <summary>
    /// How the as a result of the height changes according to the resize rows / columns to behave
    /// </summary>
    private GridResizeOptions _resizeOptions = GridResizeOptions.ResizeAfter;

    /// <summary>
    /// a list of grid sizes, which are fixes
    /// </summary>
    private System.Collections.Generic.List<double> _fixDimensions = new System.Collections.Generic.List<double>();

    /// <summary>
    /// flag whether heights (grids) are equal or not
    /// </summary>
    private bool _equalHeights = false;


    /// <summary>
    /// the custom material of the profile
    /// </summary>
    private AECMaterial _profileMaterial = null;
    /// <summary>
    /// double array with the grid-height's before and after this objects rectangle!
    /// </summary>
    protected double[] borders = new double[ 2 ];

    /// <summary>
    /// flag whether create this element or not
    /// </summary>
    private bool _noElements;
    /// <summary>
    /// flag whether ignore openings
    /// </summary>
    private bool _ignoreOpenings = false;

    #endregion


    #region Construction ...

    /// <summary>
    /// _texTransformProfile is readonly, so each constructor creates its own instance;
    /// CopyValuesToArray then copies values into it instead of sharing the source's transform.
    /// </summary>
    public BaseGridArrayElementProperties( BaseGridArrayElementProperties source ) : base(source)
    {
      _texTransformProfile = new CyMath.Transform3D();
      source.CopyValuesToArray( this);
    }

    public BaseGridArrayElementProperties( Type type, int subType ) : base(type, subType) 
    {
      _texTransformProfile = new CyMath.Transform3D();
    }

    public BaseGridArrayElementProperties( ) : base(typeof(BaseGridElement), 0) 
    {
      _texTransformProfile = new CyMath.Transform3D();
    }

    #endregion


    #region Serialization ...
    // serialization methods
    protected BaseGridArrayElementProperties( SerializationInfo si, StreamingContext context) : base(si,context)
    {
      // A key that is missing or cannot be read keeps the field's initializer or default; the
      // other keys are still restored.
      try 
      {
        _fillProps = ReadValue(si, "fillProps", _fillProps);
        _lineProps = ReadValue(si, "lineProps", _lineProps);

        // restore height
        _height = ReadValue(si, "height", _height);
        _width = ReadValue(si, "width", _width);

        _realHeight = ReadValue(si, "realHeight", _realHeight);
        _realWidth = ReadValue(si, "realWidth", _realWidth);

        _fixDimensions = ReadValue(si, "fixDimensions", _fixDimensions);
        _equalHeights = ReadValue(si, "equalHeights", _equalHeights);
        // resizeOptions is not stored, so it returns to its default after loading.

        _createProfiles = ReadValue(si, "createProfiles", _createProfiles);
        _drawHelpElement = ReadValue(si, "drawHelpElement", _drawHelpElement);

        _materialId = ReadValue(si, "materialId", _materialId);
        _profileMaterialId = ReadValue(si, "profileMaterialId", _profileMaterialId);

        _texTransformProfile = ReadValue(si, "texTransformProfile", new CyMath.Transform3D());
        _profileOffset = ReadValue(si, "profileOffset", _profileOffset);
        _profileScale = ReadValue(si, "profileScale", _profileScale);

        // profileMaterialId is read a second time; the result is the same value.
        _profileMaterialId = ReadValue(si, "profileMaterialId", _profileMaterialId);
        
        _profileMaterial = ReadValue(si, "profileMaterial", _profileMaterial);

        _profileFileH = ReadValue(si, "profileFileH", _profileFileH);
        _profileFileV = ReadValue(si, "profileFileV", _profileFileV);

        // Replaces the two-entry array with whatever was stored; Border accessors and
        // CopyValuesToArray index 0 and 1 and expect at least two entries.
        borders = ReadValue(si, "borders", borders);

        _noElements = ReadValue(si, "noElements", _noElements);
        _ignoreOpenings = ReadValue(si, "ignoreOpenings", _ignoreOpenings);
      }
      catch { }
    }
    #endregion



    #region Dialog Data

    /// <summary>
    /// Copies only the array settings; the base AECProperties values are not copied by this
    /// override.
    /// </summary>
    public override void CopyValuesTo( CyDialogData destination )
    {
      if( null == destination )  
        throw new BaseArgumentNullException( "destination" );
	    
      if( destination == this ) 
        return;

      BaseGridArrayElementProperties target = destination as BaseGridArrayElementProperties;
      if( null == target )  
        throw new BaseArgumentException( "Parameter has not type 'SurfaceProperties'.", "destination" );

      CopyValuesToArray( target );
    }

    #endregion
    
    #region IClonable, Current Object Cloning ...

    public override object Clone( )
    {
      return new BaseGridArrayElementProperties( this );
    }

    #endregion

    #region Props

    /// <summary>
    /// fill properties for closed profile
    /// </summary>
    [AssignableProperty(typeof(Torvolio.CyCore.ResourceHelper), "strElementFillProps", AssignablePropertyType.NonAssignables)]
    public Torvolio.CyGUI.Drawing.FillProperties FillProps { get { return _fillProps;} }
    /// <summary>
    /// width of the element grids
    /// </summary>
    public double Width
    {
      get { return _width; }
      set { _width = value; }
    }
    /// <summary>
    /// height of the element grids
    /// </summary>
    public double Height
    {
      get { return _height; }
      set { _height = value; }
    }
    /// <summary>
    /// width of the element grids which are real created
    /// </summary>
    public double RealWidth
    {
      get { return _realWidth; }
      set { _realWidth = value; }
    }
    /// <summary>
    /// height of the element grids which are real created
    /// </summary>
    public double RealHeight
    {
      get { return _realHeight; }
      set { _realHeight = value; }
    }

    /// <summary>
    /// how rows / columns behave when the size changes
    /// </summary>
    public GridResizeOptions ResizeOptions
    {
      get { return _resizeOptions; }
      set { _resizeOptions = value; }
    }

    /// <summary>
    /// the profile file name
    /// </summary>
    public string ProfileFileH
    {
      get {
        // The stored value is a relative path; the getter makes it absolute and returns an empty
        // string, never null, when nothing is set.
        return string.IsNullOrEmpty(_profileFileH) ? string.Empty : ProfileLoader.GetAbsoluteProfilePath(_profileFileH);
      }
      set {
        // Null or empty clears the stored path as given.
        if (string.IsNullOrEmpty(value)) {
          _profileFileH = value;
          return;
        }
        string relativePath = ProfileLoader.GetRelativeProfilePath(value);
        // When no relative path can be formed for the value, the previous path is kept unchanged.
        if (!string.IsNullOrEmpty(relativePath))
          _profileFileH = relativePath;
      }
    }

    /// <summary>
    /// the profile file name
    /// </summary>
    public string ProfileFileV
    {
      get {
        return string.IsNullOrEmpty(this._profileFileV) ? string.Empty : ProfileLoader.GetAbsoluteProfilePath(this._profileFileV);
      }
      set {
        if (string.IsNullOrEmpty(value)) {
          _profileFileV = value;
          return;
        }
        string relativePath = ProfileLoader.GetRelativeProfilePath(value);
        if (!string.IsNullOrEmpty(relativePath))
          _profileFileV = relativePath;
      }
    }

    /// <summary>
    /// a list of grid sizes, which are fixes
    /// </summary>
    public List<double> FixDimensions
    {
      // Returns the live list, not a copy, so callers that change it change these settings.
      get { return _fixDimensions; }
      set { _fixDimensions = value; }
    }
    
    /// <summary>
    /// flag whether heights (grids) are equal or not
    /// </summary>
    public bool EqualHeights
    {
      get { return _equalHeights; }
      set { _equalHeights = value; }
    }

    /// <summary>
    /// the material id
    /// </summary>
    public int MaterialId
    {
      get { return _materialId; }
      set { _materialId = value; }
    }
    /// <summary>
    /// the profile material id
    /// </summary>
    public int ProfileMaterialId
    {
      get { return _profileMaterialId; }
      set { _profileMaterialId = value; }
    }

    /// <summary>
    /// flag whether to create profiles or not
    /// </summary>
    public bool CreateProfiles
    {
      get { return _createProfiles; }
      set { _createProfiles = value; }
    }
    /// <summary>
    /// The texture offset
    /// </summary>
    public CyMath.Vector3 ProfileOffset
    {
      get { return _profileOffset; }
      set { _profileOffset = value; }
    }
    /// <summary>
    /// The texture scale
    /// </summary>
    public CyMath.Vector3 ProfileScale
    {
      get { return _profileScale; }
      set { _profileScale = value; }
    }

    public bool DrawHelpElement
    {
      get { return _drawHelpElement; }
      set { _drawHelpElement = value; }
    }

    /// <summary>
    /// The custom material of the profile
    /// </summary>
    public AECMaterial ProfileMaterial
    {
      get { return _profileMaterial; }
      set { _profileMaterial = value; }
    }

    /// <summary>
    /// double array with the grid-height's before and after this objects rectangle!
    /// </summary>
    public double[] Borders
    {
      // The setter accepts any array; code in this file reads indexes 0 and 1 without a length
      // check.
      get { return borders; }
      set { borders = value; }
    }

    /// <summary>
    /// flag whether create this element or not
    /// </summary>
    public bool NoElements
    {
      get { return _noElements; }
      set { _noElements = value; }
    }
    /// <summary>
    /// flag whether to ignore openings
    /// </summary>
    public bool IgnoreOpenings
    {
      get { return _ignoreOpenings; }
      set { _ignoreOpenings = value; }
    }

    #endregion

    #region Hooking up settings to dialog
    /// <summary>
    /// The base class offers no dialog pages; row and column subclasses override this.
    /// </summary>
    public virtual bool AddDialogPages( CyDialogPageArgs args )
    {
      return false;
    }

    #endregion

    #region Serialization ...

    /// <summary>
    /// serialization
    /// </summary>
    /// <param name="info">A 'SerializationInfo' instance</param>
    /// <param name="context">A 'StreamingContext' instance</param>
    /// <exception cref="BaseArgumentNullException">If 'info' is null</exception>
    /// <seealso cref="System.Runtime.Serialization.ISerializable"/>
    public override void GetObjectData( SerializationInfo info, StreamingContext context )
    {
      base.GetObjectData( info, context );
      // Fuell- und Linieneigenschaften sichern...

      info.AddValue( "fillProps", _fillProps );
      info.AddValue( "lineProps", _lineProps );

      // current height of the element grids
      info.AddValue( "height", this._height );
      info.AddValue( "width", this._width );

      info.AddValue( "fixDimensions", _fixDimensions);
      info.AddValue( "equalHeights", _equalHeights );

      info.AddValue( "createProfiles", this._createProfiles);
      info.AddValue( "drawHelpElement", this._drawHelpElement);

      // current height of the element grids
      info.AddValue( "realHeight", this._realHeight );
      info.AddValue( "realWidth", this._realWidth );

      info.AddValue( "materialId", this._materialId );
      info.AddValue( "profileMaterialId", this._profileMaterialId );

      info.AddValue( "texTransformProfile", this._texTransformProfile);
      info.AddValue( "profileOffset", this._profileOffset);
      info.AddValue( "profileScale", this._profileScale);

      info.AddValue( "profileMaterial", this._profileMaterial );

      info.AddValue( "profileFileH", this._profileFileH );
      info.AddValue( "profileFileV", this._profileFileV );

      info.AddValue( "borders", this.borders );

      info.AddValue( "noElements", this._noElements );
      info.AddValue( "ignoreOpenings", _ignoreOpenings );
    }

    #endregion

    #region Helpers
    /// <summary>
    /// Line and fill settings are copied into the destination's own objects because those fields
    /// are readonly. The profile material is not deep-copied: the material reference is shared.
    /// </summary>
    private void CopyValuesToArray( BaseGridArrayElementProperties destination )
    {
      _lineProps.CopyValuesTo(destination._lineProps);
      _fillProps.CopyValuesTo(destination._fillProps);

      destination._height = _height;
      destination._width = _width;

      destination._resizeOptions = _resizeOptions;
      destination._fixDimensions = null == _fixDimensions ? null : new List<double>(_fixDimensions);
      destination._equalHeights = _equalHeights;

      destination._profileFileH = _profileFileH;
      destination._profileFileV = _profileFileV;

      destination._createProfiles = this._createProfiles;
      destination._drawHelpElement = this._drawHelpElement;

      destination._realHeight = this._realHeight;
      destination._realWidth = this._realWidth;

      destination._materialId = this._materialId;
      destination._profileMaterialId = this._profileMaterialId;

      this._texTransformProfile.CopyValuesTo( destination._texTransformProfile );
      destination._profileOffset = this._profileOffset;
      destination._profileScale = this._profileScale;

      destination.ProfileMaterial = ProfileMaterial;

      // Copies element by element into the destination's existing array instead of sharing the
      // source array.
      destination.borders[0] = borders[0];
      destination.borders[1] = borders[1];

      destination._noElements = _noElements;
      destination._ignoreOpenings = _ignoreOpenings;
    }

    private static T ReadValue<T>( SerializationInfo si, string name, T fallback )
    {
      try
      {
        return (T) si.GetValue( name, typeof(T) );
      }
      catch
      {
        return fallback;
      }
    }

    #endregion

    #region IDefaults implementation ...

    /// <summary>
    /// Only line and fill settings take part in the saved defaults; sizes, profiles and materials
    /// do not.
    /// </summary>
    public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      if (null == eventArgs.ConfigCategory) return false;
      ((Torvolio.CyGUI.Drawing.LineProperties) _lineProps).ReadDefaults(eventArgs);
      ((Torvolio.CyGUI.Drawing.FillProperties) _fillProps).ReadDefaults(eventArgs);
      return true;
    }

    public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      if (null == eventArgs.ConfigCategory ) return false;
      ((Torvolio.CyGUI.Drawing.LineProperties) _lineProps).WriteDefaults(eventArgs);
      ((Torvolio.CyGUI.Drawing.FillProperties) _fillProps).WriteDefaults(eventArgs);
      return true;
    }
    #endregion
  }

  #endregion

  #region Grid Column Element Properties ...

  [Serializable]
  public class BaseGridColumnElementProperties : BaseGridArrayElementProperties
  {
    #region Construction ...

    public BaseGridColumnElementProperties( BaseGridColumnElementProperties source ) : base(source)
    {
      source.CopyValuesToColumn( this);
    }

    public BaseGridColumnElementProperties( Type type, int subType ) : base(type, subType) { }

    public BaseGridColumnElementProperties() : base(typeof(BaseGridElement), 0) { }

    #endregion

    #region Serialization ...

    protected BaseGridColumnElementProperties( SerializationInfo si, StreamingContext context ) : base(si, context) { }

    #endregion

    #region Dialog Data

    /// <summary>
    /// CopyValuesTo
    /// </summary>
    /// <param name="destination">A 'CyDialogData' instance</param>
    /// <exception cref="BaseArgumentNullException">if parameter 'destination' is null.</exception>
    /// <exception cref="BaseArgumentException">if parameter 'destination' is not type 'BaseGridColumnElementProperties'.</exception>
    public override void CopyValuesTo( CyDialogData destination )
    {
      if( null == destination )  
        throw new BaseArgumentNullException( "destination" );
	    
      if( destination == this ) 
        return;

      // The base copy runs before the type check, so the shared settings are already copied when a
      // wrong destination type makes this throw.
      base.CopyValuesTo( destination );
        
      BaseGridColumnElementProperties target = destination as BaseGridColumnElementProperties;
      if( null == target )  
        throw new BaseArgumentException( "Parameter has not type 'BaseGridColumnElementProperties'.", "destination" );

      CopyValuesToColumn( target );
    }

    #endregion

    #region IClonable, Current Object Cloning ...

    public override object Clone( )
    {
      return new BaseGridColumnElementProperties( this );
    }

    #endregion

    #region Hooking up settings to dialog
    public override bool AddDialogPages( CyDialogPageArgs args )
    {
      AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
      base.FireAddingDialogPages(eventArgs);
	
      base.FireAddedDialogPages(eventArgs);
      return true;
    }
    #endregion

    #region Helpers
    /// <summary>
    /// Holds no column-specific values yet, so only the base copy has any effect.
    /// </summary>
    private void CopyValuesToColumn( BaseGridColumnElementProperties source ) { }

    #endregion

    public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      if (null == eventArgs.ConfigCategory) return false;
      return base.ReadDefaults(eventArgs);
    }

    public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      if (null == eventArgs.ConfigCategory) return false;
      return base.WriteDefaults(eventArgs);
    }

    /// <summary>
    /// Borders[0] is the space left of this column, Borders[1] the space right of it.
    /// </summary>
    public double BorderLeft
    {
      get {
        return Borders[0];
      }
    }
    public double BorderRight
    {
      get {
        return borders[1];
      }
      set {
        borders[1] = value;
      }
    }
  }
  #endregion
}
