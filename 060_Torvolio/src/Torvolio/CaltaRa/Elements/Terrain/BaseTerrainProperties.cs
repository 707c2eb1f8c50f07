using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Materials;
using Torvolio.Preview;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Terrain
{
  /// <summary>
  /// Properties defining a rectangular terrain.
  /// </summary>
  [Serializable]
  public class BaseTerrainProperties
    : AECProperties,
      ICyDialogPageProvider,
      ICyDialogDefaultsProvider,
      ICyDialogPreviewProvider
  {
    /// <summary>
    /// Drives whether the environment adjusts the height or the stored height is used as is.
    /// </summary>
    private bool autoHeight;
    private double width;
    private double depth;
    private double height;
    private double translationX;
    private double translationY;
    private readonly Transform3D textureTransformBase;
    private readonly Transform3D textureTransformTop;
    private TorvolioPreview preview3D;
    private BaseTerrain previewObject;
    private readonly LineProperties lineProps;
    /// <summary>
    /// Always at least 1: the deserialization constructor, ReadDefaults and the Segments setter all
    /// raise anything below 1.
    /// </summary>
    private int segments;
    private const int kDefaultSegments = 1;
    /// <summary>
    /// Holds the base transform at index 0 and the top one at index 1, the same order as materials
    /// 0 and 1. Every constructor adds both in that order.
    /// </summary>
    private readonly Transform3DList textureTransformList = new Transform3DList(2);

    /// <summary>
    /// Creates a new BaseTerrainProperties.
    /// </summary>
    public BaseTerrainProperties()
      : this(true) { }

    /// <summary>
    /// Creates a new BaseTerrainProperties.
    /// </summary>
    public BaseTerrainProperties(bool createDefaultMaterials)
      : base(typeof(BaseTerrain), 0)
    {
      autoHeight = true;
      width = 100.0;
      depth = 100.0;
      // Differs from the ReadDefaults fallback of 1.0, so a fresh instance and one read from a
      // category without a "Height" option end up with different heights.
      height = 0.100;
      translationX = 0.0;
      translationY = 0.0;
      textureTransformBase = new Transform3D();
      textureTransformTop = new Transform3D();
      lineProps = new LineProperties(LineProperties.Default);
      segments = kDefaultSegments;
      // The list holds the same instances as the fields, so changing a field's matrix also shows
      // through TextureTransformList.
      textureTransformList.Add(textureTransformBase);
      textureTransformList.Add(textureTransformTop);
      if (createDefaultMaterials)
        CreateDefaultMaterials();
    }

    /// <summary>
    /// Creates a copy of the given instance.
    /// </summary>
    public BaseTerrainProperties(BaseTerrainProperties source)
      : base(source)
    {
      // Checked only after base(source) has already run with the same argument.
      if (source == null)
        throw new BaseArgumentNullException("source",
          "Trying to initialize a 'BaseTerrainProperties' object using a null reference.");
      autoHeight = source.autoHeight;
      width = source.width;
      depth = source.depth;
      height = source.height;
      translationX = source.translationX;
      translationY = source.translationY;
      // Deep copies, so changing the copy's texture mapping leaves the source unchanged.
      textureTransformBase = new Transform3D(source.textureTransformBase);
      textureTransformTop = new Transform3D(source.textureTransformTop);
      lineProps = new LineProperties(source.lineProps);
      segments = source.segments;
      // Without these adds a cloned instance would expose an empty TextureTransformList.
      textureTransformList.Add(textureTransformBase);
      textureTransformList.Add(textureTransformTop);
    }

    /// <summary>
    /// Support deserialization.
    /// </summary>
    protected BaseTerrainProperties(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      // Any missing or mistyped entry stops reading at that point and is swallowed. Fields after
      // it keep their defaults; the transforms and line properties are then created fresh and the
      // texture list is always filled.
      try
      {
        autoHeight = (bool)info.GetValue("AutoHeight", typeof(bool));
        width = (double)info.GetValue("Width", typeof(double));
        depth = (double)info.GetValue("Depth", typeof(double));
        height = (double)info.GetValue("Height", typeof(double));
        translationX = (double)info.GetValue("TransX", typeof(double));
        translationY = (double)info.GetValue("TransY", typeof(double));
        textureTransformBase = (Transform3D)info.GetValue("TexTransformBase", typeof(Transform3D));
        textureTransformTop = (Transform3D)info.GetValue("TexTransformTop", typeof(Transform3D));
        lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
        segments = (int)info.GetValue("Segments", typeof(int));
        // Guards against older or damaged data holding zero or negative segments.
        if (segments < 1)
          segments = 1;
      }
      catch
      {
        if (textureTransformBase == null)
          textureTransformBase = new Transform3D();
        if (textureTransformTop == null)
          textureTransformTop = new Transform3D();
        if (lineProps == null)
          lineProps = new LineProperties(LineProperties.Default);
      }
      textureTransformList.Add(textureTransformBase);
      textureTransformList.Add(textureTransformTop);
    }

    /// <summary>
    /// Copies this properties to the given non-null instance using Clone() or (deep) copy constructor.
    /// </summary>
    public override void CopyValuesTo(CyDialogData destination)
    {
      if (destination == null)
        throw new BaseArgumentNullException("destination");
      // Copying onto itself is a no-op, which also avoids copying transforms onto themselves.
      if (destination == this)
        return;

      // Cast the destination 
      BaseTerrainProperties eDestination = destination as BaseTerrainProperties;

      // If destination is of different type
      if (eDestination == null)
        throw new BaseArgumentException("Parameter has not type 'BaseTerrainProperties'.", "destination");

      // Copy AEC specific values.
      base.CopyValuesTo(destination);

      // For exact copy
      eDestination.autoHeight = autoHeight;
      eDestination.width = width;
      eDestination.depth = depth;
      eDestination.height = height;
      eDestination.translationX = translationX;
      eDestination.translationY = translationY;
      // Copies matrix values into the destination's own transforms rather than sharing instances.
      // The destination's TextureTransformList therefore keeps pointing at valid objects.
      textureTransformBase.CopyValuesTo(eDestination.textureTransformBase);
      textureTransformTop.CopyValuesTo(eDestination.textureTransformTop);
      lineProps.CopyValuesTo(eDestination.lineProps);
      eDestination.segments = segments;
    }

    /// <summary>
    /// Adds dialog pages to the given arguments object.
    /// </summary>
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
      // Subscribers to the adding event run before those of the added event. Both see the same
      // args object.
      FireAddingDialogPages(e);
      FireAddedDialogPages(e);
      return true;
    }

    /// <summary>
    /// Reads default values for this data object from the configuration.
    /// </summary>
    /// <param name="eventArgs">Use 'Configuration' to specify the configuration.
    /// Use 'ConfigCategory' to specify the category.</param>
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      bool result = true;
      // A null category makes this return false but still reaches the material fallback below, so
      // materials are never left empty.
      CyConfigCategory cat = eventArgs.ConfigCategory;
      if (cat != null)
      {
        CyConfigOption option = cat.Options["AutoHeight"];
        if (option != null && option.Value != null)
          autoHeight = (bool)option.Value;
        else
          autoHeight = true;
        option = cat.Options["Width"];
        if (option != null && option.Value != null)
          width = (double)option.Value;
        else
          width = 100.0;
        option = cat.Options["Depth"];
        if (option != null && option.Value != null)
          depth = (double)option.Value;
        else
          depth = 100.0;
        option = cat.Options["Height"];
        if (option != null && option.Value != null)
          height = (double)option.Value;
        else
          height = 1.0;
        option = cat.Options["TransX"];
        if (option != null && option.Value != null)
          translationX = (double)option.Value;
        else
          translationX = 1.0;
        option = cat.Options["TransY"];
        if (option != null && option.Value != null)
          translationY = (double)option.Value;
        else
          translationY = 1.0;
        // Line properties read from the same event args, so they share the category.
        lineProps.ReadDefaults(eventArgs);
        option = cat.Options["TexTransformBase"];
        if (option != null && option.Value != null)
        {
          Matrix4 transformation = (Matrix4)option.Value;
          textureTransformBase.Matrix = transformation;
        }
        else
          textureTransformBase.Matrix = Matrix4.identityMatrix;
        option = cat.Options["TexTransformTop"];
        if (option != null && option.Value != null)
        {
          Matrix4 transformation = (Matrix4)option.Value;
          textureTransformTop.Matrix = transformation;
        }
        else
          textureTransformTop.Matrix = Matrix4.identityMatrix;
        option = cat.Options["Segments"];
        if (option != null && option.Value != null)
          segments = (int)option.Value;
        else
          segments = kDefaultSegments;
        // Applied after reading, so a stored 0 or a negative value falls back to kDefaultSegments
        // (1).
        if (segments < 1)
          segments = kDefaultSegments;

        if (materials.Count > 0)
        {
          materials.DisposeVisuMaterials();
          materials.Clear();
        }

        // Base material.
        AECMaterial material = AECManager.UserMaterials[UniqueTypeDescription, 0, 0];
        if (material == null)
          material = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainBase"), false, true);
        // This may add null if the database cannot create the material. BaseMaterial would then
        // return that null.
        materials.Add(material);

        // Top material.
        material = AECManager.UserMaterials[UniqueTypeDescription, 0, 1];
        if (material == null)
          material = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainTop"), false, true);
        materials.Add(material);
      }
      else
        result = false;
      // Runs even when the category was null, so BaseMaterial and TopMaterial get database
      // materials rather than AECMaterial.Default.
      if (materials.Count == 0)
        CreateDefaultMaterials();
      return result;
    }

    /// <summary>
    /// Writes the values of this data object as defaults into the configuration.
    /// </summary>
    /// <param name="eventArgs">Use 'Configuration' to specify the configuration.
    /// Use 'ConfigCategory' to specify the category.</param>
    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory cat = eventArgs.ConfigCategory;
      if (cat == null)
        return false;
      // The true argument asks for the option to be created when missing, so the first save also
      // creates the entries.
      CyConfigOption option = cat.Options["AutoHeight", true];
      if (option != null)
        option.Value = autoHeight;
      option = cat.Options["Width", true];
      if (option != null)
        option.Value = width;
      option = cat.Options["Depth", true];
      if (option != null)
        option.Value = depth;
      option = cat.Options["Height", true];
      if (option != null)
        option.Value = height;
      option = cat.Options["TransX", true];
      if (option != null)
        option.Value = translationX;
      option = cat.Options["TransY", true];
      if (option != null)
        option.Value = translationY;
      lineProps.WriteDefaults(eventArgs);
      option = cat.Options["TexTransformBase", true];
      if (option != null)
        option.Value = textureTransformBase.Matrix;
      option = cat.Options["TexTransformTop", true];
      if (option != null)
        option.Value = textureTransformTop.Matrix;
      option = cat.Options["Segments", true];
      if (option != null)
        option.Value = segments;
      // Assumes at least two materials. With fewer, materials[1] throws.
      AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, 0, 0,
        materials[0] as AECMaterial));
      AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, 0, 1,
        materials[1] as AECMaterial));
      // User materials are written before the configuration is persisted. The return value
      // reflects only the configuration persist.
      AECManager.UserMaterials.Write();
      return cat.Configuration.PersistChanges();
    }

    /// <summary>
    /// Gets/sets the 3d preview to use for this dialog.
    /// </summary>
    public TorvolioPreview Preview3D
    {
      get { return preview3D; }
      set { preview3D = value; }
    }

    /// <summary>
    /// Gets the preview object currently created. 
    /// </summary>
    public object PreviewObject
    {
      get { return previewObject; }
    }

    /// <summary>
    /// Creates the object being previewed in a 3d view.
    /// </summary>
    public void CreatePreviewObject()
    {
      if (preview3D != null)
      {
        if (previewObject == null)
        {
          // A properties object without a parent still gets a document for its preview.
          Document doc = Application.ActiveDocument; // Default if this has no parent (yet).
          BaseObject parent = Parent as BaseObject;
          if (parent != null && parent.Document != null) // Get the document if possible.
            doc = parent.Document;
          // Created lazily once and reused by later updates.
          previewObject = new BaseTerrain(doc, this);
        }
        // Clearing first keeps only one terrain in the preview scene.
        preview3D.Scene.ClearScene();                 // Show current BaseTerrainProperties
        preview3D.Scene.AddObject(previewObject.CreateVisualizationObject());
        preview3D.ShowAll();
      }
    }

    /// <summary>
    /// Updates the object being previewed in a 3d view.
    /// </summary>
    /// <param name="eventArgs">Arguments causing the update.</param>
    public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
    {
      if (preview3D != null)
      {
        if (previewObject == null)
        {
          Document doc = Application.ActiveDocument; // Default if this has no parent (yet).
          BaseObject parent = Parent as BaseObject;
          if (parent != null && parent.Document != null) // Get the document if possible.
            doc = parent.Document;
          previewObject = new BaseTerrain(doc, this);
        }
        else
          previewObject.ApplyDataToObject(this, eventArgs);
        preview3D.Scene.ClearScene(); // BaseTerrainProperties
        preview3D.Scene.AddObject(previewObject.GetVisualizationObject());
        preview3D.Refresh();
      }
    }

    /// <summary>
    /// Creates a copy of this instance.
    /// </summary>
    public override object Clone()
    {
      return new BaseTerrainProperties(this);
    }

    /// <summary>
    /// Gets object data for serialization.
    /// </summary>
    /// <param name="info">Serialization info object.</param>
    /// <param name="context">Serialization context.</param>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
      info.AddValue("AutoHeight", autoHeight);
      info.AddValue("Width", width);
      info.AddValue("Depth", depth);
      info.AddValue("Height", height);
      info.AddValue("TransX", translationX);
      info.AddValue("TransY", translationY);
      info.AddValue("LineProps", lineProps);
      info.AddValue("TexTransformBase", textureTransformBase);
      info.AddValue("TexTransformTop", textureTransformTop);
      info.AddValue("Segments", segments);
    }

    /// <summary>
    /// Gets/sets whether the height of this object should be automatically adjusted by
    /// the current Env object, or fixed (set manually).
    /// </summary>
    public bool AutoHeight
    {
      get { return autoHeight; }
      set { autoHeight = value; }
    }

    /// <summary>
    /// Gets/sets the width of the terrain (x-direction, calculated as is, i.e. beginning with
    /// 'zero', not with the y-axis!).
    /// </summary>
    public double Width
    {
      get { return width; }
      set { width = value; }
    }

    /// <summary>
    /// Gets/sets the depth of the terrain (y-direction, calculated as is).
    /// </summary>
    public double Depth
    {
      get { return depth; }
      set { depth = value; }
    }

    /// <summary>
    /// Gets/sets the height of the terrain box (z-direction, calculated as is).
    /// </summary>
    public double Height
    {
      get { return height; }
      set { height = value; }
    }

    /// <summary>
    /// Gets/sets the <see cref="TranslationX"/> relative to the reference parent (i.e. BEnvironment).
    /// </summary>
    public double TranslationX
    {
      get { return translationX; }
      set { translationX = value; }
    }

    /// <summary>
    /// Gets/sets the <see cref="TranslationY"/> relative to the reference parent (i.e. BEnvironment).
    /// </summary>
    public double TranslationY
    {
      get { return translationY; }
      set { translationY = value; }
    }

    /// <summary>
    /// Gets the line properties determining line type, color, weight etc.
    /// </summary>
    public LineProperties LineProps
    {
      get { return lineProps; }
    }

    /// <summary>
    /// Gets the texture transformation to be applied to the base material for mapping.
    /// </summary>
    public Transform3D TextureTransformBase
    {
      get { return textureTransformBase; }
    }

    /// <summary>
    /// Gets the texture transformation to be applied to the top material for mapping.
    /// </summary>
    public Transform3D TextureTransformTop
    {
      get { return textureTransformTop; }
    }

    /// <summary>
    /// Gets the object's <see cref="T:Torvolio.CyAEC.Materials.AECMaterial"/> for base.
    /// </summary>
    public IAECMaterial BaseMaterial
    {
      get
      {
        // Index 0 is the base slot, filled first by ReadDefaults and CreateDefaultMaterials.
        if (Materials.Count > 0)
          return Materials[0];
        else
          return AECMaterial.Default; // Return default material.
      }
    }

    /// <summary>
    /// Gets the object's <see cref="T:Torvolio.CyAEC.Materials.AECMaterial"/> for top.
    /// </summary>
    public IAECMaterial TopMaterial
    {
      get
      {
        if (Materials.Count > 1)
          return Materials[1];
        else if (Materials.Count > 0)
          return Materials[0];
        else
          return AECMaterial.Default; // Return default material.
      }
    }

    /// <summary>
    /// Gets/sets the segment count of the deck.
    /// </summary>
    public int Segments
    {
      get { return segments; }
      set
      {
        segments = value;
        // Clamps instead of throwing, so any value of 1 or more is accepted and for example -3
        // becomes 1.
        if (segments < 1)
          segments = 1;
      }
    }

    /// <summary>
    /// Gets a collection of this context's texture transformation objects.
    /// </summary>
    public override Transform3DList TextureTransformList
    {
      get { return textureTransformList; }
    }

    /// <summary>
    /// Creates the default materials for this object. This overrides the
    /// base to create two default materials.
    /// </summary>
    public override void CreateDefaultMaterials()
    {
      // Remove existing materials.
      if (materials.Count > 0)
      {
        // Visualization materials are disposed before clearing, so they are released rather than
        // just dropped.
        materials.DisposeVisuMaterials();
        materials.Clear();
      }

      // Base material.
      AECMaterial material = AECManager.MaterialDatabase.CreateMaterial(
        AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainBase"), false, true);
      // A material the database fails to create is skipped. The list can then hold fewer than two
      // entries, and TopMaterial falls back to index 0.
      if (material != null)
        materials.Add(material);

      // Top material.
      material = AECManager.MaterialDatabase.CreateMaterial(
        AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainTop"), false, true);
      if (material != null)
        materials.Add(material);
    }
  }
}
