#region Using directives.
using System;
using System.Collections.Generic;
using System.Drawing.Design;
using System.Drawing.Imaging;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.Serialization;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.Configuration;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Serialization;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.TypeConversion;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Validation;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.ElementControls;
using Brivelin.CyGUI.ElementControls.ColorControls;
using Brivelin.CyGUI.ElementControls.MaterialControls;
using Brivelin.CyGUI.Controls;
using Brivelin.CyGUI.PropertyEditor;
using Brivelin.CyGUI.Resources;
using Brivelin.CyGUI.Visualization;
using Brivelin.CyVisu.Public;
using Brivelin.CyVisu.Public.Scenery;
using Brivelin.CyVisu.Public.Primitives;
using Brivelin.CyVisu.Public.Graphs;
using Brivelin.CyVisu.Public.Profiles;
using Brivelin.CySolid;
using Brivelin.CySolid.Csg;
using Brivelin.CyAEC;
using Brivelin.CyAEC.Materials;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Visualization;
using Brivelin.CyAEC.Visualization.Collections;
#endregion


namespace Brivelin.CyAEC.Elements.SolidConstruction
{
  /// <summary>
  /// The properties for the aecSolid dialog.
  /// </summary>
  [Serializable]
  public class SolidConstructionProperties : SolidProperties, ICyDialogDefaultsProvider
  {
    #region Public constructor methods.
    /// <summary>
    /// Create a new <see cref="SolidConstructionProperties"/> using default values.
    /// </summary>
    /// <param name="primitiveType">The primitive type of the leaf node.</param>
    public SolidConstructionProperties(PrimitiveType primitiveType) : base(typeof(BaseSolidConstruction),
      primitiveType)
    {
      preferedPageDialog = PageDialogType.PropertyEditor;

      flags = SolidConstructionFlags.None;
      lineProps = new LineProperties();
      // The list starts with one identity transform so that a single-leaf tree has one transform
      // per material.
      texTransformList = new Transform3DList(1);
      texTransformList.Add(new Transform3D());
    }

    /// <summary>
    /// Create a new <see cref="SolidConstructionProperties"/> using an existing object.
    /// </summary>
    /// <param name="source">The source object.</param>
    public SolidConstructionProperties(SolidConstructionProperties source) : base(source)
    {
      if (source == null) throw new BaseArgumentNullException("source");

      flags = source.flags;
      lineProps = new LineProperties(source.lineProps);
      // Copy() gives this object its own list, so later merges or splits here never change the
      // source's transforms.
      texTransformList = source.texTransformList.Copy();
    }
    #endregion


    #region Serialization constructor methods.
    /// <summary>
    /// Create a new <see cref="SolidConstructionProperties"/> using serialization data.
    /// </summary>
    protected SolidConstructionProperties(SerializationInfo info, StreamingContext context) : base(info, context)
    {
      // Flags are read back as an Int32, matching GetObjectData, which stores the enum value under
      // the same key.
      flags = (SolidConstructionFlags) info.GetInt32("flags");
      lineProps = (LineProperties) info.GetValue("lineProps", typeof(LineProperties));
      texTransformList = (Transform3DList) info.GetValue("texTransformList", typeof(Transform3DList));
    }
    #endregion


    #region Public methods.
    /// <summary>
    /// Copies the data of the object to the destination object.
    /// The destination object must be of the same type.
    /// </summary>
    /// <param name="destination">The destination object.</param>
    public override void CopyValuesTo(CyDialogData destination)
    {
      if (destination == null) throw new BaseArgumentNullException("destination");
      if (destination == this) return;

      SolidConstructionProperties dest = destination as SolidConstructionProperties;
      if (dest == null)
        throw new BaseArgumentException("Parameter has not type 'SolidConstructionProperties'.", "destination");

      base.CopyValuesTo(dest);

      dest.flags = this.flags;
      // Values are copied into the destination's existing objects, because lineProps and
      // texTransformList are readonly and cannot be replaced.
      dest.lineProps.CopyValuesFrom(this.lineProps);
      dest.texTransformList.CopyValuesFrom(this.texTransformList);
    }

