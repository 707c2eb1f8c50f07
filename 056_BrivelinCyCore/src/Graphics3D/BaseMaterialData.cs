/*
 * Holds an editable copy of a material's settings for a dialog. CopyValuesFrom(IMaterial) fills
 * the fields from a material. The page edits them through the public properties, and
 * CopyValuesTo(IMaterial) writes them back, reloading the base texture only when the file name has
 * changed. The copy constructor and Clone go through CopyValuesTo(CyDialogData), which copies
 * every field, including the custom page text and images. CustomizeText and CustomizeImage store
 * those customisations, and AddDialogPages applies them to the single page it builds and binds to
 * this object.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms.Design;
using Torvolio.CyGUI.Base;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// The dialog data of a visual material (<see cref="IMaterial"/>): its name, colours,
	/// intensities, transparency and texture file, taken from the material with
	/// <see cref="CopyValuesFrom(IMaterial)"/> and given back with <see cref="CopyValuesTo(IMaterial)"/>.
	/// Its one dialog page shows the properties of the category <see cref="PropertyCategory"/>.
	/// </summary>
	public class BaseMaterialData : CyDialogData, ICyDialogPageProvider, ICyDialogPageCustomizer
	{
		/// <summary>
		/// The category of the properties the dialog page shows.
		/// </summary>
		public const string PropertyCategory = "Material";

		private string name;
		private Color baseColor;
		private double diffuseIntensity;
		private Color specularColor;
		private double specularIntensity;
		private double shininess;
		private Color emissiveColor;
		private double emissiveIntensity;
		private double transparency;
		private double refraction;
		private bool twoSided;
		private string textureFile;
		private bool textureModulation;
		private double textureMix;
		/// <summary>
		/// Page caption set through CustomizeText; null or empty keeps the page's own text.
		/// </summary>
		private string customText;
		/// <summary>
		/// Both images are set together through CustomizeImage; a null image keeps the page's
		/// default for that slot.
		/// </summary>
		private Image customListImage;
		private Image customTreeImage;

		public BaseMaterialData()
		{
		}

		public BaseMaterialData(BaseMaterialData source)
			: base(source)
		{
			// Runs the virtual CopyValuesTo(CyDialogData) after base(source), so every field of
			// this class is copied, including the page customisations.
			source.CopyValuesTo(this);
		}

		[Category(PropertyCategory), DisplayName("Name")]
		public string Name
		{
			get { return this.name; }
			set { this.name = value; }
		}

		[Category(PropertyCategory), DisplayName("Base colour")]
		public Color BaseColor
		{
			get { return this.baseColor; }
			set { this.baseColor = value; }
		}

		[Category(PropertyCategory), DisplayName("Diffuse intensity")]
		public double DiffuseIntensity
		{
			get { return this.diffuseIntensity; }
			set { this.diffuseIntensity = value; }
		}

		[Category(PropertyCategory), DisplayName("Specular colour")]
		public Color SpecularColor
		{
			get { return this.specularColor; }
			set { this.specularColor = value; }
		}

		[Category(PropertyCategory), DisplayName("Specular intensity")]
		public double SpecularIntensity
		{
			get { return this.specularIntensity; }
			set { this.specularIntensity = value; }
		}

		[Category(PropertyCategory), DisplayName("Shininess")]
		public double Shininess
		{
			get { return this.shininess; }
			set { this.shininess = value; }
		}

		[Category(PropertyCategory), DisplayName("Emissive colour")]
		public Color EmissiveColor
		{
			get { return this.emissiveColor; }
			set { this.emissiveColor = value; }
		}

		[Category(PropertyCategory), DisplayName("Emissive intensity")]
		public double EmissiveIntensity
		{
			get { return this.emissiveIntensity; }
			set { this.emissiveIntensity = value; }
		}

		[Category(PropertyCategory), DisplayName("Transparency")]
		public double Transparency
		{
			get { return this.transparency; }
			set { this.transparency = value; }
		}

		[Category(PropertyCategory), DisplayName("Refraction")]
		public double Refraction
		{
			get { return this.refraction; }
			set { this.refraction = value; }
		}

		[Category(PropertyCategory), DisplayName("Two-sided")]
		public bool TwoSided
		{
			get { return this.twoSided; }
			set { this.twoSided = value; }
		}

		/// <summary>
		/// The file of the base texture (empty: no texture).
		/// </summary>
		[Category(PropertyCategory), DisplayName("Texture file")]
		[Editor(typeof(FileNameEditor), typeof(UITypeEditor))]
		public string TextureFile
		{
			get { return this.textureFile; }
			set { this.textureFile = value; }
		}

		[Category(PropertyCategory), DisplayName("Texture modulation")]
		public bool TextureModulation
		{
			get { return this.textureModulation; }
			set { this.textureModulation = value; }
		}

		[Category(PropertyCategory), DisplayName("Texture mix")]
		public double TextureMix
		{
			get { return this.textureMix; }
			set { this.textureMix = value; }
		}

		/// <summary>
		/// Takes the values of the material.
		/// </summary>
		public void CopyValuesFrom(IMaterial material)
		{
			if (material == null)
			{
				throw new BaseArgumentNullException("material");
			}

			this.name = material.Name;
			this.baseColor = material.GetBaseColor();
			this.diffuseIntensity = material.DiffuseIntensity;
			this.specularColor = material.GetSpecularColor();
			this.specularIntensity = material.SpecularIntensity;
			this.shininess = material.Shininess;
			// A material without an emissive colour is read as black. CopyValuesTo always writes a
			// Color4 back, so applying the values gives such a material an explicit black emissive
			// colour.
			this.emissiveColor = material.EmissiveColor != null ? material.EmissiveColor.ToColor() : Color.Black;
			this.emissiveIntensity = material.EmissiveIntensity;
			this.transparency = material.Transparency;
			this.refraction = material.Refraction;
			this.twoSided = material.TwoSided;
			// The texture's Name serves as its file name. No texture gives an empty string, which
			// CopyValuesTo takes to mean the texture is removed.
			this.textureFile = material.BaseTexture != null ? material.BaseTexture.Name : string.Empty;
			this.textureModulation = material.TextureModulation;
			this.textureMix = material.TextureMix;
		}

		/// <summary>
		/// Gives the material these values; a changed texture file is loaded as its base texture.
		/// </summary>
		public void CopyValuesTo(IMaterial material)
		{
			if (material == null)
			{
				throw new BaseArgumentNullException("material");
			}

			material.Name = this.name;
			material.SetBaseColor(this.baseColor);
			material.DiffuseIntensity = this.diffuseIntensity;
			material.SetSpecularColor(this.specularColor);
			material.SpecularIntensity = this.specularIntensity;
			material.Shininess = this.shininess;
			material.EmissiveColor = new Color4(this.emissiveColor);
			material.EmissiveIntensity = this.emissiveIntensity;
			material.Transparency = this.transparency;
			material.Refraction = this.refraction;
			material.TwoSided = this.twoSided;
			// The comparison is by name against the current texture. For example, with wood.png on
			// the material, a file of wood.png loads nothing, an empty file removes the texture,
			// and stone.png loads a new one.
			string oldTextureFile = material.BaseTexture != null ? material.BaseTexture.Name : string.Empty;
			if (string.IsNullOrEmpty(this.textureFile))
			{
				material.BaseTexture = null;
			}
			else if (this.textureFile != oldTextureFile)
			{
				ITexture texture = SceneManager.LoadTexture(this.textureFile);
				// If loading returns null, the material keeps its previous texture while
				// textureFile still holds the new name. The names therefore still differ, and the
				// next apply tries the load again.
				if (texture != null)
				{
					material.BaseTexture = texture;
				}
			}
			material.TextureModulation = this.textureModulation;
			material.TextureMix = this.textureMix;
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			BaseMaterialData target = destination as BaseMaterialData;
			// Data of another type, or this same object, is left as it is, without an exception.
			if (target == null || target == this)
			{
				return;
			}

			target.name = this.name;
			target.baseColor = this.baseColor;
			target.diffuseIntensity = this.diffuseIntensity;
			target.specularColor = this.specularColor;
			target.specularIntensity = this.specularIntensity;
			target.shininess = this.shininess;
			target.emissiveColor = this.emissiveColor;
			target.emissiveIntensity = this.emissiveIntensity;
			target.transparency = this.transparency;
			target.refraction = this.refraction;
			target.twoSided = this.twoSided;
			target.textureFile = this.textureFile;
			target.textureModulation = this.textureModulation;
			target.textureMix = this.textureMix;
			// The page customisations travel with the copy, so a cloned data object builds its
			// page with the same text and images.
			target.customText = this.customText;
			target.customListImage = this.customListImage;
			target.customTreeImage = this.customTreeImage;
		}

		public override object Clone()
		{
			return new BaseMaterialData(this);
		}

		#region ICyDialogPageProvider

		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				// Without arguments no page is added, and false reports that nothing was provided.
				return false;
			}

			BaseMaterialDataPage page = new BaseMaterialDataPage();
			// The page's grid selects this object, so edits land directly in these fields.
			page.SetDataReference(this);
			// Each customisation overrides the page only when it is set; an empty text or a null
			// image keeps the page's default.
			if (!string.IsNullOrEmpty(this.customText))
			{
				page.Text = this.customText;
			}
			if (this.customListImage != null)
			{
				page.ListImage = this.customListImage;
			}
			if (this.customTreeImage != null)
			{
				page.TreeImage = this.customTreeImage;
			}
			args.AddDialogPage(page);
			return true;
		}

		#endregion

		#region ICyDialogPageCustomizer

		public int PageCount
		{
			// Fixed at one, matching the single page AddDialogPages adds, so customisations act
			// only on index 0.
			get { return 1; }
		}

		public void CustomizeText(int pageIndex, string text)
		{
			// Any other index is ignored without error, since there is no second page.
			if (pageIndex == 0)
			{
				this.customText = text;
			}
		}

		public void CustomizeImage(int pageIndex, Image listImage, Image treeImage)
		{
			if (pageIndex == 0)
			{
				this.customListImage = listImage;
				this.customTreeImage = treeImage;
			}
		}

		#endregion
	}
}
