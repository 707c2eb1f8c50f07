using System;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;
using System.Security.Permissions;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Text;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
  /// <summary>
  /// This class implements the terrain object 'Point' derived from 'TerrainShaper' which enables a terrain shaping with this object.
  /// </summary>
  [Serializable()]
  public class TerrainFormHeightPoint : BaseTerrainShaper, IChildTextProvider
  {
    #region Fields (1) 

    private double dyv;

    #endregion Fields 
	
    #region Constructors (3) 

    public TerrainFormHeightPoint(Document doc, TerrainFormHeightPointProperties defaultProperties): base(doc)
    {
      TerrainFormHeightPointProperties	localProps = (TerrainFormHeightPointProperties)defaultProperties.Clone();
      this.objectProps.Add(localProps);
    }

    internal TerrainFormHeightPoint(TerrainFormHeightPointProperties newProps): base((Document)null)
    {
      this.objectProps.Add(newProps);
    }

    /// <summary>
    /// Copy/Clone constructor
    /// </summary>
    /// <param name="source">The source object.</param>    
    public TerrainFormHeightPoint(TerrainFormHeightPoint source): base(source)
    {
      this.dyv = source.dyv;
    }

    protected TerrainFormHeightPoint(SerializationInfo info, StreamingContext context): base(info, context)
    {
    }

    #endregion Constructors 

    #region Methods (22) 

    /// <summary>
    /// Inserts the 2d representation of the object into the given view.
    /// </summary>
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      if (!(viewMan is ViewManTopView))
        return;
      Form	f = viewMan.View as Form;
      if (f == null)
        return;
      TerrainFormHeightPointProperties	props = this.Props;
      if (props == null)
        return;
      TextProperties	tp = props.TextProps;
      if (tp == null)
        return;
      Graphics	g = null;
      try
      {
        bool	visible = viewMan.ViewMap.ViewForm.Visible;
        double	textHeight = 0.25, textWidth = 0.25;
        // Only unscaled text needs measuring, because its world size depends on the view scale.
        // Scaled text keeps the fixed 0.25 size.
        if (!props.TextProps.TextData.Scaled && Torvolio.CyCore.Application.ActiveView?.ViewMap?.ViewForm != null)
        {
          double	width = 0, height = 0;	// these dimensions gives information about text dimension, which has now to be placed
                                // one needs the point of line in that size to be adjusted to proper world size based
                                // on the current scale of the viewman...
          double	viewScale = 1;
          Form mainForm = Torvolio.CyCore.Application.ActiveView?.ViewMap?.ViewForm as Form;

          // A hidden view form is shown briefly so a Graphics can be created. A maximized main
          // window may lose that state meanwhile, so it is remembered here and restored below.
          bool needRestore = mainForm != null && mainForm.WindowState == FormWindowState.Maximized && !visible;

          // Hmmmm. We also don't know the size of form yet.
          // But that's necessary to calculate text dimension.
          if (!visible)
            viewMan.ViewMap.ViewForm.Visible = true;// We need to show it for a moment
          g = f.CreateGraphics();
          if (!visible)
            viewMan.ViewMap.ViewForm.Visible = false;

          // The text box is measured for a single "X" and multiplied by the view scale. For
          // example, a height of 0.004 at scale 100 gives 0.4 world units. If measuring fails, the
          // 0.25 defaults stay.
          if (V2DText.GetTextBoxDIN(g, tp.Font, "X", ref width, ref height))
          {
            viewScale = viewMan.Scale;
            textHeight = (props.TextProps.TextData.Scaled ? 0.25 : (height) * viewScale);
            textWidth = (props.TextProps.TextData.Scaled ? 0.25 : (width) * viewScale);
            // The Graphics is also disposed in the finally block, so it can be disposed twice on
            // this path.
            g.Dispose();
          }

            if (needRestore)
                ((Form)Torvolio.CyCore.Application.ActiveView.ViewMap.ViewForm).WindowState = FormWindowState.Maximized;
        }
        // we now know the height means length of letter O or X

        // Hide the form to avoid open of output window. We use it only to get the graphics.
        // The current form is hidden, we must hide the new form too
        if (!visible)
        {
          Form form = viewMan.ViewMap.ViewForm;
          form.Hide();
          form.Visible = false;
        }

        // Half-arm of the cross is a quarter of the measured text width. With the scaled default
        // of 0.25 the arms reach 0.0625 either side of the point. The same offset later places the
        // auto text just below the cross.
        this.dyv = textWidth * 0.25;
        Vector3	point = props.Point;
        Torvolio.CyGUI.Drawing.LineProperties	lineProps = new Torvolio.CyGUI.Drawing.LineProperties(Torvolio.CyGUI.Drawing.LineProperties.Default);
        lineProps.LineColor	= tp.Color;
        Torvolio.CyGUI.Drawing.LineProperties properties = lineProps;
        // The cross is built from two diagonals through the point, at the point's own z.
        viewMan.InsertLineSegment((BaseObject) this, new Vector3(point.x - this.dyv, point.y - this.dyv, point.z), new Vector3(point.x + this.dyv, point.y + this.dyv, point.z), properties, V2DObjectBehaviorFlags.HARD | V2DObjectBehaviorFlags.STATIC);
        viewMan.InsertLineSegment((BaseObject) this, new Vector3(point.x + this.dyv, point.y - this.dyv, point.z), new Vector3(point.x - this.dyv, point.y + this.dyv, point.z), properties,  V2DObjectBehaviorFlags.HARD | V2DObjectBehaviorFlags.STATIC);
        // The transformation follows the point, so the mutation origin reports this position.
        this.transformation.MoveTo(point);
      }
      finally
      {
        if (g != null)
          g.Dispose();
      }
    }

    /// <summary>
    /// Inserts the 3d representation of the object into the given view.
    /// </summary>
    public override void Insert3DRep(ViewMan3D viewMan)
    {
    }

    /// <summary>
    /// Override of 'IBaseObject.Clone', creates a deep copy of the object.
    /// </summary>
    /// <returns>A new instance of the object</returns>
    public override object Clone()
    {
      // Clone gets a fresh identity. CloneUndo keeps the guid so the undo copy stands for the same
      // object.
      return new TerrainFormHeightPoint(this){ objectGuid = Guid.NewGuid() };
    }

    /// <summary>
    /// Override of 'IBaseObject.CloneUndo', creates a copy of the object to be used for undo.
    /// </summary>
    /// <returns>A new instance of the object</returns>
    public override object CloneUndo()
    {
      return new TerrainFormHeightPoint(this);
    }

    /// <summary>
    /// Returns the object's type name to use in the GUI.
    /// </summary>
    public override string GetTypeName(TypeNameCase nameCase)
    {
      switch (nameCase)
      {
        case TypeNameCase.Singular:
          return ResourceHelper.GetString("strTerrainFormHeightPoint");
        case TypeNameCase.Plural:
          return ResourceHelper.GetString("strTerrainFormHeightPointPlural");
      }
      return base.GetTypeName(nameCase);
    }

    /// <summary>
    /// Prepares the 'CyDialog'
    /// </summary>
    public override System.Collections.IList PreparePageDialog(CyDialogPageArgs args)
    {
      if (args == null)
        return null;
      args.PageDialog.Text = ResourceHelper.GetString("strTerrainDlgTitle");
      System.Collections.IList	pageExtenders = this.AddDialogPages(args);
      args.PageDialog.DataEventHandling = PageEventHandlingType.CONFIRMED | PageEventHandlingType.FIRE_APPLIED_DATA;
      return pageExtenders;
    }

    /// <summary>
    /// Returns the instance of the class which represents the 3D geometry of this object in the scene.
    /// </summary>
    public override Torvolio.CyVisu.Public.ISceneNode GetVisualizationObject()
    {
      return this.visualizationObject;
    }

    public override void ConstructSolidGeometry()
    {
    }

    public override void Move(Vector3 translation, bool createUndoEntry)
    {
      this.Props.Point.Translate(translation);
      this.ConstructSolidGeometry();
      base.Move(translation, createUndoEntry);
    }

    public override Vertex3List HeightPoints
    {
      get
      {
        Vertex3List	geometry = new Vertex3List(1);
        Vertex3	vertex = new Vertex3();
        vertex.Position.CopyValuesFrom(this.Props.Point);
        vertex.Normal.SetValues(0.0, 0.0, 1.0);
        // Texture coordinates repeat the plan position, as the hill's grid does.
        vertex.TextureCoordinate.SetValues(this.Props.Point.x, this.Props.Point.y);
        geometry.Add(vertex);
        return geometry;
      }
    }

    public override TerrainOp  CombineMode
    {
      get
      {
        return TerrainOp.Insert;
      }
    }

    public TerrainFormHeightPointProperties Props
    {
      get
      {
        return this.objectProps.GetTypedObject(typeof (TerrainFormHeightPointProperties)) as TerrainFormHeightPointProperties;
      }
    }
		
    public Vector3  GetAutoPosition(int childTextIndex)
    {
      Vector3	position = new Vector3(this.Props.Point);
      // The label sits one cross half-arm below the point. It is top-aligned and centered, so
      // it stays clear of the cross.
      position.y -= this.dyv;
      return position;
    }

    public string  GetAutoText(int childTextIndex)
    {
      // The elevation is formatted with the configured unit when there is one. Otherwise it falls
      // back to meters with two decimals.
      Unit	unit = GlobalConfig.Units[1];
      if (unit != null)
        return unit.FormatValue(this.Props.Point.z, true);
      return String.Format("{0:F2} m", this.Props.Point.z);
    }

    public double  GetAutoAngle(int childTextIndex)
    {
      return 0.0;
    }

    public Torvolio.CyGUI.Drawing.HAlignment  GetAutoHAlign(int childTextIndex)
    {
      return Torvolio.CyGUI.Drawing.HAlignment.Center;
    }

    public Torvolio.CyGUI.Drawing.VAlignment  GetAutoVAlign(int childTextIndex)
    {
      return Torvolio.CyGUI.Drawing.VAlignment.Top;
    }

    public override bool PrepareForCopying(bool notifyDereferencedObjects, Torvolio.CyCore.Collections.BaseObjectCollList origs, Torvolio.CyCore.Collections.BaseObjectCollList copies)
    {
      bool	result = base.PrepareForCopying(notifyDereferencedObjects, origs, copies);
      if (result)
      {
        // A copy is matched to its original by the same index in both lists.
        int	idx = copies.IndexOf(this);
        TerrainFormHeightPoint	orig = (idx < 0 ? null : origs[idx]) as TerrainFormHeightPoint;
        if (!(orig != null && orig.objectFoil != null))
          return true;
        BHeightPointText	hpText = orig.GetTextObject();
        if (hpText == null)
          return true;
        // The text is skipped when it is already part of the copy set, so it is not duplicated.
        if (origs.Contains(hpText))
          return true;
        BHeightPointText	newHpText = null;
        if (hpText.IsMutableBy(Modifications.Copy))
          newHpText = hpText.Clone() as BHeightPointText;
        if (newHpText != null)
        {
          newHpText.Tag = hpText;
          origs.Add(hpText);
          copies.Add(newHpText);
          // If the text copy cannot prepare, both list entries are removed again. The point itself
          // still counts as prepared.
          if (!newHpText.PrepareForCopying(false, origs, copies))
          {
            origs.Remove(hpText);
            copies.Remove(newHpText);
            return result;
          }
          CopyObjectsEventArgs	args = new CopyObjectsEventArgs(copies);
          orig.Document.FireObjectsCopyingEvent(args);
        }
      }
      return result;
    }

    private BHeightPointText GetTextObject()
    {
      if (this.objectFoil == null)
        return null;
      foreach (IBaseObject child in this.objectFoil.BaseObjectList)
      {
        BHeightPointText	text = child as BHeightPointText;
        if (text != null)
        {
          if (text.Parent == this)
            return text;
        }
      }
      return null;
    }

    public override Vector3 GetMutationOrigin(Modifications modification)
    {
      return this.transformation.ExtractTranslate();
    }

    /// <summary>
    /// The linked text takes the dialog's text settings. It is removed and reinserted in the views
    /// so the new font shows.
    /// </summary>
    protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      BHeightPointText	hpText = this.GetTextObject();
      if (hpText != null)
      {
        hpText.TextProps.CopyValuesFrom(this.Props.TextProps);
        this.Document.ViewManRemove(hpText, false);
        hpText.TextProps.CreateFontObject();
        this.Document.ViewManInsert(hpText, true);
      }
    }
    #endregion Methods
  }

  /// <summary>
  /// Class containing settings for the terrain object 'point'.
  /// </summary>
  [Serializable()]
  public class TerrainFormHeightPointProperties :
    AECProperties,
    Torvolio.CyGUI.Base.ICyDialogPageProvider,
    Torvolio.CyGUI.Base.ICyDialogDefaultsProvider
  {
    #region Fields (3) 

    private Torvolio.CyMath.Vector3 point;
    private readonly Torvolio.CyCore.Text.TextProperties textProps;

    #endregion Fields 
	
    #region Constructors (3) 

    /// <summary>
    /// Constructor; it initializes an empty properties object.
    /// </summary>
    public TerrainFormHeightPointProperties(): this(Torvolio.CyMath.Vector3.zeroVector)
    {
    }

    public TerrainFormHeightPointProperties(Torvolio.CyMath.Vector3 newPoint): base(typeof(TerrainFormHeightPoint), 0)
    {
      // The point is copied, so later changes to the caller's vector do not move this object.
      this.point = new Torvolio.CyMath.Vector3(newPoint);
      this.textProps = new Torvolio.CyCore.Text.TextProperties(typeof (TerrainFormHeightPoint), 0);
      // New points default to scaled text with a world height of 0.2.
      this.textProps.TextData.Scaled = true;
      this.textProps.TextData.WorldHeight = 0.2;
    }

    /// <summary>
    /// Copy/Clone Constructor.
    /// </summary>
    /// <param name="source">The source to be cloned</param>
    public TerrainFormHeightPointProperties(TerrainFormHeightPointProperties source): base(source)
    {
      if (source == null)
        throw new Torvolio.PrilaZo.BaseArgumentNullException("source", "Trying to initialize a 'TerrainFormHeightPointProperties' object using a null reference.");
      else
      {
        this.point = (Torvolio.CyMath.Vector3) source.point.Clone();
        this.textProps = new Torvolio.CyCore.Text.TextProperties(source.textProps);
      }
    }

    protected TerrainFormHeightPointProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context): base(info, context)
    {
      this.point = (Torvolio.CyMath.Vector3) info.GetValue("Point", typeof (Torvolio.CyMath.Vector3));
      this.textProps = (Torvolio.CyCore.Text.TextProperties) info.GetValue("TextProps", typeof (Torvolio.CyCore.Text.TextProperties));
    }

    #endregion Constructors 

    #region Methods (10) 

    ///<summary>
    /// Copies the whole data set from this object to the destination
    ///</summary>
    ///<param name="destination">The target of the copying action</param>
    public override void  CopyValuesTo(Torvolio.CyGUI.Base.CyDialogData destination)
    {
      if (destination == null)
        throw new Torvolio.PrilaZo.BaseArgumentNullException("destination");
      if (destination == this)
        return;
      TerrainFormHeightPointProperties	dest = destination as TerrainFormHeightPointProperties;
      if (dest == null)
        throw new Torvolio.PrilaZo.BaseArgumentException("Parameter has not type 'TerrainFormHeightPointProperties'.", "destination");
      base.CopyValuesTo(destination);
      this.CopyLocalValuesTo(dest);
    }

    private void CopyLocalValuesTo(TerrainFormHeightPointProperties destination)
    {
      destination.point.CopyValuesFrom(this.point);
      this.textProps.CopyValuesTo(destination.textProps);
    }

    public bool AddDialogPages(Torvolio.CyGUI.Base.CyDialogPageArgs args)
    {
      Torvolio.CyGUI.Base.AddDialogPagesEventArgs	eventArgs = new AddDialogPagesEventArgs(args);
      this.FireAddingDialogPages(eventArgs);

      this.FireAddedDialogPages(eventArgs);
      return true;
    }

    public bool ReadDefaults(Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs)
    {
      bool	result = true;
      Torvolio.PrilaZo.Configuration.CyConfigCategory	cat = eventArgs.ConfigCategory;
      if (cat != null)
      {
        Torvolio.PrilaZo.Configuration.CyConfigOption	option = cat.Options["Point"];
        // A missing stored point resets the position to a new zero vector rather than keeping the
        // old one.
        if (option != null && option.Value != null)
          this.point = (Torvolio.CyMath.Vector3) option.Value;
        else
          this.point = new Torvolio.CyMath.Vector3();
        this.textProps.ReadDefaults(eventArgs);
      }
      else
        result = false;
      return result;
    }

    public bool WriteDefaults(Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs)
    {
      Torvolio.PrilaZo.Configuration.CyConfigCategory	cat = eventArgs.ConfigCategory;
      if (cat == null)
        return false;

      Torvolio.PrilaZo.Configuration.CyConfigOption   opt = cat.Options["Point", true];
      if (opt != null)
        opt.Value = this.point;

      // write defaults of text, which will be generated automatically
      Torvolio.CyCore.Collections.BasePropertiesCollList   bpcl = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BHeightPointText),0);
      if ((bpcl != null) && (bpcl.Count > 0))
      {
        Torvolio.CyCore.Text.TextProperties  props = bpcl.GetTypedObject(typeof(Torvolio.CyCore.Text.TextProperties)) as Torvolio.CyCore.Text.TextProperties;
        if(props!=null)
          props.CopyValuesFrom(this.textProps);
        if(props!=null)
          props.WriteDefaults(new CyDialogDefaultsEventArgs(props, true));
      }
      this.textProps.WriteDefaults(eventArgs);
      // Changes are written to storage only here, once all options are set.
      return cat.Configuration.PersistChanges();
    }
	
    /// <summary>
    /// Override of 'IBaseObject.Clone', creates a deep copy of the object.
    /// </summary>
    /// <returns>A new instance of the object</returns>
    public override object  Clone()
    {      
      return new TerrainFormHeightPointProperties(this);	     	      
    }

    public override void  GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
    {
      base.GetObjectData(info, context);
      info.AddValue("Point", this.point);
      info.AddValue("TextProps", this.textProps);
    }

    #endregion Methods 

    #region Properties (2) 

    public Torvolio.CyMath.Vector3 Point
    {
      get
      {
        return this.point;
      }
      set
      {
        this.point = value;
      }
    }

    public Torvolio.CyCore.Text.TextProperties TextProps
    {
      get
      {
        return this.textProps;
      }
    }

    #endregion Properties 
  }
}
