using System.Drawing;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// Represents an item of a <see cref="MaterialComboBox"/> with a material preview image.
	/// </summary>
	public class MaterialComboBoxItem
	{
		private readonly MaterialComboBox parent;
		private IMaterial material;
		private string text;
		private Image image;
		private object tag;


		public MaterialComboBoxItem()
		{
		}

		public MaterialComboBoxItem( MaterialComboBox parent, string text, IMaterial material )
		{
			this.parent = parent;
			this.text = text;
			this.material = material;

			// parent must not be null here.
			CreatePreview( parent.PreviewParams );
		}

		#region Methods

		void CreatePreview( MaterialComboBoxPreviewParams param )
		{
			if ( this.image != null )
			{
				// The image is the one cached on the previous material's Tag and used by other
				// items, so it is only let go here, not disposed.
				this.image = null;
			}

			if ( this.material != null )
			{
				// The preview is cached on the material Tag, so items that share a material share
				// one image.
				this.image = this.material.Tag as Image;

				if ( this.image == null )
				{
					if (param.Preview3D == true)
					{
						this.image = SceneManager.CreatePreviewForMaterial( this.material, param.PreviewWidth, param.PreviewHeight, Torvolio.Preview.AntialiasMode.Antialias8 );
					}
					else
					{
						//	draw image using color or texture image
						this.image						= new Bitmap( param.PreviewWidth, param.PreviewHeight );
						using ( Graphics graphics		= Graphics.FromImage( this.image ) )
						{
							//	draw base texture
							if ( this.material.HasTexture == true )
							{
								Image bTex				= null;
								try
								{
									bTex				= this.material.BaseTexture.CreateBitmap();
									// The texture is stretched to the preview size.
									graphics.DrawImage( bTex, 0, 0, param.PreviewWidth, param.PreviewHeight );
								}
								finally
								{
									if ( bTex != null )
									{
										bTex.Dispose();
									}
								}
							}
							else
							{
								using ( Brush br			= new SolidBrush( this.material.GetBaseColor() ) )
								{
									graphics.FillRectangle( br, 0, 0, param.PreviewWidth, param.PreviewHeight );
								}
							}
							graphics.Flush();
						}
					}

					// The cache is only written for a newly made image and never checked against
					// the current preview size.
					this.material.Tag = this.image;
				}
			}
		}

		/// <summary>
		/// The text the box shows for the item (its Text, the material's name).
		/// </summary>
		public override string ToString()
		{
			return this.text;
		}

		#endregion

		#region Properties

		public string Text
		{
			get
			{
				return this.text;
			}
			set
			{
				this.text = value;
			}
		}

		public IMaterial Material
		{
			get
			{
				return this.material;
			}
			set
			{
				if ( this.material != value )
				{
					this.material = value;
					// Items made with the empty constructor have no parent and never get a
					// preview.
					if ( this.parent != null )
					{
						CreatePreview( this.parent.PreviewParams );
					}
				}
			}
		}

		public Image Image
		{
			get
			{
				return this.image;
			}
		}

		public object Tag
		{
			get
			{
				return this.tag;
			}
			set
			{
				this.tag = value;
			}
		}

		#endregion
	}
}
