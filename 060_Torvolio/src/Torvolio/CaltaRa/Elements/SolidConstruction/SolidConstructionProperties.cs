/*
 * Holds the editable settings of a solid built from a CSG tree: option flags, contour line
 * properties, a cached preview object, and a texture transform list that is kept parallel to the
 * material list by index. The CSG operations replace solidTree with a new tree and then realign
 * materials and texture transforms with the material indices stored in the tree's leaves, through
 * FitMaterialsToLeaf and OptimizeMaterials. Defaults are read and written per configuration
 * category, chosen from the primitive type of a leaf root or else of the selected node. The
 * preview methods build a BaseSolidConstruction on first use and afterwards only reapply this
 * object's data to it.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Drawing;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Serialization;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Base;

using Torvolio.CySolid;
using Torvolio.CySolid.Csg;

using Torvolio.CyVisu.Public;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.SolidConstruction;

namespace Torvolio.CaltaRa.Elements.SolidConstruction
{
	/// <summary>
	/// SolidConstructionProperties
	/// </summary>
	[Serializable]
	public class SolidConstructionProperties : SolidProperties, Torvolio.CyGUI.Base.ICyDialogDefaultsProvider
	{
		#region Member variables and constants
		
		/// <summary>
		/// Bit set of SolidConstructionFlags; only ShowMaterial is changed in this class.
		/// </summary>
		SolidConstructionFlags flags;
		
		/// <summary>
		/// Readonly, so copying values into another instance changes its existing line properties
		/// in place rather than replacing them.
		/// </summary>
		private readonly Torvolio.CyGUI.Drawing.LineProperties contourLineProps;
		
		// Texture transformation
		private readonly Torvolio.CyMath.Collections.Transform3DList textureTransformList;

		// Preview object
		private BaseSolidConstruction solidConstruction;

		#endregion

		#region Construction

		/// <summary>
		/// Starts with one Transform3D so that material index 0 has a matching texture transform.
		/// </summary>
		public SolidConstructionProperties(PrimitiveType primitiveType)
			: base(typeof(BaseSolidConstruction), primitiveType)
		{
			preferedPageDialog = PageDialogType.Kind3;

			flags = SolidConstructionFlags.None;
			contourLineProps = new Torvolio.CyGUI.Drawing.LineProperties();
			textureTransformList = new Transform3DList(1);
			textureTransformList.Add(new Transform3D());
		}

		/// <summary>
		/// Line properties and texture transforms are copied, not shared. The preview object is not
		/// copied, so a copy builds its own on first preview.
		/// </summary>
		public SolidConstructionProperties(SolidConstructionProperties source)
			: base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}

			flags = source.flags;
			contourLineProps = new Torvolio.CyGUI.Drawing.LineProperties(source.contourLineProps);
			textureTransformList = source.textureTransformList.Copy();
		}

        /// <summary>
        /// The keys read here must match the ones GetObjectData writes.
        /// </summary>
        protected SolidConstructionProperties(SerializationInfo info, StreamingContext context) 
            : base(info, context)
        {
			flags = (SolidConstructionFlags)info.GetInt32("flags");
			contourLineProps = (Torvolio.CyGUI.Drawing.LineProperties)info.GetValue("lineProps",
				typeof(Torvolio.CyGUI.Drawing.LineProperties));
			textureTransformList = (Torvolio.CyMath.Collections.Transform3DList)info.GetValue("texTransformList",
				typeof(Torvolio.CyMath.Collections.Transform3DList));
		}

		#endregion

		#region Cloning

		/// <summary>
		/// Copies the values of the properties to an other CyDialogData object.
		/// </summary>
		/// <param name="destination">The destination <see cref="CyDialogData"/> object.</param>

		public override void CopyValuesTo(CyDialogData destination)
		{
			// Throws when the destination is null or is not a SolidConstructionProperties.
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			// Copying onto itself would do nothing, so it returns early.
			if (destination == this)
				return;

			SolidConstructionProperties sc = destination as SolidConstructionProperties;
			if (sc == null)
			{
				throw new BaseArgumentException("Parameter has not type 'SolidConstructionProperties'.", "destination");
			}

			// Call base class method.
			base.CopyValuesTo(sc);

			// The copies go into the destination's existing instances, so references already held
			// to its LineProps or TexTransformList stay valid.
			sc.flags = flags;
			sc.contourLineProps.CopyValuesFrom(contourLineProps);
			sc.textureTransformList.CopyValuesFrom(textureTransformList);
		}

		#endregion

		#region Set/read/write defaults

		/// <summary>
		/// PrimitiveType 100 serves as a marker for "no type found". A root that is a single leaf
		/// wins over the selected node. For example, a union root with a selected box node yields
		/// the box's category. If neither applies, the result is an empty string.
		/// </summary>
		public override string GetCategoryName(CyConfigCategoryType categoryType)
		{
			PrimitiveType pType = (PrimitiveType)100;

			CsgNodeSolid sln = selectedNode as CsgNodeSolid;
			CsgNodeSolid rtn = solidTree.Root as CsgNodeSolid;
			if (rtn != null && rtn.IsLeaf)
			{
				pType = rtn.PrimitiveType;
			}
			else if (sln != null)
			{
				pType = sln.PrimitiveType;
			}

			if (pType == (PrimitiveType)100)
				return string.Empty;

			return GlobalConfig.GetCategoryName(categoryType, type, (int)pType, this);
		}

		/// <summary>
		/// Reads the user defaults.
		/// </summary>
		/// <param name="eventArgs">A <see cref="CyDialogDefaultsEventArgs"/>
		/// that contains the event data.</param>

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Reads node and line defaults only when a category is given. The material fallback
			// runs even without one.
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory != null)
			{
				CsgNodeSolid rtn = solidTree.Root as CsgNodeSolid;

				// Read solid node and contour line properties
				if (rtn != null && rtn.IsLeaf)
				{
					rtn.ReadDefaults(configCategory);
				}
				contourLineProps.ReadDefaults(eventArgs);
			}

			// Ensure there is a default material
			if (materials.Count == 0)
			{
				// Uses the stored user material for this type and subtype at slot 0, or the
				// database's default solid construction material if none is stored.
				AECMaterial mat = AECManager.UserMaterials[UniqueTypeDescription, subType, 0];
				if (mat == null)
				{
					mat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName(
						"aecMatSolidConstruction"), false, true);
				}
				materials.Add(mat);
			}

			// If there is still no material available, create a default one
			if (materials.Count == 0)
			{
				// Runs only if the list is still empty after the add above.
				CreateDefaultMaterials();
			}

			// True only when a configuration category was supplied, whether or not a material was
			// added.
			return (configCategory != null);
		}

		/// <summary>
		/// Writes the user defaults.
		/// </summary>
		/// <param name="eventArgs">A <see cref="CyDialogDefaultsEventArgs"/>
		/// that contains the event data.</param>

		public bool WriteDefaults(Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
				return false;

			// Uses the same precedence as GetCategoryName, so a value is written to the node whose
			// type chose the category.
			CsgNodeSolid sln = selectedNode as CsgNodeSolid;
			CsgNodeSolid rtn = solidTree.Root as CsgNodeSolid;
			if (rtn != null && rtn.IsLeaf)
			{
				rtn.WriteDefaults(configCategory);
			}
			else if (sln != null)
			{
				sln.WriteDefaults(configCategory);
			}
			contourLineProps.WriteDefaults(eventArgs);

			// Only the first material is stored as the user default, under slot 0, which is the
			// slot ReadDefaults looks up.
			if (materials.Count > 0)
			{
				AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, subType, 0,
					materials[0] as AECMaterial));
				AECManager.UserMaterials.Write();
			}

			// The result depends on whether the configuration persists its changes.
			return configCategory.Configuration.PersistChanges();
		}

		#endregion

		#region Implementation of CyGUI.Base.CyDialogData abstract members

		public override object PreviewObject
		{
			get
			{
				return solidConstruction;
			}
		}

		/// <summary>
		/// The first call builds the geometry from DialogDataObjects. Later calls push this
		/// object's current data into the cached object. The preview scene is then emptied and
		/// filled with only this object.
		/// </summary>
		public override void CreatePreviewObject()
		{
			if (solidConstruction == null)
			{
				solidConstruction = new BaseSolidConstruction(null, this.DialogDataObjects, true);
				solidConstruction.ConstructSolidGeometry();
			}
			else
				solidConstruction.ApplyDataToObject(this, null);
			
			if (preview3D != null)
			{
				// Clear scene
				preview3D.Scene.ClearScene();
				preview3D.Scene.AddObject(solidConstruction.GetVisualizationObject());
				preview3D.ShowAll();
			}
		}

		/// <summary>
		/// Same as CreatePreviewObject, but it passes the change event along and refreshes the view
		/// instead of calling ShowAll.
		/// </summary>
		public override void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (solidConstruction == null)
			{
				solidConstruction = new BaseSolidConstruction(null, this.DialogDataObjects, true);
				solidConstruction.ConstructSolidGeometry();
			}
			else
				solidConstruction.ApplyDataToObject(this, eventArgs);
			
			if (preview3D != null)
			{
				// Clear scene
				preview3D.Scene.ClearScene();
				preview3D.Scene.AddObject(solidConstruction.GetVisualizationObject());
				preview3D.Refresh();
			}
		}

		#endregion

		#region Implementation of base class Runtime.Serialization.ISerializable

		public override object Clone()
		{	
			return new SolidConstructionProperties(this);
		}
		
		/// <summary>
		/// flags is stored as its enum value; the deserializing constructor reads it back with
		/// GetInt32.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Call base class method.
			base.GetObjectData(info, context);

			info.AddValue("flags", flags);
			info.AddValue("lineProps", contourLineProps);
			info.AddValue("texTransformList", textureTransformList);
		}
		
		#endregion

		#region Public overrides

		/// <summary>
		/// Visualization materials are released before the list is cleared, and then one default
		/// material is added.
		/// </summary>
		public override void CreateDefaultMaterials()
		{	
			if (materials.Count > 0)
			{
				// release current VC materials
				materials.DisposeVisuMaterials();
				materials.Clear();
			}
			AECMaterial mat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName(
				"aecMatSolidConstruction"), false, true);
			materials.Add(mat);
		}

		public override Transform3DList TextureTransformList
		{
			get
			{
				return textureTransformList;
			}
		}

		#endregion

		#region Public properties

		/// <summary>
		/// The setter converts to int for the FlagSet helpers and back, so other bits are kept.
		/// </summary>
		public bool ShowMaterial
		{
			get
			{
				return Torvolio.PrilaZo.FlagSet.AllFlagsSet(flags, SolidConstructionFlags.ShowMaterial);
			}
			set
			{
				int f = (int)flags;
				if (value)
				{
					Torvolio.PrilaZo.FlagSet.SetFlag(ref f, (int)SolidConstructionFlags.ShowMaterial);
				}
				else
				{
					Torvolio.PrilaZo.FlagSet.RemoveFlag(ref f, (int)SolidConstructionFlags.ShowMaterial);
				}
				flags = (SolidConstructionFlags)f;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strContourLineProps", AssignablePropertyType.AnyDepth)]
		public Torvolio.CyGUI.Drawing.LineProperties LineProps
		{
			get
			{
				return contourLineProps;
			}
		}

		public Torvolio.CyMath.Collections.Transform3DList TexTransformList
		{
			get
			{
				return textureTransformList;
			}
		}

		#endregion

		#region Interface ICyAECExport

		/// <summary>
		/// A single leaf computes its solid without the texture list; a composite tree receives the
		/// whole list.
		/// </summary>
		public Solid CreateSolid()
		{
			if (solidTree.Root.IsLeaf)
			{
				return solidTree.Root.ComputeSolid(null);
			}
			return solidTree.Root.ComputeSolid(textureTransformList);
		}

		#endregion

		#region CSG operations

		/// <summary>
		/// A union of several operands becomes one n-ary node. Any other case combines only
		/// operands[0] with booleanOperation. The loop then pairs leaf i with operand i-1, with
		/// leaf 0 as this object's own. Before appending that operand's materials, it shifts the
		/// leaf's material indices by the current material count. Example: with 2 materials here
		/// and 3 on operand 0, leaf 1's indices move up by 2 and point to slots 2 to 4 of the
		/// resulting 5.
		/// </summary>
		public void MergeTrees(List<BaseSolidConstruction> operands, BooleanOperation booleanOperation)
		{
			if (operands == null || operands.Count == 0)
			{
				return;
			}

			if (operands.Count > 1 && booleanOperation == BooleanOperation.Union)
			{
				// Construct n-ary union from all the leaf nodes
				List<CsgTree> operandTrees = new List<CsgTree>(operands.Count);
				foreach (BaseSolidConstruction o in operands)
				{
					operandTrees.Add(o.SolidProps.SolidTree);
				}
				this.solidTree = new CsgTree(this.solidTree, operandTrees);
			}
			else
			{
				this.solidTree = new CsgTree(this.solidTree, operands[0].SolidProps.SolidTree, booleanOperation);
			}

			// Merge materials and texture transformations
			int lfc = solidTree.Root.Leaves.Count;
			for (int i = 1; i < lfc; ++i)
			{
				this.solidTree.Root.Leaves[i].FixMaterialIndices(this.materials.Count);

				this.materials.AddRange(operands[i - 1].SolidProps.materials.Copy());
				this.textureTransformList.AddRange(operands[i - 1].SolidProps.textureTransformList.Copy());
			}
		}

		/// <summary>
		/// Returns false for a missing tree, a root that is already a leaf, or an index outside the
		/// leaf range. Otherwise the chosen leaf becomes the root. Materials it no longer uses are
		/// dropped without disposing them.
		/// </summary>
		public bool SeparateLeaf(int leafIndex)
		{
			if (solidTree == null || solidTree.Root == null || solidTree.Root.IsLeaf)
				return false;

			if (leafIndex < 0 || leafIndex >= solidTree.Root.Leaves.Count)
				return false;

			// Make leaf root
			solidTree = new CsgTree(solidTree.Root.Leaves[leafIndex]);

			FitMaterialsToLeaf(false);

			return true;
		}

		/// <summary>
		/// Unlike SeparateLeaf, this accepts a root that is already a leaf and takes the node
		/// directly. It does not check that the node belongs to the tree.
		/// </summary>
		public bool IsolateLeaf(CsgTreeNode leaf)
		{
			if (solidTree == null || solidTree.Root == null)
				return false;

			if (leaf == null)
				return false;

			// Make leaf root
			solidTree = new CsgTree(leaf);

			FitMaterialsToLeaf(false);

			return true;
		}

		/// <summary>
		/// Wraps the current tree in a split by the plane and leaves materials and texture
		/// transforms unchanged.
		/// </summary>
		public bool SplitRoot(Plane splitPlane)
		{
			if (solidTree == null || solidTree.Root == null)
				return false;
				
			solidTree = new CsgTree(solidTree, splitPlane);

			return true;
		}

		#endregion

		#region Operations

		/// <summary>
		/// Without dialog data objects, this object alone is the data source. The preview object is
		/// cached in the same field the dialog preview uses.
		/// </summary>
		public Image CreatePreviewImage(int width, int height)
		{
			if (this.solidConstruction == null)
			{
				if (this.DialogDataObjects == null)
				{
					List<Torvolio.CyCore.BaseProperties> dataFrom = new List<Torvolio.CyCore.BaseProperties>(1);
					dataFrom.Add(this);
					this.solidConstruction = new BaseSolidConstruction(null, dataFrom, true);
				}
				else
					this.solidConstruction = new BaseSolidConstruction(null, this.DialogDataObjects, true);

				this.solidConstruction.ConstructSolidGeometry();
			}
			else
				this.solidConstruction.ApplyDataToObject(this, null);
			return SceneManager.CreatePreviewForObject(this.solidConstruction.GetVisualizationObject(), width, height);
		}

		/// <summary>
		/// First drops unused materials and disposes them. It then merges materials whose material
		/// and texture transform are both NearEqual to another's, and remaps the tree's indices.
		/// Exceptions are logged and swallowed, leaving any changes already made.
		/// </summary>
		public void OptimizeMaterials()
		{
			if (this.solidTree == null || this.solidTree.Root == null)
				return;

			try
			{
				FitMaterialsToLeaf(true);
			
				AECMaterialList removeMaterials = null;
				List<int> removeIndices = new List<int>(materials.Count);
				List<int> replaceIndices = new List<int>(materials.Count);

				// compute remove and replace indices
				for (int i = 0; i < materials.Count; ++i)
				{
					AECMaterial aecMat1 = materials[i] as AECMaterial;
					Transform3D tex1 = textureTransformList[i];

					if (aecMat1 == null || tex1 == null)
						throw new BaseInvalidOperationException("Invalid material or texture transformation reference.");

					// The original index is kept in Tag and read back after removals have shifted
					// positions.
					aecMat1.Tag = i;
					// A material already marked for removal does not mark others, so in a group of
					// equal materials the lowest index survives. With 0, 1 and 2 all equal, i=0
					// marks 1 and 2 for replacement by 0, and i=1 and i=2 are skipped.
					if ((removeMaterials == null) || !removeMaterials.ContainsReference(aecMat1))
					{
						for (int j = 0; j < materials.Count; ++j)
						{
							if (i != j && aecMat1.NearEqual(materials[j] as AECMaterial)
								&& tex1.NearEqual(textureTransformList[j]))
							{
								if (removeMaterials == null)
									removeMaterials = new AECMaterialList(materials.Count);
								// Keeps each material in the removal list once, so each removed
								// index has exactly one replacement index.
								if (!removeMaterials.ContainsReference(materials[j]))
								{
									removeMaterials.Add(materials[j]);
									removeIndices.Add(j);
									replaceIndices.Add(i);
								}
							}
						}
					}
				}

				// compute not-removed indices (needed for index adjusting)
				List<int> notRemIndices = (removeMaterials == null) ?
					new List<int>(materials.Count) :
					new List<int>(materials.Count - removeMaterials.Count);

				// Collects the original indices of the surviving materials.
				for (int i = 0; i < materials.Count; ++i)
				{
					AECMaterial aecMat1 = materials[i] as AECMaterial;
					if (aecMat1 == null)
						throw new BaseInvalidOperationException("Invalid material reference.");

					if ((removeMaterials == null) || !removeMaterials.ContainsReference(aecMat1))
					{
						notRemIndices.Add(i);
					}
				}

				if (removeMaterials != null && removeMaterials.Count > 0)
				{
					// remove materials and texture transformations

					foreach (IAECMaterial m in removeMaterials)
					{
						m.DisposeVisuMaterial();
						materials.Remove(m);
					}

					// Builds the new transform list in original index order, skipping removed
					// indices, so it stays parallel to the shortened material list.
					Transform3DList newTexTransfms = new Transform3DList(materials.Count);
					for (int i = 0; i < textureTransformList.Count; ++i)
					{
						if (!removeIndices.Contains(i))
						{
							newTexTransfms.Add(textureTransformList[i]);
						}
					}

					textureTransformList.Clear();
					textureTransformList.AddRange(newTexTransfms);

					// adjust remove and replace indices
					removeIndices.AddRange(notRemIndices);
					replaceIndices.AddRange(notRemIndices);
					for (int i = 0; i < materials.Count; ++i)
					{
						int origIdx = (int)materials[i].Tag;
						if (origIdx != i)
						{
							for (int j = 0; j < replaceIndices.Count; ++j)
							{
								if (replaceIndices[j] == origIdx)
									replaceIndices[j] = i;
							}
						}
					}

					// Applies the complete old-to-new index mapping to every leaf.
					solidTree.Root.FixMaterialIndices(removeIndices, replaceIndices);
				}
			}
			catch (Exception exc)
			{
				Torvolio.PrilaZo.Logging.Log(this, exc);
			}
		}

		#endregion

		#region Private methods

		/// <summary>
		/// Acts only when the tree uses fewer indices than there are materials. Kept materials go
		/// into a new list in the order of the used indices, and Add's return value gives each
		/// one's new position. Example: with 4 materials and used indices [3,1], the new list is
		/// [m3,m1] and the tree maps 3 to 0 and 1 to 1. A material without a texture transform gets
		/// a new Transform3D, and indices out of range are skipped.
		/// </summary>
		void FitMaterialsToLeaf(bool disposeUnused)
		{
			if (solidTree == null || solidTree.Root == null)
				return;

			List<int> usedMaterialIndices = solidTree.Root.CollectUsedMaterialIndices();
			if (usedMaterialIndices.Count < materials.Count)
			{
				List<int> replaceIndices = new List<int>(usedMaterialIndices.Count);
				AECMaterialList newMaterials = new AECMaterialList(usedMaterialIndices.Count);
				Transform3DList newTextureTransformations = new Transform3DList(usedMaterialIndices.Count);

				foreach (int usedMaterialIndex in usedMaterialIndices)
				{
					if (usedMaterialIndex >= 0 && usedMaterialIndex < materials.Count)
					{
						replaceIndices.Add(newMaterials.Add(materials[usedMaterialIndex] as AECMaterial));
						if (usedMaterialIndex >= textureTransformList.Count)
							newTextureTransformations.Add(new Transform3D());
						else
							newTextureTransformations.Add(textureTransformList[usedMaterialIndex]);
					}
				}

				// Only visualization materials of dropped entries are released. SeparateLeaf and
				// IsolateLeaf pass false.
				if (disposeUnused)
				{
					foreach (IAECMaterial m in materials)
					{
						if (!newMaterials.ContainsReference(m))
						{
							m.DisposeVisuMaterial();
						}
					}
				}

				materials.Clear();
				materials.AddRange(newMaterials);
				textureTransformList.Clear();
				textureTransformList.AddRange(newTextureTransformations);

				solidTree.Root.FixMaterialIndices(usedMaterialIndices, replaceIndices);
			}
		}

		#endregion
	}
}