    /// <summary>
    /// Gets the category name (used for configuration) of this object.
    /// </summary>
    /// <param name="categoryType">The requested category type.</param>
    public override string GetCategoryName(CyConfigCategoryType categoryType)
    {
      // 100 is used here only as a marker for "no primitive type found"; in that case an empty
      // category name is returned.
      PrimitiveType pt = (PrimitiveType) 100;
      CsgNodeSolid node = this.selectedNode as CsgNodeSolid;
      CsgNodeSolid root = this.solidTree.Root as CsgNodeSolid;
      // A root that is a single leaf takes precedence over the selected node, so a simple solid
      // always uses its own primitive type.
      if (root != null && root.IsLeaf)
        pt = root.PrimitiveType;
      else if (node != null)
        pt = node.PrimitiveType;
      if (pt == (PrimitiveType) 100)
        return String.Empty;

      return GlobalConfig.GetCategoryName(categoryType, type, (int) pt, this);
    }
    #endregion


    #region ICyDialogDefaultsProvider interface members.
    /// <summary>
    /// Reads the defaults from the given category object.
    /// </summary>
    /// <param name="eventArgs">The event arguments.</param>
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory category = eventArgs.ConfigCategory;
      if (category != null) {
        CsgNodeSolid root = this.solidTree.Root as CsgNodeSolid;
        if (root != null && root.IsLeaf)
          root.ReadDefaults(category);
        lineProps.ReadDefaults(eventArgs);
      }

      // When the list is still empty, a material is taken from the user materials or created from
      // the database default.
      if (materials.Count == 0) {
        AECMaterial userMaterial = AECManager.UserMaterials[UniqueTypeDescription, this.subType, 0];
        if (userMaterial == null)
          userMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName(
            "aecMatSolidConstruction"), false, true);

        materials.Add(userMaterial);
      }

      // This second check covers the case where the material above could not be added and the list
      // stayed empty.
      if (materials.Count == 0) {
        this.CreateDefaultMaterials();
      }

