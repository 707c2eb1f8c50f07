using System.ComponentModel;
using Torvolio.CaltaRa.Collections;

namespace Torvolio.CaltaRa.Materials
{
	/// <summary>
	/// A material selector of its own: it holds a copy of the material it is set to, picked from the material
	/// database's tree like every <see cref="AECMaterialSelector"/>, and gives the material now chosen.
	/// </summary>
	[ToolboxItem(true)]
	public class UserMaterialSelector : AECMaterialSelector
	{
		/// <summary>
		/// The material now chosen; null until a material was set.
		/// </summary>
		[Browsable(false)]
		public IAECMaterial AecMaterial
		{
			get { return this.Material; }
		}

		/// <summary>
		/// Sets the selector to a copy of the given material (a choice from the tree replaces the copy, never the
		/// database's own material). A null material (not found in the database) leaves the selector empty.
		/// </summary>
		public void InitMaterialSelector(IAECMaterial material)
		{
			AECMaterial source = material as AECMaterial;
			if ( source == null )
			{
				this.Text = string.Empty;
				return;
			}

			AECMaterialList materials = new AECMaterialList(1);
			materials.Add((AECMaterial)source.Clone());
			this.InitializeSelection(materials, 0);
		}
	}
}
