using System;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.CyCore;

namespace Torvolio.CyCatalog
{
	/// <summary>
	/// Defines the constants which determine the active category.
	/// </summary>
	public enum ActiveCategory
	{
		/// <summary>
		/// The catalog is active.
		/// </summary>
		Catalog		= 0,
		/// <summary>
		/// The database is active.
		/// </summary>
		DataBase	= 1,
		/// <summary>
		/// The addresses are active.
		/// </summary>
		Addresses	= 2
	};

	/// <summary>
	/// Defines the constants which determine which objects are visible on the toolbar.
	/// </summary>
	[Flags]
	public enum CatalogToolbarFlags
	{
		/// <summary>
		/// All objects are visible on the toolbar.
		/// </summary>
		None			= 0,
		/// <summary>
		/// AEC category is not visible on the toolbar.
		/// </summary>
		NoAEC			= 1,
		/// <summary>
		/// Object category is not visible on the toolbar.
		/// </summary>
		NoObjects		= 2,
		/// <summary>
		/// Texture category is not visible on the toolbar.
		/// </summary>
		NoTextures		= 4,
		/// <summary>
		/// Material category is not visible on the toolbar.
		/// </summary>
		NoMaterials		= 16,
		/// <summary>
		/// Graphics2D category is not visible on the toolbar.
		/// </summary>
		NoGraphics2D	= 32,
		/// <summary>
		/// Producer category is not visible on the toolbar.
		/// </summary>
		NoProducer		= 64,
		/// <summary>
		/// Architect category is not visible on the toolbar.
		/// </summary>
		NoArchitects	= 128,
		/// <summary>
		/// Group Objects category is not visible on the toolbar.
		/// </summary>
		NoObjectGroups = 256
	};

	/// <summary>
	/// Defines the constants which determine the suppression of the dialogs.
	/// </summary>
	[Flags]
	public enum SuppressedDialogFlags
	{
		/// <summary>
		/// No dialogs are suppressed.
		/// </summary>
		None		= 0x00,
		/// <summary>
		/// The object dialog will not appear.
		/// </summary>
		Object		= 0x01,
		/// <summary>
		/// The Material dialog will not appear.
		/// </summary>
		Material	= 0x02,
		/// <summary>
		/// The texture dialog will not appear.
		/// </summary>
		Textures	= 0x04
	};
}
