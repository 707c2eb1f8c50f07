using System;
using System.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// Shows the material dialog for a visual material: its one data object is a
	/// <see cref="BaseMaterialData"/> with the material's values. What the dialog applies (OK,
	/// Apply) goes into the material; a material read from a material file is written back to
	/// that file. A file that cannot be read gives no data, and the dialog refuses to open.
	/// </summary>
	public class MaterialHandler : CyDialogObject
	{
		private readonly IMaterial material;
		private readonly string materialFile;

		/// <summary>
		/// Edits the material in place.
		/// </summary>
		public MaterialHandler(IMaterial material)
		{
			this.material = material;
			AddMaterialData();
		}

		/// <summary>
		/// Edits the material of the material file; applied values are written back to the file.
		/// </summary>
		public MaterialHandler(string materialFile)
		{
			this.materialFile = materialFile;
			this.material = SceneManager.LoadMaterial(materialFile);
			AddMaterialData();
		}

		/// <summary>
		/// The material that is edited (null when the material file could not be read).
		/// </summary>
		public IMaterial Material
		{
			get { return this.material; }
		}

		public override string DialogTitle
		{
			get { return this.material != null ? this.material.Name : base.DialogTitle; }
		}

		public override bool ApplyDataToObject(IList modifiedDataObjects, CyDialogChangeEventArgs eventArgs)
		{
			if (modifiedDataObjects == null || modifiedDataObjects.Count < 1)
			{
				return false;
			}
			return ApplyMaterialData(modifiedDataObjects[0] as BaseMaterialData);
		}

		public override bool ApplyDataToObject(CyDialogData modifiedData, CyDialogChangeEventArgs eventArgs)
		{
			return ApplyMaterialData(modifiedData as BaseMaterialData);
		}

		private void AddMaterialData()
		{
			if (this.material == null)
			{
				return;
			}

			BaseMaterialData data = new BaseMaterialData();
			data.CopyValuesFrom(this.material);
			data.Parent = this;
			this.dataObjects.Add(data);
		}

		/// <summary>
		/// Gives the material the values (and writes the material file, if there is one).
		/// </summary>
		private bool ApplyMaterialData(BaseMaterialData data)
		{
			if (data == null || this.material == null)
			{
				return false;
			}

			data.CopyValuesTo(this.material);
			this.dataObjects[0].CopyValuesFrom(data);
			if (this.materialFile != null)
			{
				return SceneManager.WriteMaterial(this.material, this.materialFile);
			}
			return true;
		}
	}
}
