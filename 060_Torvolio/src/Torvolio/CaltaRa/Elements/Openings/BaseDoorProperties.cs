/*
 * Holds a door's settings on top of the generic opening properties: frame layout and sizes,
 * overlap, rebate, a texture transform for the frame, and one frame material at index 0 of the
 * inherited materials list. These values flow between dialog copies, serialization, config
 * defaults and clones through CopyFieldsTo, the serialization constructor and GetObjectData, and
 * ReadDefaults and WriteDefaults; all but CopyFieldsTo call the base first for inherited state.
 * WriteDefaults saves the frame material to the user material store, keyed by type description,
 * subtype and index 0, which is where ReadDefaults looks it up. A 3D preview builds a BaseDoor on
 * first use and reapplies these values on later calls, and GetFinalObjectDimensions derives the
 * object's size and vertical offset for each frame layout.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Base;
using Torvolio.Preview;

namespace Torvolio.CaltaRa.Elements.Openings
{
  /// <summary>Implements the standard properties of a door.</summary>
  [Serializable]
  public class BaseDoorProperties : OpeningObjectProperties, ICyDialogPageProvider, ICyDialogPreviewProvider
  {
    /// <summary>
    /// doorOverlap and doorRebate start at 0 and frameType at its enum default. The three frame
    /// sizes below have field initializers, so every constructor starts from 0.08, 0.06 and 0.02
    /// until it overwrites them.
    /// </summary>
    private double doorOverlap;
    private double doorRebate;
    private DoorFrameType frameType;
    private double frameWidth = 0.08;
    private double frameDepth = 0.06;
    private double revealDepth = 0.02;
    /// <summary>
    /// Owned by this instance. Copies receive its values through CopyValuesFrom instead of sharing
    /// the reference, and ReadDefaults sets its Matrix in place.
    /// </summary>
    private Transform3D frameTexTransform;
    /// <summary>
    /// Assigned from outside through Preview3D, and both preview methods do nothing while it is
    /// null. previewObject is created on the first preview call and reused after that.
    /// </summary>
    private TorvolioPreview preview3D;
    private BaseDoor previewObject;
    /// <summary>
    /// Overrides the inherited opening size: a new door is 1.0 wide and 2.0 high with a parapet
    /// height of 0. It also gets its own Transform3D, so ReadDefaults can set the Matrix without a
    /// null check.
    /// </summary>
    public BaseDoorProperties()
      : base(typeof(BaseDoor), 0)
    {
      width = 1.0;
      height = 2.0;
      parapetHeight = 0.0;
      frameTexTransform = new Transform3D();
    }
    /// <summary>The copy constructor.</summary>
    /// <param name="source">A source object to be copied.</param>
    /// <exception cref="T:Torvolio.CyUtil.BaseArgumentException">If the argument is null.</exception>
    public BaseDoorProperties(BaseDoorProperties source)
      : base((OpeningObjectProperties)source)
    {
      if (source == null)
      {
        throw new BaseArgumentNullException("source", "Trying to initialize a 'BaseDoorProperties' object using a null reference.");
      }
      // Inherited state goes through the OpeningObjectProperties copy constructor. CopyFieldsTo
      // then adds the door fields and a copy of the frame texture transform.
      source.CopyFieldsTo(this);
    }
    /// <summary>
    /// These keys are case-sensitive and must match GetObjectData exactly, including
    /// FrameTexTransform, the only capitalised one. A missing key makes GetValue throw.
    /// </summary>
    protected BaseDoorProperties(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      doorOverlap = (double)info.GetValue("doorOverlap", typeof(double));
      doorRebate = (double)info.GetValue("doorRebate", typeof(double));
      frameType = (DoorFrameType)info.GetValue("frameType", typeof(DoorFrameType));
      frameWidth = (double)info.GetValue("frameWidth", typeof(double));
      frameDepth = (double)info.GetValue("frameDepth", typeof(double));
      revealDepth = (double)info.GetValue("revealDepth", typeof(double));
      frameTexTransform = (Transform3D)info.GetValue("FrameTexTransform", typeof(Transform3D));
    }
    /// <summary>Refreshes the supplied dialog data object with these values.</summary>
    /// <param name="destination">Reference to a dialog data object.</param>
    /// <exception cref="P:Torvolio.CyGUI.Base.CyDialogData.ArgumentException">If the supplied object is not of class 'BaseDoorProperties'.</exception>
    public override void CopyValuesTo(CyDialogData destination)
    {
      if (destination == null)
      {
        throw new BaseArgumentNullException("destination");
      }
      if (object.ReferenceEquals(destination, this))
      {
        return;
      }
      BaseDoorProperties properties = destination as BaseDoorProperties;
      if (properties == null)
      {
        throw new BaseArgumentException("Parameter has not type 'BaseDoorProperties'.", "destination");
      }
      // Inherited opening values are copied through the base first, and the door fields follow.
      base.CopyValuesTo(properties);
      CopyFieldsTo(properties);
    }
    /// <summary>
    /// Raises the adding and added events with one shared args object, adds no pages itself, and
    /// always returns true.
    /// </summary>
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
      base.FireAddingDialogPages(eventArgs);
      base.FireAddedDialogPages(eventArgs);
      return true;
    }
    /// <summary>
    /// The base result is ignored. This method's own return value only tells whether a config
    /// category was present.
    /// </summary>
    public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      base.ReadDefaults(eventArgs);
      CyConfigCategory configCategory = eventArgs.ConfigCategory;
      if (configCategory == null)
      {
        // Without a category no user material can be looked up, so a door that has no material
        // still gets the built-in frame material. FrameMaterial expects index 0 to exist.
        if (materials.Count == 0)
        {
          CreateDefaultMaterials();
        }
        return false;
      }
      // Each option is optional, and a missing or null value keeps the current field. The frame
      // type is stored under the config key FrameLayout, not FrameType.
      CyConfigOption cyConfigOption = configCategory.Options["DoorOverlap"];
      if ((object)cyConfigOption != null && cyConfigOption.Value != null)
      {
        doorOverlap = (double)cyConfigOption.Value;
      }
      cyConfigOption = configCategory.Options["DoorRebate"];
      if ((object)cyConfigOption != null && cyConfigOption.Value != null)
      {
        doorRebate = (double)cyConfigOption.Value;
      }
      cyConfigOption = configCategory.Options["FrameLayout"];
      if ((object)cyConfigOption != null && cyConfigOption.Value != null)
      {
        frameType = (DoorFrameType)cyConfigOption.Value;
      }
      cyConfigOption = configCategory.Options["FrameWidth"];
      if ((object)cyConfigOption != null && cyConfigOption.Value != null)
      {
        frameWidth = (double)cyConfigOption.Value;
      }
      cyConfigOption = configCategory.Options["FrameDepth"];
      if ((object)cyConfigOption != null && cyConfigOption.Value != null)
      {
        frameDepth = (double)cyConfigOption.Value;
      }
      cyConfigOption = configCategory.Options["RevealDepth"];
      if ((object)cyConfigOption != null && cyConfigOption.Value != null)
      {
        revealDepth = (double)cyConfigOption.Value;
      }
      // Unlike the other keys, a missing transform resets the matrix to identity instead of
      // keeping the current one. Reading defaults therefore always overwrites any earlier texture
      // transform.
      cyConfigOption = configCategory.Options["FrameTexTransform"];
      if ((object)cyConfigOption != null && cyConfigOption.Value != null)
      {
        frameTexTransform.Matrix = (Matrix4)cyConfigOption.Value;
      }
      else
      {
        frameTexTransform.Matrix = Matrix4.identityMatrix;
      }
      // The frame material is only looked up when the list is empty, so a door that already has a
      // material keeps it. The lookup first tries the user material that WriteDefaults saved, then
      // a new material from the database default for the door-frame key. If both fail, the list
      // stays empty and FrameMaterial falls back to AECMaterial.Default.
      if (materials.Count == 0)
      {
        AECMaterial material = AECManager.UserMaterials[base.UniqueTypeDescription, subType, 0];
        if (material == null)
        {
          material = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatDoorFrame"), false, true);
        }
        if (material != null)
        {
          materials.Add(material);
        }
      }
      return true;
    }
    public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      // The base result is ignored; the return value comes only from PersistChanges at the end.
      base.WriteDefaults(eventArgs);
      CyConfigCategory configCategory = eventArgs.ConfigCategory;
      if (configCategory == null)
      {
        return false;
      }
      // Writes under the same keys ReadDefaults reads, including FrameLayout for the frame type,
      // and skips any key whose option comes back null.
      CyConfigOption cyConfigOption = configCategory.Options["DoorOverlap", true];
      if ((object)cyConfigOption != null)
      {
        cyConfigOption.Value = doorOverlap;
      }
      cyConfigOption = configCategory.Options["DoorRebate", true];
      if ((object)cyConfigOption != null)
      {
        cyConfigOption.Value = doorRebate;
      }
      cyConfigOption = configCategory.Options["FrameLayout", true];
      if ((object)cyConfigOption != null)
      {
        cyConfigOption.Value = frameType;
      }
      cyConfigOption = configCategory.Options["FrameWidth", true];
      if ((object)cyConfigOption != null)
      {
        cyConfigOption.Value = frameWidth;
      }
      cyConfigOption = configCategory.Options["FrameDepth", true];
      if ((object)cyConfigOption != null)
      {
        cyConfigOption.Value = frameDepth;
      }
      cyConfigOption = configCategory.Options["RevealDepth", true];
      if ((object)cyConfigOption != null)
      {
        cyConfigOption.Value = revealDepth;
      }
      cyConfigOption = configCategory.Options["FrameTexTransform", true];
      if ((object)cyConfigOption != null)
      {
        // Stores the Matrix4 rather than the Transform3D, to match the Matrix4 cast in
        // ReadDefaults.
        cyConfigOption.Value = frameTexTransform.Matrix;
      }
      // The user material store is written to disk on its own, apart from the config
      // persistence; without a frame material nothing is stored there.
      if (materials.Count > 0)
      {
        // The entry is keyed by type description, subType and index 0, exactly as ReadDefaults
        // looks it up.
        AECManager.UserMaterials.Add(new AECMaterialContainerElement(base.UniqueTypeDescription, subType, 0, materials[0] as AECMaterial));
        AECManager.UserMaterials.Write();
      }
      return configCategory.Configuration.PersistChanges();
    }
    /// <summary>
    /// Must be assigned before CreatePreviewObject or UpdatePreviewObject have any effect.
    /// </summary>
    public TorvolioPreview Preview3D
    {
      get
      {
        return preview3D;
      }
      set
      {
        preview3D = value;
      }
    }
    public object PreviewObject
    {
      get
      {
        return previewObject;
      }
    }
    /// <summary>
    /// On first use, the preview door is built from the dialog data objects and ApplyDataToObject
    /// is not called. Later calls push this object's values into the existing door, with null
    /// change args. The scene is then cleared and refilled with the door's visualization, and
    /// ShowAll is called.
    /// </summary>
    public void CreatePreviewObject()
    {
      if (preview3D != null)
      {
        if (previewObject == null)
        {
          previewObject = new BaseDoor(null, null, null, Vector3.negativeUnitY, base.DialogDataObjects, true);
        }
        else
        {
          previewObject.ApplyDataToObject(this, null);
        }
        preview3D.Scene.ClearScene();
        preview3D.Scene.AddObject(previewObject.GetVisualizationObject());
        preview3D.ShowAll();
      }
    }
    /// <summary>
    /// Follows the same flow as CreatePreviewObject, but passes the change args on to
    /// ApplyDataToObject and calls Refresh instead of ShowAll.
    /// </summary>
    public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
    {
      if (preview3D != null)
      {
        if (previewObject == null)
        {
          previewObject = new BaseDoor(null, null, null, Vector3.negativeUnitY, base.DialogDataObjects, true);
        }
        else
        {
          previewObject.ApplyDataToObject(this, eventArgs);
        }
        preview3D.Scene.ClearScene();
        preview3D.Scene.AddObject(previewObject.GetVisualizationObject());
        preview3D.Refresh();
      }
    }
    /// <summary>Creates a new object using the values in this object.</summary>
    /// <returns>Reference to the new object.</returns>
    public override object Clone()
    {
      return new BaseDoorProperties(this);
    }
    /// <summary>Populates a 'SerializationInfo' object with the data needed to serialize the target object.</summary>
    /// <param name="info">The 'SerializationInfo' to populate with data.</param>
    /// <param name="context">The destination for this serialization.</param>
    /// <exception cref="T:System.Security.SecurityException">If the caller doesn't have the 'SerializationFormatter' permission.</exception>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
      info.AddValue("doorOverlap", doorOverlap);
      info.AddValue("doorRebate", doorRebate);
      info.AddValue("frameType", frameType);
      info.AddValue("frameWidth", frameWidth);
      info.AddValue("frameDepth", frameDepth);
      info.AddValue("revealDepth", revealDepth);
      info.AddValue("FrameTexTransform", frameTexTransform);
    }
    /// <summary>Creates default materials for this object.</summary>
    public override void CreateDefaultMaterials()
    {
      if (materials.Count > 0)
      {
        materials.DisposeVisuMaterials();
        materials.Clear();
      }
      AECMaterial material = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatDoorFrame"), false, true);
      if (material != null)
      {
        materials.Add(material);
      }
    }
    internal override string DefaultObjectFile
    {
      get
      {
        return string.Format("*\\{0}", ResourceHelper.GetString("filDefaultDoorObject"));
      }
    }
    /// <summary>
    /// Derives the object's width, height and vertical offset from the opening size. Block
    /// subtracts the frame width, Enclosing subtracts the reveal depth and any other layout
    /// subtracts nothing; each then adds the overlap. Width loses two thicknesses and gains two
    /// overlaps, height only one of each, and adjustZ is always half of finalHeight minus height.
    /// </summary>
    public void GetFinalObjectDimensions(out double finalWidth, out double finalHeight, out double adjustZ)
    {
      switch (frameType)
      {
        case DoorFrameType.Block:
          // With the defaults (a 1.0 by 2.0 opening, frameWidth 0.08, overlap 0): width 1.0 − 0.16
          // = 0.84, height 2.0 − 0.08 = 1.92, adjustZ −0.04.
          finalWidth = width - 2.0 * frameWidth + 2.0 * doorOverlap;
          finalHeight = height - frameWidth + doorOverlap;
          adjustZ = -0.5 * frameWidth + 0.5 * doorOverlap;
          break;
        case DoorFrameType.Enclosing:
          // With a 1.0 by 2.0 opening, reveal depth 0.02 and no overlap: 0.96 by 1.98, adjustZ
          // −0.01.
          finalWidth = width - 2.0 * revealDepth + 2.0 * doorOverlap;
          finalHeight = height - revealDepth + doorOverlap;
          adjustZ = -0.5 * revealDepth + 0.5 * doorOverlap;
          break;
        default:
          // With an overlap of 0.01 on a 1.0 by 2.0 opening: 1.02 by 2.01, adjustZ 0.005.
          finalWidth = width + 2.0 * doorOverlap;
          finalHeight = height + doorOverlap;
          adjustZ = 0.5 * doorOverlap;
          break;
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strObjectFile", AssignablePropertyType.Double)]
    public override string ObjectFile
    {
      // The stored path is resolved against the Doors category's default paths. Without that
      // category, the stored string is returned unchanged.
      get
      {
        IFileTypeCategory iFileTypeCategory = IOManager.IOCategories[AECCategoryType.Doors];
        if (iFileTypeCategory != null)
        {
          return iFileTypeCategory.DefaultPaths.GetAbsolutePath(objectFile);
        }
        return objectFile;
      }
      set
      {
        // A path to a file that does not exist is ignored, and the previous value stays. Otherwise
        // the path is stored relative to the Doors default paths. When no relative path comes
        // back, or the category is missing, the full value is stored instead.
        if (File.Exists(value))
        {
          IFileTypeCategory iFileTypeCategory = IOManager.IOCategories[AECCategoryType.Doors];
          if (iFileTypeCategory != null)
          {
            objectFile = iFileTypeCategory.DefaultPaths.GetRelativePath(value);
            if (objectFile == null)
            {
              objectFile = value;
            }
          }
          else
          {
            objectFile = value;
          }
        }
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strDoorOverlap", AssignablePropertyType.Double)]
    public double DoorOverlap
    {
      get
      {
        return doorOverlap;
      }
      set
      {
        doorOverlap = value;
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strDoorRebate", AssignablePropertyType.Double)]
    public double DoorRebate
    {
      get
      {
        return doorRebate;
      }
      set
      {
        doorRebate = value;
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strFrameType", AssignablePropertyType.Double)]
    public DoorFrameType FrameType
    {
      get
      {
        return frameType;
      }
      set
      {
        frameType = value;
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strFrameWidth", AssignablePropertyType.Double)]
    public double FrameWidth
    {
      get
      {
        return frameWidth;
      }
      set
      {
        frameWidth = value;
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strFrameDepth", AssignablePropertyType.Double)]
    public double FrameDepth
    {
      get
      {
        return frameDepth;
      }
      set
      {
        frameDepth = value;
      }
    }
    [AssignableProperty(typeof(ResourceHelper), "strRevealDepth", AssignablePropertyType.Double)]
    public double RevealDepth
    {
      get
      {
        return revealDepth;
      }
      set
      {
        revealDepth = value;
      }
    }
    /// <summary>
    /// Reads index 0 of the material list, the slot that CreateDefaultMaterials and ReadDefaults
    /// fill. An empty list gives AECMaterial.Default instead of throwing.
    /// </summary>
    [AssignableProperty(typeof(ResourceHelper), "strFrameMaterial", AssignablePropertyType.AECMaterial)]
    public IAECMaterial FrameMaterial
    {
      get
      {
        if (this.Materials.Count > 0)
        {
          return this.Materials[0];
        }
        return AECMaterial.Default;
      }
    }
    /// <summary>
    /// Get-only: callers change the transform in place, and this instance is what CopyFieldsTo and
    /// serialization carry.
    /// </summary>
    [AssignableProperty(typeof(ResourceHelper), "strFrameTexTransform", AssignablePropertyType.Transform3D)]
    public Transform3D FrameTexTransform
    {
      get
      {
        return frameTexTransform;
      }
    }
    /// <summary>
    /// Both transforms are created if they are null, the source's own included, so CopyValuesFrom
    /// always works between two instances. The target keeps its own Transform3D and never shares
    /// the source's.
    /// </summary>
    private void CopyFieldsTo(BaseDoorProperties target)
    {
      target.doorOverlap = doorOverlap;
      target.doorRebate = doorRebate;
      target.frameType = frameType;
      target.frameWidth = frameWidth;
      target.frameDepth = frameDepth;
      target.revealDepth = revealDepth;
      if (target.frameTexTransform == null)
      {
        target.frameTexTransform = new Transform3D();
      }
      if (frameTexTransform == null)
      {
        frameTexTransform = new Transform3D();
      }
      target.frameTexTransform.CopyValuesFrom(frameTexTransform);
    }
  }
}
