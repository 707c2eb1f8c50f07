using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Globalization;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using CyUtilSer = Torvolio.PrilaZo.Serialization.Util;

namespace Torvolio.CaltaRa.Materials
{
	/// <summary>
	/// A material.
	/// </summary>
	[Serializable]
	[ClassVersion(AECMaterial.CURRENT_OBJECT_VERSION)]
	public class AECMaterial : CyDialogObject, IAECMaterial, ICloneable, IDisposable, IMaterialInfo, ICopyable<AECMaterial>, IAssignableObject
	{
		#region Konstruktoren/Destruktoren

		/// <summary>
		/// A default material instance.
		/// </summary>
		public static readonly AECMaterial Default = new AECMaterial(string.Empty, "-", true);

		/// <summary>
		/// Constructor for internal use when deserializing.
		/// </summary>
		internal AECMaterial() : this(string.Empty, "-", false)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="name">Name of the material.</param>
		public AECMaterial(string name)
			: this(name, "-")
		{
		}

		/// <summary>
		/// Constructor with token.
		/// </summary>
		/// <param name="name">Name of the material.</param>
		/// <param name="token">Token of the material.</param>
		public AECMaterial(string name, string token)
			: this(name, token, true)
		{
		}

		/// <summary>
		/// Constructor with token.
		/// </summary>
		/// <param name="name">Name of the material.</param>
		/// <param name="token">Token of the material.</param>
		/// <param name="createVisuMaterial">true if a visualization material has to be created too.</param>
		private AECMaterial(string name, string token, bool createVisuMaterial)
		{
			this.objectVersion = AECMaterial.CURRENT_OBJECT_VERSION;

			this.materialGuid = Guid.NewGuid();
			this.materialFlags = MaterialFlags.None;
			this.materialData = new AECMaterialData(name, token);
			// Only the static Default instance and the public constructors get a base
			// visualization material here; the deserialization constructor leaves it null until
			// references are reconstructed or a material is loaded.
			this.visuMaterial = createVisuMaterial ? SceneManager.CreateBaseMaterial() : null;
			this.materialFilePath = string.Empty;
			this.visuMaterialIndex = -1;

			// Each material owns its own fill style object, so later edits through FillStyle never
			// change the shared default.
			this.fillStyle = new HatchFillProperties(HatchFillProperties.Default);
			this.customParameters = new Hashtable();
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">Object to copy.</param>
		public AECMaterial(AECMaterial source)
			: base(source)
		{
			// The copy keeps the source GUID, so a clone compares equal to its source in Equals as
			// long as data and visualization material match.
			this.materialGuid = source.materialGuid;
			// Fresh empty containers are created first because CopyValuesFrom copies into the
			// existing objects instead of replacing them.
			this.materialData = new AECMaterialData(string.Empty);
			this.fillStyle = new HatchFillProperties();
			this.customParameters = new Hashtable();

			this.CopyValuesFrom(source);
		}

		/// <summary>
		/// protected serialization constructor
		/// </summary>
		/// <param name="info">Data for serialization and deserialization.</param>
		/// <param name="ctxt">The serialization context.</param>
		protected AECMaterial(SerializationInfo info, StreamingContext ctxt)
			: base(info, ctxt)
		{
			this.materialGuid = (Guid)info.GetValue("MaterialGuid", typeof(Guid));
			this.materialData = (AECMaterialData)info.GetValue("MaterialData", typeof(AECMaterialData));
			this.visuMaterial = null;
			// Only the GUID of the visualization material is stored; OnReconstructReferences
			// resolves it to a live material after deserialization.
			this.visuMaterialRef = (Guid)info.GetValue("VisuMaterial", typeof(Guid));
			this.visuMaterialIndex = -1;

			int customParamCount = (int)info.GetValue("CustomParamCount", typeof(int));
			// A capacity of at least 1 is passed so that a count of zero still gives a valid
			// table.
			this.customParameters = new Hashtable(customParamCount > 0 ? customParamCount : 1);

			for(int i = 0; i < customParamCount; i++)
			{
				// Custom parameters are stored under the keys "0", "1", ... in enumeration order,
				// matching GetObjectData.
				System.Collections.DictionaryEntry entry = (System.Collections.DictionaryEntry)info.GetValue(i.ToString(), typeof(System.Collections.DictionaryEntry));
				this.customParameters.Add(entry.Key, entry.Value);
			}

			this.materialFilePath = string.Empty;

			try
			{
				// Streams written before object version 10 have no flags entry; any read failure
				// also falls back to no flags.
				if(this.objectVersion >= 10)
					this.materialFlags = (MaterialFlags)info.GetInt32("MaterialFlags");
				else
					this.materialFlags = MaterialFlags.None;
			}
			catch
			{
				this.materialFlags = MaterialFlags.None;
			}

			try
			{
				// Before version 11 the fill style was stored as plain FillProperties and is
				// converted here; a failed read is logged and replaced by an empty fill style
				// instead of failing the whole material.
				if(this.objectVersion < 11)
					this.fillStyle = new HatchFillProperties((FillProperties)info.GetValue("FillProperties", typeof(FillProperties)));
				else
					this.fillStyle = (HatchFillProperties)info.GetValue("FillProperties", typeof(HatchFillProperties));
			}
			catch(Exception e)
			{
				Logging.Log(this, e);
				this.fillStyle = new HatchFillProperties();
			}
		}

		/// <summary>
		/// Cleanup all resources.
		/// </summary>
		/// <param name="disposing">True if managed objects should be disposed, too.</param>
		protected override void Dispose(bool disposing)
		{
			try
			{
				if(!this.disposed)
				{
					if(disposing)
					{
						// The visualization material is released only on explicit disposal, not
						// from a finalizer, since it belongs to the scene manager.
						this.DisposeVisuMaterial();
					}
				}

				// Set even on the finalizer path so a later Dispose call never releases the
				// visualization material again.
				this.disposed = true;
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		#endregion Konstruktoren/Destruktoren

		#region Methoden

		#region Öffentlich

		/// <summary>
		/// Clones the visualization material.
		/// </summary>
		public void CloneVisuMaterial()
		{
			IMaterial visuMaterial = this.visuMaterial;

			if(visuMaterial != null)
			{
				// Replaces a shared reference with a private copy and locks it against disposal by
				// others; the previous instance is not disposed here.
				this.visuMaterial = visuMaterial.Clone(false);
				this.visuMaterial.LockDispose = true;
			}
		}

		/// <summary>
		/// Disposes the visualization material.
		/// </summary>
		public void DisposeVisuMaterial()
		{
			if(this.visuMaterial != null)
			{
				// An image kept in Tag belongs to this material and is disposed with it.
				Image img = this.visuMaterial.Tag as Image;

				if(img != null)
				{
					img.Dispose();
					this.visuMaterial.Tag = null;
				}

				// The lock is cleared first, otherwise the scene manager would not release a
				// material locked by SetVisuMaterial or LoadVisuMaterial.
				this.visuMaterial.LockDispose = false;
				SceneManager.DisposeMaterial(this.visuMaterial);
				this.visuMaterial = null;
			}
		}

		/// <summary>
		/// Updates the visualization material list and sets the <see cref="IMaterial.Tag"/> property.
		/// </summary>
		/// <param name="visuMaterials">The visualization material list.</param>
		public void UpdateVisuMaterials(MaterialList visuMaterials)
		{
			// Update visualization material list

			if(visuMaterials == null || this.visuMaterial == null)
				return;

			// Update visualization material list and set the material index
			// based on the GUID of the visualization material
			if(this.visuMaterialIndex < 0)
			{
				// With no index yet, an entry with the same GUID is reused so the list never holds
				// the material twice.
				IMaterial existingMaterial = visuMaterials.FindMaterial(this.visuMaterial.GUID);

				if(existingMaterial != null)
					this.visuMaterialIndex = visuMaterials.IndexOf(existingMaterial);
				else
					this.visuMaterialIndex = visuMaterials.Add(this.visuMaterial);
			}
			else
			{
				if(this.visuMaterialIndex >= visuMaterials.Count)
				{
					// A stored index beyond the list end is reached by appending this material
					// repeatedly; e.g. index 5 and a list of 3 add it three times, filling slots
					// 3, 4 and 5.
					while(this.visuMaterialIndex >= visuMaterials.Count)
						visuMaterials.Add(this.visuMaterial);
				}
				else
				{
					// A different material in this slot is unlocked, disposed and replaced, so the
					// slot always ends up holding this material.
					if(this.visuMaterial.GUID != visuMaterials[this.visuMaterialIndex].GUID)
					{
						visuMaterials[this.visuMaterialIndex].LockDispose = false;
						SceneManager.DisposeMaterial(visuMaterials[this.visuMaterialIndex]);
						visuMaterials[this.visuMaterialIndex] = this.visuMaterial;
					}
				}
			}
		}

		/// <summary>
		/// Resets the visualization material index for updating the visualization list.
		/// </summary>
		public void ResetVisuMaterialIndex()
		{
			this.visuMaterialIndex = -1;
		}

		/// <summary>
		/// Copies all property values from source object to this object.
		/// </summary>
		/// <param name="sourceMaterial">Object to copy values from.</param>
		public void CopyValuesFrom(AECMaterial sourceMaterial)
		{
			// Catch null references
			if(sourceMaterial == null)
				throw new BaseArgumentNullException("sourceMaterial");

			// Ignore assignment to oneself
			if(Object.ReferenceEquals(sourceMaterial, this))
				return;

			this.materialFlags = sourceMaterial.materialFlags;
			this.materialData.CopyValuesFrom(sourceMaterial.materialData);
			this.materialFilePath = sourceMaterial.materialFilePath;
			// Both materials then share the same visualization material; callers needing an own
			// instance must call CloneVisuMaterial or OnAssignedProperties afterwards.
			this.visuMaterial = sourceMaterial.visuMaterial;            // Important: This is a reference copy!
			this.visuMaterialIndex = sourceMaterial.visuMaterialIndex;

			this.fillStyle.CopyValuesFrom(sourceMaterial.fillStyle);
			// Parameters are rebuilt into the existing table because the field is readonly and may
			// be referenced elsewhere through CustomParameters.
			this.customParameters.Clear();

			IDictionaryEnumerator it = sourceMaterial.customParameters.GetEnumerator();

			while(it.MoveNext())
				this.customParameters.Add(it.Key, it.Value);
		}

		/// <summary>
		/// Copies all property values from this object to destination object.
		/// </summary>
		/// <param name="destinationMaterial">Destination object</param>
		public void CopyValuesTo(AECMaterial destinationMaterial)
		{
			if(destinationMaterial == null)
				throw new BaseArgumentNullException("destinationMaterial");

			// Ignore copy to oneself
			if(Object.ReferenceEquals(destinationMaterial, this))
				return;

			destinationMaterial.CopyValuesFrom(this);
		}

		/// <summary>
		/// Clone function implementation.
		/// </summary>
		/// <returns>A clone of the object.</returns>
		public object Clone()
		{
			return new AECMaterial(this);
		}

		/// <summary>
		/// Add Serialization Info
		/// </summary>
		/// <param name="info">The serialization info object.</param>
		/// <param name="context">The serialization context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The version is raised before the base class writes it, so a saved object always
			// carries the current layout version.
			this.objectVersion = AECMaterial.CURRENT_OBJECT_VERSION;

			base.GetObjectData(info, context);

			info.AddValue("MaterialGuid", this.materialGuid);
			info.AddValue("MaterialData", this.materialData);
			// Guid.Empty marks "no visualization material" and is read back as null in
			// OnReconstructReferences.
			info.AddValue("VisuMaterial", this.visuMaterial != null ? this.visuMaterial.GUID : Guid.Empty);
			info.AddValue("FillProperties", this.fillStyle);

			info.AddValue("CustomParamCount", this.customParameters.Count);
			IDictionaryEnumerator it = this.customParameters.GetEnumerator();
			// Entries are written under their running index as key, the layout the serialization
			// constructor reads back.
			for(int iParam = 0; it.MoveNext(); iParam++)
				info.AddValue(iParam.ToString(), it.Entry);

			info.AddValue("MaterialFlags", (int)this.materialFlags);
		}

		/// <summary>
		/// Prepares the page dialog: sets the dialog title and the event handling.
		/// </summary>
		/// <param name="args">The page dialog arguments.</param>
		/// <returns>List of dialog handler objects.</returns>
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			args.PageDialog.Text = ResourceHelper.GetString("strAECMaterialDialogTitle");
			args.PageDialog.DataEventHandling = PageEventHandlingType.Page | PageEventHandlingType.Dialog;
			args.PageDialog.DefaultsEventHandling = PageEventHandlingType.Page | PageEventHandlingType.Dialog;
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.Dialog;

			return base.PreparePageDialog(args);
		}

		#region IDataBuilder Implementation

		/// <summary>
		/// This method returns a list of objects containing the dialog data. The objects can
		/// be handlers implementing <see cref="ICyDialogPage"/> and <see cref="ICyDialogData"/>.
		/// </summary>
		/// <param name="deepCopyDataObjects">true if data objects should be copied.</param>
		/// <returns>List of dialog handler objects.</returns>
		public override IList GetDataFromObject(bool deepCopyDataObjects)
		{
			// This method returns one object of class AECMaterialData containing the AEC material
			// data, one object of class HatchFillProperties containing the fill style
			// (this one is optional) and one ore more objects implementing ICyDialogPage
			// containing media-dependend data (normally 3D material data) to display a dynamic
			// variable dialog page.
			// The first two objects are displayed in the variable dialog page. If the media-dependend
			// data is a dynamic dialog page (it inherits IDataBuilder) another page is
			// displayed in the dynamic dialog.

			bool hide2D = (this.materialFlags & MaterialFlags.NoDialogPage2D) == MaterialFlags.NoDialogPage2D;
			// The flags hide dialog pages: without 2D the fill style entry is left out, without 3D
			// no media data is built.
			bool hide3D = (this.materialFlags & MaterialFlags.NoDialogPage3D) == MaterialFlags.NoDialogPage3D;

			IList mediaData = null;

			if(this.visuMaterial != null && hide3D == false)
			{
				MaterialHandler handler = new MaterialHandler(this.visuMaterial);
				mediaData = (IList)handler.GetDataFromObject(deepCopyDataObjects);

				if(mediaData.Count > 0)
				{
					ICyDialogPageCustomizer customizer = mediaData[0] as ICyDialogPageCustomizer;

					if(customizer != null && customizer.PageCount > 0)
					{
						customizer.CustomizeText(0, ResourceHelper.GetString("strBaseMaterialDataPageText"));
						customizer.CustomizeImage(0, ResourceHelper.LoadBitmap("imgBaseMaterialDataPage"), null);
					}
				}
			}

			// Data list layout: index 0 is always the material data, index 1 the fill style unless
			// hidden, then the media pages; ApplyDataToObject relies on this order.
			int dataEntries = (hide2D == false ? 2 : 1) + (mediaData != null ? mediaData.Count : 0);

			CyDialogDataList dataForDialog = new CyDialogDataList(this, dataEntries);
			// Without deep copy the dialog edits the live objects directly.
			dataForDialog.Add(deepCopyDataObjects ? (AECMaterialData)this.materialData.Clone() : this.materialData);

			if(hide2D == false)
			{
				CyDialogData dataInstance = deepCopyDataObjects ? (HatchFillProperties)this.fillStyle.Clone() : this.fillStyle;
				ICyDialogPageCustomizer customizer = dataInstance as ICyDialogPageCustomizer;

				if(customizer != null && customizer.PageCount > 0)
				{
					customizer.CustomizeText(0, ResourceHelper.GetString("strFillPropertiesPageText"));
				}

				dataForDialog.Add(dataInstance);
			}

			if(mediaData != null && mediaData is CyDialogDataList)
				dataForDialog.AddRange(mediaData as CyDialogDataList);

			return dataForDialog;
		}

		/// <summary>
		/// This method applies the modified values stored in the list of objects to this one.
		/// </summary>
		/// <param name="modifiedDataObjects">List of dialog data objects.</param>
		/// <param name="eventArgs">The event args received by ValueChanged event.</param>
		/// <returns>true if values are applied successfully.</returns>
		public override bool ApplyDataToObject(IList modifiedDataObjects, CyDialogChangeEventArgs eventArgs)
		{
			if(modifiedDataObjects.Count < 1)
				return false;

			CyDialogData data = modifiedDataObjects[0] as CyDialogData;

			this.materialData.CopyValuesFrom(data);

			if(modifiedDataObjects.Count > 1)
			{
				HatchFillProperties fillProperties = modifiedDataObjects[1] as HatchFillProperties;

				if(fillProperties != null)
					this.fillStyle.CopyValuesFrom(fillProperties);
			}

			// With three or more entries the media data sits at index 2; with exactly two it may
			// be at index 1 when the fill style page was hidden.
			if(modifiedDataObjects.Count > 2)
			{
				BaseMaterialData mediaData = modifiedDataObjects[2] as BaseMaterialData;

				if(mediaData != null)
					mediaData.CopyValuesTo(this.visuMaterial);
			}
			else if(modifiedDataObjects.Count > 1)
			{
				BaseMaterialData mediaData = modifiedDataObjects[1] as BaseMaterialData;

				if(mediaData != null)
					mediaData.CopyValuesTo(this.visuMaterial);
			}

			return true;
		}

		/// <summary>
		/// This method applies the modified values stored in a dialog data object to this instance.
		/// </summary>
		/// <param name="data">Dialog data object.</param>
		/// <param name="eventArgs">The event args received by ValueChanged event.</param>
		/// <returns>true if values are applied successfully.</returns>
		public override bool ApplyDataToObject(CyDialogData data, CyDialogChangeEventArgs eventArgs)
		{
			if(data == null)
				return false;

			switch(data.DataIndex)
			{
				case 0:
					this.materialData.CopyValuesFrom(data);
					break;

				case 1:
					// Index 1 is either the fill style or, with the 2D page hidden, the
					// visualization material data, so the type decides.
					if(data is HatchFillProperties)
						this.fillStyle.CopyValuesFrom(data);
					else
					{
						BaseMaterialData baseMaterialData = data as BaseMaterialData;

						if(baseMaterialData != null)
							baseMaterialData.CopyValuesTo(this.visuMaterial);
					}
					break;

				case 2:
					{
						BaseMaterialData baseMaterialData = data as BaseMaterialData;

						if(baseMaterialData != null)
							baseMaterialData.CopyValuesTo(this.visuMaterial);
					}
					break;

				default:
					return false;
			}

			return true;
		}

		#endregion IDataBuilder Implementation

		public virtual void OnReconstructReferences()
		{
			// Looks the material up by the fixed-up GUID stored at deserialization; if it is not
			// found the field stays null.
			if(this.visuMaterialRef == Guid.Empty)
				this.visuMaterial = null;
			else
				this.visuMaterial = SceneManager.FindMaterial(CyUtilSer.GetFixedUpGuid(this.visuMaterialRef));
		}

		/// <summary>
		/// Whether the material contains nearly the same data as another one.
		/// </summary>
		public bool NearEqual(AECMaterial material)
		{
			// Unlike Equals, the material GUID is ignored and visualization materials are compared
			// by content, not GUID, so copies with different identities can match.
			bool isValueEqual = material.materialData == this.materialData;
			bool isMaterialEqual = material.visuMaterial == null && this.visuMaterial == null;

			if(material.visuMaterial != null && this.visuMaterial != null)
				isMaterialEqual = material.visuMaterial.IsEqualTo(this.visuMaterial, true);

			return isValueEqual && isMaterialEqual;
		}

		#region Default-Parameter

		/// <summary>
		/// Reads default-values for 'CyGUI.CyDialogData'-Object from the config file.
		/// </summary>
		/// <param name="configCategory">Category of material within the settings file.</param>
		public bool ReadFromConfig(CyConfigCategory configCategory)
		{
			// A category without options counts as missing and changes nothing.
			if(configCategory == null || configCategory.Options.Count < 1)
				return false;

			bool success = true;

			if(this.materialData.ReadFromConfig(configCategory) == false)
				success = false;

			CyConfigOption option = configCategory.Options["VisuMaterial"];
			if(option != null && option.Value != null)
				this.materialFilePath = (string)option.Value;
			else
				success = false;

			CyDialogDefaultsEventArgs eventArgs = new CyDialogDefaultsEventArgs();
			eventArgs.ConfigCategory = configCategory.Categories["FillProperties"];

			if(eventArgs.ConfigCategory != null)
			{
				FillProperties props = new FillProperties(this.fillStyle);

				// The result of reading the fill style overwrites the earlier success value, so an
				// earlier failure is lost when this read succeeds.
				success = props.ReadDefaults(eventArgs);

				if(success)
					this.fillStyle.CopyValuesFrom(props);
			}

			return success;
		}

		/// <summary>
		/// Writes defaults-values from 'CyGUI.CyDialogData'-Object to config file.
		/// </summary>
		/// <param name="configCategory">Category of material within the settings file.</param>
		public bool WriteToConfig(CyConfigCategory configCategory)
		{
			if(configCategory == null)
				return false;

			bool success = true;

			if(this.materialData.WriteToConfig(configCategory) == false)
				success = false;

			// Passing true creates the option if it does not yet exist.
			CyConfigOption option = configCategory.Options["VisuMaterial", true];
			if(option != null)
				option.Value = this.materialFilePath;
			else
				success = false;

			// The default fill style is not written; reading then keeps the current fill style
			// because the category is absent.
			if(this.fillStyle != HatchFillProperties.Default)
			{
				CyDialogDefaultsEventArgs eventArgs = new CyDialogDefaultsEventArgs();
				eventArgs.ConfigCategory = configCategory.Categories["FillProperties", true];

				if(eventArgs.ConfigCategory != null)
					success = this.fillStyle.WriteDefaults(eventArgs);
			}

			return success;
		}

		#endregion Default-Parameter

		#region IMaterial Implementation

		public void LoadVisuMaterial()
		{
			if(this.materialFilePath != null && this.materialFilePath.Length > 0)
			{
				// A relative material path is resolved against the default material search paths.
				string materialPath = IOManager.IORegistry[CyFileType.Material].DefaultPaths.GetAbsolutePath(this.materialFilePath);

				if(materialPath != null && materialPath.Length > 0 && File.Exists(materialPath))
				{
					// The old material is released only when the file exists; otherwise the
					// current one is kept, and only if there is none is a base material created.
					this.DisposeVisuMaterial();
					this.visuMaterial = SceneManager.LoadMaterial(materialPath);
					this.visuMaterial.LockDispose = true;
				}
			}

			if(this.visuMaterial == null)
			{
				this.visuMaterial = SceneManager.CreateBaseMaterial();
				this.visuMaterial.LockDispose = true;
			}
		}

		public void CreateDefaultVisuMaterial()
		{
			this.DisposeVisuMaterial();
			// Unlike LoadVisuMaterial, the new material is not locked against disposal.
			this.visuMaterial = SceneManager.CreateBaseMaterial();
		}

		public void SetVisuMaterialIndex(int index)
		{
			this.visuMaterialIndex = index;
		}

		/// <summary>
		/// Points the material at the visualization material its index names in the list: after an
		/// element was copied with its visualization materials, the copied properties use the
		/// copy's materials instead of the source's. Nothing changes for an index outside the list.
		/// </summary>
		public void RestoreVisuMaterialReference(MaterialList visuMaterials)
		{
			if(visuMaterials == null || this.visuMaterialIndex < 0 || this.visuMaterialIndex >= visuMaterials.Count)
				return;

			this.visuMaterial = visuMaterials[this.visuMaterialIndex];
		}

		public void CollectItems(MaterialList materials, TextureList textures, DictionaryEntryList strings)
		{
			// Each material and its textures are collected only once, even when several AEC
			// materials share them.
			if(this.visuMaterial != null && materials.IndexOf(this.visuMaterial) < 0)
			{
				materials.Add(this.visuMaterial);
				strings.AddRange(Dictionary.GetEntries(this.visuMaterial.NameGUID));

				ITexture texture = this.visuMaterial.BaseTexture;
				if(texture != null && textures.IndexOf(texture) < 0)
					textures.Add(texture);

				texture = this.visuMaterial.NormalMap;
				if(texture != null && textures.IndexOf(texture) < 0)
					textures.Add(texture);
			}
		}

		/// <summary>
		/// Contains hatching information.
		/// </summary>
		public HatchFillProperties FillStyle
		{
			get
			{
				return this.fillStyle;
			}
		}

		/// <summary>
		/// Gets the path of the 3D visualization material.
		/// </summary>
		public string VisuMaterialFile
		{
			get
			{
				return this.materialFilePath;
			}
			set
			{
				this.materialFilePath = value;
			}
		}

		/// <summary>
		/// Takes the visualization material at the stored index from the given list.
		/// </summary>
		/// <param name="visuMaterials">The visualization material list.</param>
		internal void RestoreVisuMaterial(MaterialList visuMaterials)
		{
			if(visuMaterials != null && this.visuMaterialIndex >= 0 && this.visuMaterialIndex < visuMaterials.Count)
				this.visuMaterial = visuMaterials[this.visuMaterialIndex];
		}

		public static bool operator ==(AECMaterial mat1, AECMaterial mat2)
		{
			//Both are null in case through
			if(Object.ReferenceEquals(mat1, mat2))
			{
				return true;
			}

			//If one is null but not both, return false.
			if(Object.ReferenceEquals(mat1, null) || Object.ReferenceEquals(mat2, null))
			{
				return false;
			}

			return mat1.Equals(mat2);
		}

		public static bool operator !=(AECMaterial mat1, AECMaterial mat2)
		{
			return !(mat1 == mat2);
		}

		public override bool Equals(object obj)
		{
			//Is null in case through
			if(obj == null)
			{
				return false;
			}

			AECMaterial objMaterial = obj as AECMaterial;
			// The cast to AECMaterial makes this use the overloaded != operator, which checks only
			// for null here.
			if(objMaterial != (AECMaterial)null)
			{
				// Identity and data must match, and visualization materials match only by GUID or
				// when both are null; fill style and custom parameters are not compared.
				bool isValueEqual = objMaterial.materialGuid == this.materialGuid && objMaterial.materialData == this.materialData;
				bool isMaterialEqual = objMaterial.visuMaterial == null && this.visuMaterial == null;

				if(objMaterial.visuMaterial != null && this.visuMaterial != null)
					isMaterialEqual = objMaterial.visuMaterial.GUID == this.visuMaterial.GUID;

				return isValueEqual && isMaterialEqual;
			}

			return false;
		}

		public override int GetHashCode()
		{
			// Uses only the values that Equals compares, so equal materials produce equal hash codes.
			int hash = this.materialGuid.GetHashCode() ^ this.materialData.GetHashCode();
			int materialHash = this.visuMaterial != null ? this.visuMaterial.GUID.GetHashCode() : 0;

			return hash ^ materialHash;
		}

		#endregion IMaterial Implementation

		#region IAssignableObject Implementation

		/// <summary>
		/// Gets called after the assignment of this object.
		/// The clone of the visualization material is assigned.
		/// </summary>
		/// <param name="parameters">Extra parameters.</param>
		public void OnAssignedProperties(params object[] parameters)
		{
			// After assignment the shared visualization material from CopyValuesFrom is replaced
			// by an own copy; unlike CloneVisuMaterial the copy is not locked.
			if(this.visuMaterial != null)
				this.visuMaterial = this.visuMaterial.Clone(false);
		}

		#endregion IAssignableObject Implementation

		#endregion Öffentlich

		#endregion Methoden

		#region Felder

		/// <summary>
		/// Aufbereitung: Guid des Materials. Bleibt über Kopierprozesse hinweg erhalten.
		/// </summary>
		private readonly Guid materialGuid;

		/// <summary>
		/// Object <see cref="MaterialFlags"/> for bit-code of materialstate.
		/// </summary>
		private MaterialFlags materialFlags;

		/// <summary>
		/// General AEC-Material-Data as comments, token, physics-values etc..
		/// </summary>
		private readonly AECMaterialData materialData;

		/// <summary>
		/// Object <see cref="IMaterial"/> containing the loaded Material-Data.
		/// </summary>
		private IMaterial visuMaterial;

		/// <summary>
		/// File path of the visualization material file.
		/// </summary>
		private string materialFilePath;

		/// <summary>
		/// Index (Handle) of the visualization material in the <see cref="MaterialList"/>.
		/// </summary>
		private int visuMaterialIndex;

		/// <summary>
		/// Object <see cref="CyCore.Hatchures.HatchFillProperties"/> containg information about the way how to draw a hatch.
		/// </summary>
		private readonly HatchFillProperties fillStyle;

		/// <summary>
		/// Hashmap with custom parameters.
		/// </summary>
		private readonly Hashtable customParameters;

		/// <summary>
		/// GUID of the <see cref="IMaterial"/> read on deserialization, used to restore the reference.
		/// </summary>
		private readonly Guid visuMaterialRef;

		private object tag;

		/// <summary>
		/// Reiht aus, ob das Objekt bereits disposed wurde.
		/// </summary>
		private bool disposed;

		#endregion Felder

        #region Serialization

        /// <summary>
        /// Version 10 added the flags, version 11 stored the fill style as HatchFillProperties;
        /// raise this when the layout changes and branch on objectVersion in the serialization
        /// constructor.
        /// </summary>
        private const int CURRENT_OBJECT_VERSION = 11;

        #endregion Serialization

        #region IAECMaterial Members

        public Guid MaterialGuid
        {
            get { return this.materialGuid; }
        }


        #region IAECMaterialData Members

        public string Name
        {
            get
            {
                return materialData.Name;
            }
            set
            {
                materialData.Name = value;
            }
        }
        
        public string Token
        {
            get
            {
                return this.materialData.Token;
            }
        }

        public MaterialFlags MaterialFlags
        {
            get { return this.materialFlags; }
            set { this.materialFlags = value; }
        }
        
        public IMaterial VisuMaterial
        {
            get
            {
                return this.visuMaterial;
            }
            set
            {
                // Null is ignored, so this setter never clears the material; use
                // DisposeVisuMaterial for that.
                if(value != null)
                {
                    this.visuMaterial = value;
                    this.visuMaterial.LockDispose = true;
                    // A material set directly no longer comes from a file and must get a new list
                    // slot, so the path and index are reset.
                    this.materialFilePath = string.Empty;
                    this.visuMaterialIndex = -1;
                }
            }
        }

        public int VisuMaterialIndex
        {
            get
            {
                return this.visuMaterialIndex;
            }
        }

        public object Tag
        {
            get { return this.tag; }
            set { this.tag = value; }
        }

        #endregion IAECMaterialData Members

        #region IMaterialInfo Members

        public double RawDensity
        {
            get
            {
                return this.materialData.RawDensity; 
            }
        }

        public double WeightDensity
        {
            get
            {
                return this.materialData.WeightDensity; 
            }
        }

        #endregion

        #region IMaterialWSBInfo Members

        public double ThermalConductivity
        {
            get
            {
                return this.materialData.ThermalConductivity;
            }
        }

        public void SetThermalConductivity(double value)
        {
            this.materialData.ThermalConductivity = value;
        }

        public double SpecificThermalCapacity
        {
            get
            {
                return this.materialData.SpecificThermalCapacity;
            }
        }

        public double DiffusionResistanceMin
        {
            get
            {
                return this.materialData.DiffusionResistanceMin;
            }
        }

        public double DiffusionResistanceMax
        {
            get
            {
                return this.materialData.DiffusionResistanceMax; 
            }
        }

        #endregion

        #region IMaterialStatik Member

        public double CompressiveStrength
        {
            get
            {
                return this.materialData.CompressiveStrength; 
            }
        }

        public double TensileStrength
        {
            get
            {
                return this.materialData.TensileStrength;
            }
        }

        public double YieldPoint
        {
            get
            {
                return this.materialData.YieldPoint;
            }
        }

        public double ElasticModulus
        {
            get
            {
                return this.materialData.ElasticModulus;
            }
        }

        public double ShearModulus
        {
            get
            {
                return this.materialData.ShearModulus; 
            }
        }

        public double PoissonRatio
        {
            get
            {
                return this.materialData.PoissonRatio;
            }
        }

        public double TemperatureStrainRatio
        {
            get
            {
                return this.materialData.TemperatureStrainRatio;
            }
        }

        public Hashtable CustomParameters
        {
            get
            {
                return this.customParameters;
            }
        }

        #endregion

        #endregion
    }
}
