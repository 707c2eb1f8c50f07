using System;

using Torvolio.CyVisu.Public;

namespace Materials
{
	/// <summary>
	/// Specialized factory for a <see cref="BaseMaterial"/> that then can be created using
	/// <see cref="SceneManager.CreateMaterial"/>.
	/// </summary>
	[Serializable]
	internal class BaseMaterialFactory : IMaterialFactory
	{		
		#region Properties
		/// <summary>
		/// Gets the description text used for a material.
		/// </summary>
		public virtual string Name
		{
			get
			{
				// SceneManager.CreateMaterial is looked up by this name, so changing it changes
				// which factory Clone finds.
				return "BaseMaterial";
			}
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Creates a base material.
		/// </summary>
		/// <returns>The base material.</returns>
		public virtual IMaterial CreateMaterial()
		{
			// Each material keeps this factory, and Clone uses its Name.
			return new BaseMaterial( this );
		}
		#endregion
	}
}
