using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// Properties for the Aec object types like walls, slabs and others.
	/// </summary>
	public abstract class AECProperties : BaseProperties
	{
		#region AECProperties

		/// <summary>
		/// Creates a new instance of the AECProperties class.
		/// </summary>
		/// <param name="baseObjectType">Type representing the object type that actually owns these properties, that is, the type that implements the IDrawingObject interface.</param>
		/// <param name="subType">Object sub type which is to be displayed in the second line after the name of the object type.</param>
		public AECProperties (Type baseObjectType, int subType) : base (baseObjectType, subType)
		{
			// The list is marked unique so the same material is not held twice across the layers.
			materials = new AECMaterialList ();
			materials.IsUnique = true;
		}

		/// <summary>
		/// Clones the given AECProperties instance.
		/// </summary>
		/// <param name="source">The instance that is to be cloned.</param>
		public AECProperties (AECProperties source) : base (source)
		{
			// The copy keeps this instance's list separate from the source, so later edits to one
			// do not reach the other; uniqueness is set again on the copy.
			materials = source.materials.Copy ();
			materials.IsUnique = true;
			showAutoPositionText = source.showAutoPositionText;
		}

		/// <summary>
		/// Deserializes an AECProperties object from a stream.
		/// </summary>
		/// <param name="info">State information for the object.</param>
		/// <param name="context">The streaming context for this serialization.</param>
		protected AECProperties (SerializationInfo info, StreamingContext context) : base (info, context)
		{
			// Any failure while reading is swallowed, so an incomplete stream leaves the remaining
			// fields at their defaults instead of aborting the load.
			try
			{
				materials = (AECMaterialList)info.GetValue ("AECMaterials", typeof (AECMaterialList));
				// The flag is looked up by enumerating entries because streams without it would
				// make GetBoolean throw; when absent it keeps its default of true.
				SerializationInfoEnumerator entries = info.GetEnumerator ();

				while (entries.MoveNext ())
				{
					if (entries.Name == "showAutoPositionText")
					{
						showAutoPositionText = info.GetBoolean ("showAutoPositionText");
						break;
					}
				}
			}
			catch
			{ }

			if (materials == null)
			{
				materials = new AECMaterialList ();
				materials.IsUnique = true;
			}
		}

		/// <summary>
		/// Gets the AECMaterialList of this properties instance.
		/// </summary>
		public AECMaterialList Materials
		{
			get { return materials; }
		}

		/// <summary>
		/// Gets a Transform3DList with the texture transforms of each material.
		/// </summary>
		/// <remarks>Derived classes with multiple materials must override this property.</remarks>
		public virtual Transform3DList TextureTransformList
		{
			// Null means a single material without per-material texture transforms.
			get { return null; }
		}

		/// <summary>
		/// Returns or sets the flag if the position can be displayed as text in the drawing just under the symbol text.
		/// </summary>
		public bool ShowAutoPositionText
		{
			get { return showAutoPositionText; }
			set{ showAutoPositionText = value;}
		}

		#endregion
		#region public METHODS

		/// <summary>
		/// Creates default materials if thats not done already.
		/// </summary>
		public virtual void CreateDefaultMaterials ( )
		{
		}

		/// <summary>
		/// Disposes and clears the materials list.
		/// </summary>
		public virtual void DisposeAndClearMaterials ( )
		{
			// Visu materials are disposed before the list is cleared, otherwise they would be lost
			// without being released.
			if (materials.Count > 0)
			{
				materials.DisposeVisuMaterials ();
				materials.Clear ();
			}
		}

		/// <summary>
		/// Populates a MaterialComboBox with the materials represented by this properties using the current preview size of the combobox itself as preview size.
		/// </summary>
		/// <param name="materialComboBox">The MaterialComboBox that is to be populated.</param>
		public void PopulateMaterialComboBox (MaterialComboBox materialComboBox)
		{
			PopulateMaterialComboBox (materialComboBox, -1, -1, false);
		}

		/// <summary>
		/// Populates a MaterialComboBox with the materials represented by this properties using the given preview sizes.
		/// </summary>
		/// <param name="materialComboBox">The MaterialComboBox that is to be populated.</param>
		/// <param name="previewWidth">The width in pixels of the preview bitmap that is to be created.</param>
		/// <param name="previewHeight">The height in pixels of the preview bitmap that is to be created.</param>
		/// <param name="preview3D">A bool value indicating whether to create a 3D preview or a simple small image.</param>
		public void PopulateMaterialComboBox (MaterialComboBox materialComboBox, int previewWidth, int previewHeight, bool preview3D)
		{
			if (materialComboBox == null)
			{
				return;
			}

			// Visu materials must exist before the loop below, since entries without one are left
			// out of the preview list.
			materials.InstantiateVisuMaterials (true);
			MaterialList materialList = new MaterialList (materials.Count);

			foreach (IAECMaterial material in materials)
			{
				if ((material != null) && (material.VisuMaterial != null))
				{
					materialList.Add (material.VisuMaterial);
				}
			}

			// With no usable visu material the combo box keeps its current items untouched.
			if (materialList.Count == 0)
			{
				return;
			}

			int w, h;

			// A width or height of zero or less means the combo box's own preview size is used and
			// its preview parameters stay unchanged.
			if (previewWidth <= 0 || previewHeight <= 0)
			{
				w = materialComboBox.PreviewParams.PreviewWidth;
				h = materialComboBox.PreviewParams.PreviewHeight;
			}
			else
			{
				w = previewWidth;
				h = previewHeight;
				materialComboBox.PreviewParams = new MaterialComboBoxPreviewParams (preview3D, previewWidth, previewHeight);
			}

			// 3D previews are only rendered when the first material has no cached image yet, so an
			// existing set of bitmaps is reused.
			if (preview3D && (materialList[0].Tag == null))
			{
				List<Bitmap> bitmapList = SceneManager.CreatePreviewForMaterials (materialList, w, h, AntialiasMode.Standard);

				// Bitmaps are only assigned when one was produced per material, so a partial
				// result never shifts images onto the wrong materials.
				if (bitmapList.Count == materialList.Count)
				{
					for (int i = 0; i < materialList.Count; i++)
					{
						// Any previous image is disposed before replacing it, so the bitmap does
						// not leak.
						Image oldImage = materialList[i].Tag as Image;

						if (oldImage != null)
						{
							oldImage.Dispose ();
						}

						materialList[i].Tag = bitmapList[i];
					}
				}
			}

			materialComboBox.Items.Clear ();

			// This iterates the full material list, not the filtered one, so every material gets
			// an item even without a preview image.
			foreach (IAECMaterial material in materials)
			{
				materialComboBox.Items.Add (new MaterialComboBoxItem (materialComboBox, material.Name, material.VisuMaterial));
			}
		}
		#endregion
		#region public OVERRIDES

		/// <summary>
		/// Copies the essential property data of this instance to another instance of a BaseObjectData-derived class.
		/// GUI-specific elements or other data which is managed outside the document's data manager may but must not be copied.
		/// </summary>
		/// <param name="destination">A reference type object of the same type as this instance, which the data should be copied to.</param>
		public override void CopyValuesTo (CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException ("destination");
			}

			// Copying onto itself is skipped, since the material list would be copied into itself.
			if (destination == this)
			{
				return;
			}

			AECProperties properties = destination as AECProperties;

			if (properties == null)
			{
				throw new BaseArgumentException ("Parameter has not type 'AECProperties'.", "destination");
			}
			// Values are copied into the destination's existing list, which keeps its own
			// instance.
			materials.CopyValuesTo (properties.materials);
			properties.showAutoPositionText = showAutoPositionText;
		}

		/// <summary>
		/// Called when references to other objects are to be reconstructed, e. g. when the document has been loaded.
		/// </summary>
		public override void OnReconstructReferences ()
		{
			// Every entry is expected to be an AECMaterial; any other implementation would fail
			// here.
			foreach (IAECMaterial material in materials)
			{
				(material as AECMaterial).OnReconstructReferences ();
			}
		}

		/// <summary>
		/// Disposes the objects associated with this AECProperties instance.
		/// </summary>
		/// <param name="disposing">Indicates whether to release managed resources, too.</param>
		protected override void Dispose (bool disposing)
		{
			try
			{
				if (!disposed)
				{
				}

				disposed = true;
			}
			finally
			{
				base.Dispose (disposing);
			}
		}

		/// <summary>
		/// Gets serialization information from all members that need to be serialized.
		/// </summary>
		/// <param name="info">The object that is to be populated with data.</param>
		/// <param name="context">The destination of the serialization.</param>
		public override void GetObjectData (SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData (info, context);
			info.AddValue ("AECMaterials", materials);
			info.AddValue ("showAutoPositionText", showAutoPositionText);
		}
		#endregion
		#region PRIVATE MEMBERS

		private bool disposed;

		/// <summary>
		/// Contains the Materials of every layer.
		/// </summary>
		protected AECMaterialList materials;
		/// <summary>
		/// Defaults to true, which is also the value kept when an older stream lacks the entry.
		/// </summary>
		private bool showAutoPositionText = true;
		#endregion
	}
}
