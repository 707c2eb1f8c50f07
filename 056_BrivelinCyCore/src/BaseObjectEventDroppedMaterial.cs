using System;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore
{
	/// <summary>
	/// event data for a material or texture dropped on a base object: where it was dropped, the
	/// material's state before and after (for undo and redo), the textures and texture transforms
	/// </summary>
	public class BaseObjectEventDroppedMaterial
	{
		/// <summary>
		/// A copy of a material's values that can be put back into the material.
		/// </summary>
		public class MaterialData
		{
			private readonly IMaterial values;

			public MaterialData(IMaterial material)
			{
				this.values = material != null ? (IMaterial)material.Clone() : null;
			}

			public void CopyValuesTo(IMaterial material)
			{
				if (this.values != null && material != null)
				{
					material.CopyFrom(this.values, true);
				}
			}
		}

		public Vector3 dropPoint;
		public Guid materialGuid;
		public MaterialData oldMatData;
		public MaterialData newMatData;
		public ITexture oldTexture;
		public ITexture newTexture;
		public Transform3D oldTextureTransform;
		public Transform3D newTextureTransform;
		/// <summary>
		/// True when a whole material was dropped, false when only a texture was.
		/// </summary>
		public bool materialDropped;

		/// <summary>
		/// True when the texture transform is to be fitted to the texture's physical size (the drop
		/// brings no texture transform of its own).
		/// </summary>
		public bool applyTextureDimensions;

		// constructor, sets data members
		public BaseObjectEventDroppedMaterial(Vector3 dropPoint, IMaterial oldMaterial, IMaterial newMaterial, ITexture oldTexture, ITexture newTexture,
			Transform3D oldTextureTransform, Transform3D newTextureTransform, bool materialDropped)
		{
			this.dropPoint = dropPoint;
			this.materialGuid = oldMaterial != null ? oldMaterial.GUID : Guid.Empty;
			this.oldMatData = new MaterialData(oldMaterial);
			this.newMatData = new MaterialData(newMaterial ?? oldMaterial);
			this.oldTexture = oldTexture;
			this.newTexture = newTexture;
			this.oldTextureTransform = oldTextureTransform;
			this.newTextureTransform = newTextureTransform;
			this.materialDropped = materialDropped;
			this.applyTextureDimensions = newTextureTransform == null;
		}
	}
}