      // Materials may still be filled in when no category was given, but the call reports success
      // only when a category existed.
      return (category != null);
    }

    /// <summary>
    /// Writes the defaults to the given category object.
    /// </summary>
    /// <param name="eventArgs">The event arguments.</param>
    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory category = eventArgs.ConfigCategory;

      if (category == null)
        return false;

      CsgNodeSolid node = this.selectedNode as CsgNodeSolid;
      CsgNodeSolid root = this.solidTree.Root as CsgNodeSolid;
      if (root != null && root.IsLeaf)
        root.WriteDefaults(category);
      else if (node != null)
        node.WriteDefaults(category);
      lineProps.WriteDefaults(eventArgs);

      // Only the first material is stored as the user default; any other materials of a combined
      // solid are not saved.
      if (materials.Count > 0) {
        AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, subType, 0,
          materials[0] as AECMaterial));
        AECManager.UserMaterials.Write();
      }

      return category.Configuration.PersistChanges();
    }
    #endregion


    #region Public interface members.
    /// <summary>
    /// Gets the preview object.
    /// </summary>
    public override object PreviewObject
    {
      get
      {
        return previewObject;
      }
    }

    /// <summary>
    /// Creates the preview object.
    /// </summary>
    public override void CreatePreviewObject()
    {
      // Create the 3d representation of the new generic primitive.
      if (previewObject == null) {
        // The preview is built once from the dialog data objects; later calls only push the
        // current values into it.
        previewObject = new BaseSolidConstruction(null, this.DialogDataObjects, true);
        previewObject.ConstructSolidGeometry();
      }
      else
        previewObject.ApplyDataToObject(this, null);

      // Show it in the 3D view window if available.
      if (preview3D != null) {
        // The scene is cleared first so the preview never shows two copies of the object.
        preview3D.Scene.ClearScene();
        preview3D.Scene.AddObject(previewObject.GetVisualizationObject());

        // Show all visible objects!
        preview3D.ShowAll();
      }
    }

    /// <summary>
    /// Updates the geometry and the dialog.
    /// </summary>
    /// <param name="eventArgs">The event arguments.</param>
    public override void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
    {
      // Check if the preview has been created before.
      if (previewObject == null) {
        previewObject = new BaseSolidConstruction(null, this.DialogDataObjects, true);
        previewObject.ConstructSolidGeometry();
      }
      else
        previewObject.ApplyDataToObject(this, eventArgs);

      // Now update the 3D geometry.
      if (preview3D != null) {
        preview3D.Scene.ClearScene();
        preview3D.Scene.AddObject(previewObject.GetVisualizationObject());

        // Finally redraw the 3D preview manually.
        preview3D.Refresh();
      }
    }

    /// <summary>
    /// Clones this object.
    /// </summary>
    public override object Clone()
    {
      return new SolidConstructionProperties(this);
    }

    /// <summary>
    /// Returns object data needed for serialization.
    /// </summary>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);

      info.AddValue("flags", this.flags);
      info.AddValue("lineProps", this.lineProps);
      info.AddValue("texTransformList", this.texTransformList);
    }
    #endregion


    #region Internal members.
    /// <summary>
    /// Creates all materials needed in the <see cref="SolidConstructionProperties.materials"/> list for the
    /// given object.
    /// </summary>
    public override void CreateDefaultMaterials()
    {
      // Existing visualization materials are disposed before clearing, so none are kept alive
      // after the list is emptied.
      if (materials.Count > 0) {
        materials.DisposeVisuMaterials();
        materials.Clear();
      }

      AECMaterial material = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName(
        "aecMatSolidConstruction"), false, true);

      this.materials.Add(material);
    }

    /// <summary>
    /// Gets the property object that holds the texture transformation matrix.
    /// </summary>
    public override Transform3DList TextureTransformList
    {
      get
      {
        return texTransformList;
      }
    }
    #endregion


    #region Public properties.
    /// <summary>
    /// Gets / sets a flag which defines whether the construction's material should be drawn.
    /// </summary>
    public bool ShowMaterial
    {
      get { return FlagSet.AllFlagsSet(flags, SolidConstructionFlags.ShowMaterial); }
      set
      {
        // The enum is turned into an int for FlagSet and cast back; the ShowMaterial bit is the
        // only one changed.
        int newFlags = (int) this.flags;
        if (value)
          FlagSet.SetFlag(ref newFlags, (int)SolidConstructionFlags.ShowMaterial);
        else
          FlagSet.RemoveFlag(ref newFlags, (int)SolidConstructionFlags.ShowMaterial);
        this.flags = (SolidConstructionFlags) newFlags;
      }
    }

    /// <summary>
    /// Gets / sets a <see cref="LineProperties"/> object that defines the construction's edge properties.
    /// </summary>
    [AssignableProperty(typeof(ResourceHelper), "strContourLineProps", AssignablePropertyType.Get)]
    public LineProperties LineProps
    {
      get
      {
        return this.lineProps;
      }
    }

    /// <summary>
    /// Gets a <see cref="Transform3DList"/> that defines the texture transformation matrices.
    /// The contents of this list has to reflect the state of the solid tree.
    /// </summary>
    public Transform3DList TexTransformList
    {
      get { return texTransformList; }
    }
    #endregion


    #region Public Csg methods.
    /// <summary>
    /// Creates a new <see cref="Solid"/> from the internal CsgTree.
    /// </summary>
    public Solid CreateSolid()
    {
      // A single leaf is computed without texture transforms; a combined tree passes the list so
      // each leaf can find its own transform.
      if (this.solidTree.Root.IsLeaf)
        return this.solidTree.Root.ComputeSolid(null);

      return this.solidTree.Root.ComputeSolid(this.texTransformList);
    }

    /// <summary>
    /// Generates a merged CSG solid tree from a tight connection of this construction
    /// and the given one.
    /// If the list of objects contains more than one element, they will all be merged using
    /// the unite operation.
    /// </summary>
    /// <param name="operands">A list of objects holding the second operand of the
    /// binary boolean operation.</param>
    /// <param name="booleanOperation">The operation identifier.</param>
    public void MergeTrees(List<BaseSolidConstruction> operands, BooleanOperation booleanOperation)
    {
      if (operands == null || operands.Count == 0)
        return;

      // Uniting several operands in one step builds a wider tree than chaining binary operations
      // one after another.
      if (operands.Count > 1 && booleanOperation == BooleanOperation.Unite) {
        // Try to achieve a wider tree, which is the desirable for this special case!
        List<CsgTree> operand2 = new List<CsgTree>(operands.Count);
        foreach (BaseSolidConstruction bsc in operands)
          operand2.Add(bsc.SolidProps.SolidTree);

        this.solidTree = new CsgTree(this.solidTree, operand2);
      }
      else
        this.solidTree = new CsgTree(this.solidTree, operands[0].SolidProps.SolidTree, booleanOperation);

      // The loop starts at 1 because leaf 0 is this construction's own tree. Leaf n takes the
      // materials of operands[n - 1], with its indices shifted by the current material count.
      // Example: with 2 materials here, leaf 1 refers to materials from index 2 onward. This
      // assumes every operand adds exactly one leaf.
      int loop = 1;
      int n = this.solidTree.Root.Leaves.Count;
      for (; loop < n; loop++) {
        this.solidTree.Root.Leaves[loop].FixMaterialIndices(this.materials.Count);
        this.materials.AddRange(operands[loop - 1].SolidProps.materials.Copy());
        this.texTransformList.AddRange(operands[loop - 1].SolidProps.texTransformList.Copy());
      }
    }

    /// <summary>
    /// Performs and applies the separation of the leaf with the given index
    /// from the common tree. The leaf will be converted to the new root node.
    /// </summary>
    public bool SeparateLeaf(int leafIndex)
    {
      if (this.solidTree == null || this.solidTree.Root == null ||
        this.solidTree.Root.IsLeaf == true)
        return false;

      // Indices outside the range of leaves, including negative ones, return false and leave the
      // tree unchanged.
      if (leafIndex < 0 || leafIndex >= this.solidTree.Root.Leaves.Count)
        return false;

      // Build a new tree with the leaf as new root!
      this.solidTree = new CsgTree(this.solidTree.Root.Leaves[leafIndex]);
      // Update the material and texture list.
      overrideUnusedMaterials(false);

      return true;
    }

    /// <summary>
    /// Performs and applies the isolation of the given leaf from the common tree.
    /// The leaf will be converted to the new root node.
    /// </summary>
    public bool IsolateLeaf(CsgTreeNode leaf)
    {
      if (this.solidTree == null || this.solidTree.Root == null)
        return false;
      if (leaf == null)
        return false;

      // Build a new tree with the leaf as new root!
      this.solidTree = new CsgTree(leaf);
      // Update the material and texture list.
      overrideUnusedMaterials(false);

      return true;
    }

    /// <summary>
    /// Performs the splitting of the root node by the given splitting plane.
    /// </summary>
    /// <param name="splitPlane">The splitting plane equation.</param>
    public bool SplitRoot(Plane splitPlane)
    {
      if (this.solidTree == null || this.solidTree.Root == null)
        return false;

      // Build a new tree with the root as the single leaf and connect this construction's solid tree
      // as left operand and the new root node as the right operand.
      this.solidTree = new CsgTree(this.solidTree, splitPlane);
      return true;
    }

    /// <summary>
    /// Creates an image preview of the object.
    /// </summary>
    /// <param name="width">The image width.</param>
    /// <param name="height">The image height.</param>
    public System.Drawing.Image CreatePreviewImage(int width, int height)
    {
      if (this.previewObject == null) {
        if (this.DialogDataObjects == null) {
          List<BaseProperties> l = new List<BaseProperties>(1);
          // When there are no dialog data objects, this object itself is passed in, so the preview
          // shares its data and no copy is made.
          l.Add(this); // Unfortunately we cannot easily clone this object.

          previewObject = new BaseSolidConstruction(null, l, true);
        }
        else
          previewObject = new BaseSolidConstruction(null, this.DialogDataObjects, true);

        previewObject.ConstructSolidGeometry();
      }
      else
        previewObject.ApplyDataToObject(this, null);

      return SceneManager.CreatePreviewForObject(previewObject.GetVisualizationObject(), width, height);
    }

    /// <summary>
    /// Optimizes the list of used materials plus the according texture transformation list.
    /// First all unused materials are removed. Then materials that are nearly equal to another material
    /// with a nearly equal texture transformation are merged, and the indices of the solid tree leaves
    /// are adapted accordingly.
    /// </summary>
    public void OptimizeMaterials()
    {
      if (this.solidTree == null || this.solidTree.Root == null)
        return;
      try {
        // Unused materials are removed first, so the merge below only deals with materials the
        // tree really uses.
        overrideUnusedMaterials(true);

        // Now perform a better check if several materials could be merged.
        // First create a new material list, storing new indices for unique materials.
        // Second check of which material indices the materials of the original list are substituted.
        AECMaterialList newMaterials = null;
        List<int> oldIndices = new List<int>(materials.Count);
        List<int> newIndices = new List<int>(materials.Count);

        // For each material that is not yet marked as a duplicate, every other material with a
        // near-equal texture transform is marked. oldIndices holds the duplicate's index, and
        // newIndices holds the index of the material it is merged into.
        for (int loop1 = 0; loop1 < materials.Count; loop1++) {
          AECMaterial mat1 = materials[loop1] as AECMaterial;
          Transform3D trans1 = texTransformList[loop1];
          if (mat1 == null || trans1 == null)
            throw new BaseInvalidOperationException("Invalid material or texture transformation reference.");

          // Tag keeps the original index, so it can still be found after materials are removed
          // from the list.
          mat1.Tag = loop1; // Store a reference to the original index, used for sorting out if the index has changed.

          if (newMaterials == null || newMaterials.ContainsReference(mat1) == false) {
            // Search for a material, who should be substituted.
            for (int loop2 = 0; loop2 < materials.Count; loop2++) {
              AECMaterial mat2 = materials[loop2] as AECMaterial;
              Transform3D trans2 = texTransformList[loop2];
              if (loop1 != loop2 && mat1.NearEqual(mat2) && trans1.NearEqual(trans2)) {
                if (newMaterials == null)
                  newMaterials = new AECMaterialList(materials.Count);
                if (newMaterials.ContainsReference(materials[loop2]) == false) {
                  newMaterials.Add(materials[loop2]);
                  oldIndices.Add(loop2);
                  newIndices.Add(loop1);
                }
              }
            }
          }
        }

        // trailerIndices holds the indices that are kept; these map to themselves before they are
        // renumbered below.
        List<int> trailerIndices;
        if (newMaterials == null)
          trailerIndices = new List<int>(materials.Count);
        else
          trailerIndices = new List<int>(materials.Count - newMaterials.Count);

        // Create a new trailer index map of all the indices that are not substituted.
        for (int loop1 = 0; loop1 < materials.Count; loop1++) {
          AECMaterial mat = materials[loop1] as AECMaterial;
          if (mat == null)
            throw new BaseInvalidOperationException("Invalid material reference.");

          if (newMaterials == null || newMaterials.ContainsReference(mat) == false)
            trailerIndices.Add(loop1);
        }

        if (newMaterials != null && newMaterials.Count > 0) {
          foreach (IAECMaterial mat in newMaterials) {
            mat.DisposeVisuMaterial();
            materials.Remove(mat);
          }

          // Transforms are dropped at the same indices as the removed materials, so both lists
          // stay aligned.
          Transform3DList newTransformList = new Transform3DList(materials.Count);
          for (int loop = 0; loop < texTransformList.Count; loop++)
            if (oldIndices.Contains(loop) == false)
              newTransformList.Add(texTransformList[loop]);

          texTransformList.Clear();
          texTransformList.AddRange(newTransformList);

          oldIndices.AddRange(trailerIndices);
          newIndices.AddRange(trailerIndices);

          // Now sort the newIndices according to the new material list.
          for (int loop = 0; loop < materials.Count; loop++) {
            int origIndex = (int) materials[loop].Tag;
            if (origIndex != loop)
              for (int loop2 = 0; loop2 < newIndices.Count; loop2++)
                if (newIndices[loop2] == origIndex)
                  newIndices[loop2] = loop;
          }

          this.solidTree.Root.FixMaterialIndices(oldIndices, newIndices);
        }
      }
      catch (Exception e) {
        // Any failure is logged and not passed on. Changes made before the failure stay in place.
        Logging.Log(this, e);
      }
    }
    #endregion


    #region Utility methods.
    /// <summary>
    /// Checks if all materials in the solid are used by any solid tree node.
    /// If not, the unused materials are removed and the solid tree indices are adapted.
    /// </summary>
    /// <param name="overrideManagerMaterials">Set <c>true</c> if the visualization materials
    /// of the removed materials should be disposed.</param>
    private void overrideUnusedMaterials(bool overrideManagerMaterials)
    {
      if (this.solidTree == null || this.solidTree.Root == null)
        return;

      // Get a list of the indices that are really in use.
      List<int> usedIndices = this.solidTree.Root.CollectUsedMaterialIndices();
      // Now check if any other material of the material list is not used at all.
      if (usedIndices.Count < materials.Count) {
        List<int> indexMap = new List<int>(usedIndices.Count);
        AECMaterialList newMaterials = new AECMaterialList(usedIndices.Count);
        Transform3DList newTransformations = new Transform3DList(usedIndices.Count);
        foreach (int ix in usedIndices) {
          if (ix >= 0 && ix < materials.Count) {
            // Add returns the new position, so indexMap[i] is the compacted index of
            // usedIndices[i].
            indexMap.Add(newMaterials.Add(materials[ix] as AECMaterial));
            // A leaf that has no transform gets an identity transform, so the new lists stay the
            // same length.
            if (ix >= this.texTransformList.Count)
              newTransformations.Add(new Transform3D());
            else
              newTransformations.Add(this.texTransformList[ix]);
          }
        }

        if (overrideManagerMaterials) {
          foreach (IAECMaterial mat in this.materials)
            if (newMaterials.ContainsReference(mat) == false)
              mat.DisposeVisuMaterial();
        }
        this.materials.Clear();
        this.materials.AddRange(newMaterials);
        this.texTransformList.Clear();
        this.texTransformList.AddRange(newTransformations);

        // Leaf indices are rewritten last, after both lists have been rebuilt in the same order.
        this.solidTree.Root.FixMaterialIndices(usedIndices, indexMap);
      }
    }
    #endregion


    #region Private members.
    /// <summary>
    /// The construction flags.
    /// </summary>
    private SolidConstructionFlags flags;
    /// <summary>
    /// The edge line properties.
    /// </summary>
    private readonly LineProperties lineProps;
    /// <summary>
    /// The texture transformation matrices.
    /// </summary>
    private readonly Transform3DList texTransformList;
    /// <summary>
    /// The preview object.
    /// </summary>
    private BaseSolidConstruction previewObject;
    #endregion
  } // Brivelin.CyAEC.Elements.SolidConstruction.SolidConstructionProperties
} // Brivelin.CyAEC.Elements.SolidConstruction
