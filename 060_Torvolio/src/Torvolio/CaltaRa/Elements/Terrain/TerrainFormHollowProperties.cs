/*
 * Holds the editable settings of a hollow terrain form (height, base rectangle, segment count,
 * line and fill styles, combine mode and a dialog-edit flag) and moves them between dialog copies,
 * stored configuration defaults and binary serialization. A dialog works on a clone and writes
 * edits back through CopyValuesTo. It drives a 3D preview by calling CreatePreviewObject first and
 * UpdatePreviewObject on each change, both of which build a TerrainFormHollow from this instance.
 * Serialization writes class version 11 and reads older streams by falling back from "RectF" to
 * the integer "Rect", and from plain FillProperties to HatchFillProperties.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;

using UI = Infragistics.Win.UltraWinTree;


using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;

using Torvolio.CyVisu.Public;

using Torvolio.Preview;
using Util = Torvolio.PrilaZo.Serialization.Util;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
  /// <summary>
  /// The version here must stay equal to c_classVersion, which GetObjectData writes and the
  /// deserializing constructor compares against to choose the fill format.
  /// </summary>
  [Serializable]
  [ClassVersion(11)]
  public class TerrainFormHollowProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
  {
    double height;
    Rect2 rect;
    int segments;

    /// <summary>
    /// The preview fields are runtime state only: the copy constructor, CopyValuesTo and
    /// GetObjectData all leave them out, so clones and loaded instances start without a preview.
    /// </summary>
    private TorvolioPreview preview3D;
    private TerrainFormHollow previewObject;

    private LineProperties lineProps;
    private HatchFillProperties fillProps;
    private TerrainOp combineMode;
    
    /// <summary>
    /// Copied by the copy constructor and CopyValuesTo but neither serialized nor kept in the
    /// defaults, so a deserialized instance always starts with false.
    /// </summary>
    bool editInDialog;

    //------------------------------------------------------------------------
    //------------------------------------------------------------------------
    private const int c_classVersion = 11;
    //------------------------------------------------------------------------
    public TerrainFormHollowProperties()
      : base(typeof(TerrainFormHollow), 0)
    {
      height = 1.0f;
      // Rect2 takes x, y, width and height here, the same order the deserializing constructor uses
      // for its fallback, giving a 6 by 6 base at (-3, 3).
      rect = new Rect2(-3.0f, 3.0f, 6.0f, 6.0f);
      // 13 is also the value ReadDefaults falls back to when no stored segment count exists.
      segments = 13;
      preview3D = null;
      previewObject = null;
      lineProps = new LineProperties(LineProperties.Default);
      fillProps = new HatchFillProperties(HatchFillProperties.Empty);
      combineMode = TerrainOp.Add;
      editInDialog = false;
    }
    //------------------------------------------------------------------------
    public TerrainFormHollowProperties(TerrainFormHollowProperties source)
      : base((AECProperties)source)
    {
      if (source == null)
        throw new BaseArgumentNullException("source", "Trying to initialize a 'TerrainFormHollowProperties' object using a null reference.");

      this.height = source.height;
      // The preview fields are not assigned, so they stay null and a copy never shares the
      // source's preview scene or object.
      this.rect = new Rect2(source.rect);
      this.segments = source.segments;

      this.lineProps = new LineProperties(source.lineProps);
      this.fillProps = new HatchFillProperties(source.fillProps);

      this.combineMode = source.combineMode;

      this.editInDialog = source.editInDialog;
    }
    //------------------------------------------------------------------------
    protected TerrainFormHollowProperties(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      // SerializationInfo.GetValue throws when an entry is absent, so a stream without "Height",
      // "Rect", "Segments", "LineProps" or "CombineMode" fails to load.
      height = (double)info.GetValue("Height", typeof(double));
      Rectangle r = (Rectangle)info.GetValue("Rect", typeof(Rectangle));
      // Streams written before "RectF" existed carry only the integer "Rect". It is converted to a
      // Rect2 and passed to Util.Deserialize as the fallback value for "RectF".
      rect = Util.Deserialize<Rect2>(info, "RectF", new Rect2(r.X, r.Y, r.Width, r.Height));
      segments = (int)info.GetValue("Segments", typeof(int));
      lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
      combineMode = (TerrainOp)info.GetValue("CombineMode", typeof(TerrainOp));

      try
      {
        // Data older than version 11 stored the fill as plain FillProperties, which is wrapped in
        // a HatchFillProperties. Version 11 and later store the hatch type directly under the same
        // name.
        if (DataVersion < c_classVersion)
        {
          FillProperties f = (FillProperties)info.GetValue("FillProps", typeof(FillProperties));
          fillProps = new HatchFillProperties(f);
        }
        else
        {
          fillProps = (HatchFillProperties)info.GetValue("FillProps", typeof(HatchFillProperties));
        }
      }
      catch (Exception ex)
      {
        // A failure while reading the fill is logged rather than rethrown, and the object loads
        // with a default-constructed hatch fill.
        Logging.Log(this, ex);
        fillProps = new HatchFillProperties();
      }
    }
    //------------------------------------------------------------------------
    public override void CopyValuesTo(CyDialogData destination)
    {
      // Copying onto itself returns early. The base values are copied before this class's own
      // fields, and the preview fields are not copied.
      if (destination == null)
        throw new BaseArgumentNullException("destination");

      if (destination == this)
        return;

      TerrainFormHollowProperties dst = (TerrainFormHollowProperties)destination;

      if (dst == null)
        throw new BaseArgumentException("Parameter has not type 'TerrainFormHollowProperties'.", "destination");

      base.CopyValuesTo(destination);

      dst.height = height;

      // Copies into the object dst.rect already refers to instead of replacing that reference;
      // line and fill styles are handled the same way.
      rect.CopyValuesTo(dst.rect);

      dst.segments = segments;
      
      lineProps.CopyValuesTo(dst.lineProps);
      fillProps.CopyValuesTo(dst.fillProps);

      dst.combineMode = combineMode;

      dst.editInDialog = editInDialog;
    }
    //------------------------------------------------------------------------
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      // No pages of its own are added. Subscribers to the adding and added events supply them,
      // both events receive the same argument object, and the method returns true regardless.
      AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);

      FireAddingDialogPages(e);
      
      FireAddedDialogPages(e);

      return true;
    }
    //------------------------------------------------------------------------
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      bool result = true;

      CyConfigCategory cc = eventArgs.ConfigCategory;
      if ((object)cc != null)
      {
        // Only height, segments, line, fill and combine mode come from the category; rect and
        // editInDialog keep their current values. A missing option or a null value resets the
        // field to its constructor default, and a null category returns false without changing
        // anything.
        CyConfigOption cy = cc.Options["Height"];
        if ((object)cy != null && ((object)cy.Value != null))
          height = (double)cy.Value;
        else
          height = 1.0f;

        cy = cc.Options["Segments"];
        if ((object)cy != null && ((object)cy.Value != null))
          segments = (int)cy.Value;
        else
          segments = 13;

        lineProps.ReadDefaults(eventArgs);
        fillProps.ReadDefaults(eventArgs);

        cy = cc.Options["CombineMode"];
        if ((object)cy != null && ((object)cy.Value != null))
          combineMode = (TerrainOp)cy.Value;
        else
          combineMode = TerrainOp.Add;
      }
      else
      {
        result = false;
      }

      return result;
    }
    //------------------------------------------------------------------------
    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory cc = eventArgs.ConfigCategory;
      if (cc == null)
        return false;

      // Uses the same option names as ReadDefaults, so written values read back into the same
      // fields; rect and editInDialog are not stored.
      CyConfigOption cy = cc.Options["Height", true];
      if ((object)cy != null)
        cy.Value = height;

      cy = cc.Options["Segments", true];
      if ((object)cy != null)
        cy.Value = segments;

      lineProps.WriteDefaults(eventArgs);
      fillProps.WriteDefaults(eventArgs);

      cy = cc.Options["CombineMode", true];
      if ((object)cy != null)
        cy.Value = combineMode;

      // The return value reports only whether the configuration persisted; the results of the line
      // and fill writes above are ignored.
      return cc.Configuration.PersistChanges();
    }
    //------------------------------------------------------------------------
    public TorvolioPreview Preview3D
    {
      get
      {
        return preview3D;
      }

      set
      {
        // While this is null, both CreatePreviewObject and UpdatePreviewObject return without
        // doing anything.
        preview3D = value;
      }
    }
    //------------------------------------------------------------------------
    public object PreviewObject
    {
      // Null until one of the preview methods runs while Preview3D is set.
      get { return previewObject; }
    }
    //------------------------------------------------------------------------
    /// <summary>
    /// Generates the preview object to show in the preview scene.
    /// </summary>
    public void CreatePreviewObject()
    {
      if (preview3D == null)
        return;

      // The preview object is created once and reused. Later calls only clear the scene and add a
      // newly created visualization.
      if (previewObject == null)
        previewObject = new TerrainFormHollow(this);

      preview3D.Scene.ClearScene();
      // Uses CreateVisualizationObject, whereas UpdatePreviewObject uses GetVisualizationObject on
      // the existing object.
      preview3D.Scene.AddObject(previewObject.CreateVisualizationObject());
      preview3D.ShowAll();
    }
    //------------------------------------------------------------------------
    /// <summary>
    /// Updates the preview object shown in the preview scene.
    /// </summary>
    public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
    {
      if (preview3D == null)
        return;

      // On the first call the object is built from these properties, which already hold the
      // change. Later calls push the change through ApplyDataToObject.
      if (previewObject == null)
      {
        previewObject = new TerrainFormHollow(this);
      }
      else 
      {
        previewObject.ApplyDataToObject(this, eventArgs);
      }

      // Only value changes rebuild and refresh the scene; any other reason updates the object's
      // data without redrawing here.
      if (eventArgs.Reason == DialogChangeReason.ValueChange)
      {
        preview3D.Scene.ClearScene();
        preview3D.Scene.AddObject(previewObject.GetVisualizationObject());
        preview3D.ShowAll();
        preview3D.Refresh();
      }
    }
    //------------------------------------------------------------------------
    public override object Clone()
    {
      // Goes through the copy constructor, so the clone starts without a preview.
      TerrainFormHollowProperties p = new TerrainFormHollowProperties(this);
      
      return (object)p;
    }
    //------------------------------------------------------------------------
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // DataVersion is set to the current class version before the base writes its data; the
      // reading constructor compares against this value to decide how to read "FillProps".
      DataVersion = c_classVersion;

      base.GetObjectData(info, context);

      info.AddValue("Height", height);
      info.AddValue("Segments", segments);
      info.AddValue("LineProps", lineProps);
      info.AddValue("FillProps", fillProps);
      info.AddValue("CombineMode", combineMode);

      // backward compatibility
      Rectangle rectGdi = new Rectangle((int)rect.leftBottom.x, (int)rect.leftBottom.y, (int)rect.Width, (int)rect.Height);
      // The integer casts truncate toward zero, so a left edge of -2.7 is stored as -2. The
      // full-precision rectangle goes under "RectF", which the reader tries first.
      info.AddValue("Rect", rectGdi);
      info.AddValue("RectF", rect);
    }
    //------------------------------------------------------------------------
    // Public Variables
    //------------------------------------------------------------------------
    /// <summary>
    /// Gets or sets the height value of the terrain form.
    /// </summary>
    public double Height 
  { 
    get { return height; }
    set { height = value;  }
  }
    
    //------------------------------------------------------------------------
    /// <summary>
    /// Gets or sets the base rect of the terrain form.
    /// </summary>
    public Rect2 Rect 
  { 
    get { return rect;  }
    // Stores the given reference; CopyValuesTo later copies into whatever object is set here.
    set { rect = value;  }
  }
    
    //------------------------------------------------------------------------
    /// <summary>
    /// Gets or sets the number of segments. 
    /// </summary>
    public int Segments 
  { 
    get { return segments;  }
    set { segments = value;  }
  }
  
    //------------------------------------------------------------------------
    /// <summary>
    /// Gets the line properties. 
    /// </summary>
    public LineProperties LineProps 
    { 
      // Get-only: callers change the style through the returned object, and the reference itself
      // cannot be replaced.
      get { return lineProps; }
    }
    
    //------------------------------------------------------------------------
    /// <summary>
    /// Gets the fill properties. 
    /// </summary>
    public HatchFillProperties FillProps 
    { 
      get { return fillProps; }
    }
    
		//------------------------------------------------------------------------
		/// <summary>
		/// Gets or sets the combine mode of the terrain form.
		/// </summary>
		public TerrainOp CombineMode
		{
			get { return combineMode; }
			set { combineMode = value; }
		}

    //------------------------------------------------------------------------
    /// <summary>
    /// If true, the terrain form is edited in the dialog.
    /// </summary>
    public bool EditInDialog
    {
      get { return editInDialog; }
      set { editInDialog = value; }
    }
}
}
