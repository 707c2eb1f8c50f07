/*
 * Holds the dialog data for a window construction: a frame and a glass material, a construction
 * file path, and a 3D preview. Both materials live in the inherited materials list, with the frame
 * at index 0 and the glass at index 1. ReadDefaults fills the list from the per-type user
 * materials or from database defaults. WriteDefaults stores the list back in the same slots. The
 * preview methods build a BaseWindowConstruction from the dialog data once and then re-apply the
 * data to it, replacing the preview scene's contents.
 */
using System;
using System.Runtime.Serialization;
using System.IO;

using Torvolio.Preview;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Base;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
	#region WindowConstructionProperties class

	[Serializable]
	public class WindowConstructionProperties : OpeningConstructionProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider, IAssignableObjectWithOptions
	{
		public WindowConstructionProperties()
			: base(typeof(BaseWindowConstruction), 0, true)
		{
		}

		public WindowConstructionProperties(bool createDefaultConstruction)
			: base(typeof(BaseWindowConstruction), 0,
				   createDefaultConstruction)
		{
		}

		public WindowConstructionProperties(WindowConstructionProperties source)
			: base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
		}

		protected WindowConstructionProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}


		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			// Copying onto itself is a no-op.
			if (destination == this)
				return;
			
			// Only the same type is accepted, and all copying is then left to the base class.
			WindowConstructionProperties dest = destination as WindowConstructionProperties;
			if (dest == null)
				throw new BaseArgumentException("Parameter has not type 'WindowConstructionProperties'.", "destination");

			base.CopyValuesTo(dest);
		}


		#region ICyDialogPageProvider members


		/// <summary>
		/// Fires the adding and added events with the same arguments, adds no page itself, and
		/// reports success in every case.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(eventArgs);

			FireAddedDialogPages(eventArgs);

			return true;
		}

		
		#endregion



		#region ICyDialogDefaultsProvider members


		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool bResult = base.ReadDefaults(eventArgs);
			
			// Only when the base read succeeded and the list is empty: each slot is looked up in
			// the user materials for this type and falls back to the database default. The frame
			// is added first so it ends up at index 0, which WriteDefaults relies on.
			if (bResult && materials.Count == 0)
			{
				AECMaterial material = AECManager.UserMaterials[this.UniqueTypeDescription, 0, /*Frame*/ 0];
				if (material == null)
					material = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatWindowConstructionFrame"), false, true);
				this.materials.Add(material);
				material = AECManager.UserMaterials[this.UniqueTypeDescription, 0, /*Glass*/ 1];
				if (material == null)
					material = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatWindowConstructionGlass"), false, true);
				this.materials.Add(material);
			}
			
			// Covers a failed base read, which skips the block above and would otherwise leave no
			// materials.
			if (materials.Count == 0)
			{
				CreateDefaultMaterials();
			}

			// Runs on every path, after the material list is settled.
			ValidateTexTransformations(-1);
			
			return bResult;
		}

		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool bResult = base.WriteDefaults(eventArgs);
			
			// Index 0 is saved to the frame slot and index 1 to the glass slot. For example, with
			// a single material only the frame slot is added, and Write still runs once.
			if (materials.Count > 0)
			{
				AECManager.UserMaterials.Add(new AECMaterialContainerElement(
					this.UniqueTypeDescription, 0, 0 /*Frame*/, materials[0] as AECMaterial));
			}
			if (materials.Count > 1)
			{
				AECManager.UserMaterials.Add(new AECMaterialContainerElement(
					this.UniqueTypeDescription, 0, 1 /*Glass*/, materials[1] as AECMaterial));
			}
			if (materials.Count > 0)
				AECManager.UserMaterials.Write();
			
			return bResult;
		}


		#endregion


		#region ICyDialogPreviewProvider members


		// Preview members
		TorvolioPreview preview3D;
		BaseWindowConstruction previewObject;


		public TorvolioPreview Preview3D
		{
			get { return preview3D; }
			set { preview3D = value; }
		}

		public object PreviewObject
		{
			get { return previewObject; }
		}

		/// <summary>
		/// Does nothing without a preview. The first call builds the object from DialogDataObjects,
		/// and later calls re-apply this data to it. The scene is cleared first so only one object
		/// is shown.
		/// </summary>
		public void CreatePreviewObject()
		{
			if (preview3D != null)
			{
				if (previewObject == null)
				{
					previewObject = new BaseWindowConstruction(null, null, null, Vector3.negativeUnitY, DialogDataObjects, true);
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
		/// Same flow as CreatePreviewObject, but it passes the change arguments on and calls
		/// Refresh instead of ShowAll.
		/// </summary>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (preview3D != null)
			{
				if (previewObject == null)
				{
					previewObject = new BaseWindowConstruction(null, null, null, Vector3.negativeUnitY, DialogDataObjects, true);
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


		#endregion




		#region Cloning


		/// <summary>
		/// Cloning goes through the copy constructor, so it copies exactly what the base copy does.
		/// </summary>
		public override object Clone()
		{
			return new WindowConstructionProperties(this);
		}


		#endregion

		
		#region ISerializable members


		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}

		#endregion





		public override void CreateDefaultMaterials()
		{
			// Visualization materials are disposed before the list is cleared, then the frame and
			// glass defaults are added in index order.
			if (materials.Count > 0)
			{
				materials.DisposeVisuMaterials();
				materials.Clear();
			}
			AECMaterial strMat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatWindowConstructionFrame"), false, true);
			materials.Add(strMat);
			
			AECMaterial glsMat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatWindowConstructionGlass"), false, true);
			materials.Add(glsMat);
		}


		#region Dialog data properties

		
		#region File Properties


		public override string ConstructionFile
		{
			get
			{
				// Stored relative to the window-construction category's default paths and returned
				// as absolute when that category exists.
				IFileTypeCategory category = IOManager.IOCategories[AECCategoryType.WindowConstructions];
				if (category != null)
					return category.DefaultPaths.GetAbsolutePath(constructionFile);
				return constructionFile;
			}
			set
			{
				// A path naming no existing file is ignored, so the previous value stays. If no
				// relative form is found, the given path is stored as is.
				if (File.Exists(value))
				{
					IFileTypeCategory category = IOManager.IOCategories[AECCategoryType.WindowConstructions];
					if (category != null)
					{
						constructionFile = category.DefaultPaths.GetRelativePath(value);
						if (constructionFile == null)
							constructionFile = value;
					}
					else
					{
						constructionFile = value;
					}
				}
			}
		}


		#endregion
		

		#region Misc Properties


		[AssignableProperty(typeof(ResourceHelper), "strWindowMaterials", AssignablePropertyType.ShapeProperty)]
		public AECMaterialList WindowMaterials
		{
			get { return materials; }
		}


		#endregion


		#endregion

		public void SettingValue(System.Reflection.PropertyInfo propertyInfo, System.Windows.Forms.UserControl optionsControl)
		{
		}
		public void SetValue(System.Reflection.PropertyInfo propertyInfo, System.Windows.Forms.UserControl optionsControl)
		{
		}


	}

	#endregion

}
