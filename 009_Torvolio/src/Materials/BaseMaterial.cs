using System;
using System.Drawing;
using System.IO;
using System.Text;
using System.Resources;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Globalization;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyMath;

namespace Materials
{
	/// <summary>
	/// Holds information for an opengl material. The base material
	/// is a simple material with the following attributes:
	/// diffuse-color (stored in <see cref="BaseColor"/>), diffuse intensity (<see cref="DiffuseIntensity"/>),
	/// specular color (<see cref="SpecularColor"/>), specular intensity (<see cref="SpecularIntensity"/>),
	/// shininess (<see cref="Shininess"/>), emissive color (<see cref="EmissiveColor"/>), 
	/// emissive intensity (<see cref="EmissiveIntensity"/>), transparency (<see cref="Transparency"/>),
	/// refraction usually 1.0 but slightly different, if individual objects are refractive. The colors are always stored in 
	/// instances of the <see cref="Color4"/> structure. The intensities are doubles. DiffuseIntensity can range
	/// from 0.0 to 1.0. Sheen ranges from 0.0 (= teflon) to 1.0 (=polished), specular ranges
	/// from 0.0 (=dull) to 2.0 (=glowing). Emissive intensity ranges from 0.0 (no glow) to 1.0 (glowing). 
	/// Transparency ranges from 0.0 (= opaque) to 1.0 (= fully transparent).</br>
	/// One important feature is <see cref="BaseTexture" />. It can hold a <see cref="ITexture"/>. Its default 
	/// is null. The BaseTexture is then used to texture mesh.</br>
	/// This material also can be two-sided. This can be set using <see cref="TwoSided" />.</br>
	/// <para>This class is internal because it relies on OpenGl information that shouldn't be used
	/// outside this context. It implements <see cref="IMaterial"/> which represents
	/// the common abstract interface that is used with the outside world.</para>
	/// </summary>
	[Serializable]
	internal class BaseMaterial : IMaterial, ICloneable
	{
		#region Class members
		/// <summary>
		/// Internal force the <see cref="Name"/> to be unique over all instances of <c>BaseMaterial</c>.
		/// This ID does not change.
		/// </summary>
		private Guid nameGUID = Guid.NewGuid();

		/// <summary>
		/// Internal force the <see cref="GUID"/> to be unique over all instances of <c>BaseMaterial</c>.
		/// This ID can change! It is changed every time the OpenGL representation has to be updated.
		/// This is for internal use only.
		/// </summary>
		private Guid guid = Guid.NewGuid();

		/// <summary>
		/// Holds the material's base color in [0..1] RGBA format.
		/// </summary>
		private Color4 baseColor = new Color4( 1.0, 1.0, 1.0, 0.0);

		/// <summary>
		/// Holds the material's diffuse intensity in [0..1].
		/// </summary>
		private double diffuseIntensity = 0.6;

		/// <summary>
		/// Holds the material's specular color in [0..1] RGBA format.
		/// </summary>
		private Color4 specularColor = new Color4( 1.0, 1.0, 1.0, 0.0);

		/// <summary>
		/// Holds the material's specular intensity in [0..2].
		/// </summary>
		private double specularIntensity = 0.4;

		/// <summary>
		/// Holds the material's shininess in [0..1].
		/// </summary>
		private double shininess = 0.5;
		
		/// <summary>
		/// Holds the flag that indicates whether the material is reflective.
		/// </summary>
		private bool isReflective = false;

		/// <summary>
		/// Holds the material's emissive color in [0..1] RGBA format.
		/// </summary>
		private Color4 emissiveColor = new Color4( 1.0, 1.0, 1.0, 0.0 );
		
		/// <summary>
		/// Holds the material's emissive intensity in [0..1].
		/// </summary>
		private double emissiveIntensity = 0.0;

		/// <summary>
		/// Holds the material's transparency in [0..1].
		/// </summary>
		private double transparency = 0.0;

		/// <summary>
		/// Holds the material's refraction in [+1..+inf].
		/// </summary>
		private double refraction = 1.0;

		/// <summary>
		/// Holds the material's normal map gain in [-1..1].
		/// </summary>
		private double normalMapGain = 1.0;

		/// <summary>
		/// Holds whether enviroment reflections are used to texture.
		/// </summary>
		private bool reflectionMap = false;

		/// <summary>
		/// Holds whether the material is texture-modulated with the underlying objects
		/// base color.
		/// </summary>
		private bool textureModulation = false;

		/// <summary>
		/// Holds the material's texture modulation index in [0..1].
		/// </summary>
		private double textureMix = 1.0;

		/// <summary>
		/// Holds the material's base texture.
		/// </summary>
		private ITexture baseTexture = null;

		/// <summary>
		/// Holds the material's normal map.
		/// </summary>
		private ITexture normalMap = null;

		/// <summary>
		/// Individual material flag.
		/// </summary>
		private bool isTwoSided = false;

		/// <summary>
		/// Another variable for an attached object that is associated with this material.
		/// </summary>
		private object tag = null;

		/// <summary>
		/// A flag determining whether this material is locked for automatic disposal.
		/// </summary>
		private bool disposeLocked = false;

		/// <summary>
		/// Represents the default references of this material. If so, it will be removed by
		/// default from the scene.
		/// </summary>
		private int referenceCount = 0;

		/// <summary>
		/// Holds the materials creator.
		/// </summary>
		private IMaterialFactory creator;
		#endregion

		#region Constructors
		/// <summary>
		/// Main constructor which creates a base material. <paramref name="creator"/> holds the
		/// creator of this material.
		/// </summary>
		/// <param name="creator">Creator of this material.</param>
		public BaseMaterial( IMaterialFactory creator )
		{
			// Registers an empty name under nameGUID so that Name has an entry to read and write.
			// The finaliser removes this entry.
			this.creator = creator;
			
			// name this material
			Dictionary.AddEntry( nameGUID, "" );
		}

		/// <summary>
		/// Destructor calling release code.
		/// </summary>
		~BaseMaterial()
		{
			// destroy name handle
			Dictionary.RemoveEntries( nameGUID );
	
			// release textures
			if ( baseTexture != null ) baseTexture.ReferenceCount--;
			// The finaliser gives back the texture references this material took in the
			// BaseTexture and NormalMap setters and in CopyFrom.
			if ( normalMap != null ) normalMap.ReferenceCount--;
			baseTexture = null;
			normalMap = null;
		}
		#endregion

		#region Override of IClonable
		/// <summary>
		/// Returns a cloned copy of this material. This does not clone the BaseTexture (only the reference is
		/// copied), if it is not null. If you want to explicitly clone the BaseTexture use <see cref="Clone(bool)"/>.
		/// </summary>
		/// <returns>A copy of this object without having copied the Base Texture.</returns>
		public virtual object Clone()
		{
			return Clone( false );
		}
		#endregion
		
		#region Properties
		/// <summary>
		/// Gets or sets the individual name of this material. This is
		/// realized using the Localized-Resource-Facility instead of
		/// a normal string to name-lookup. The name can always be set
		/// no matter whether the name is referenced elsewhere or not. The
		/// name must not be null, but it can be empty.
		/// </summary>
		public virtual string Name
		{
			get
			{
				return Dictionary.GetEntry( nameGUID );
			}
			set
			{
				// set name
				Dictionary.SetEntry( nameGUID, value );
			}
		}

		/// <summary>
		/// Gets or sets the guid used to manage name and material of the object by the <see cref="Name"/>
		/// resource manager.
		/// </summary>
		public virtual Guid NameGUID
		{
			get
			{
				return nameGUID;
			}
			set
			{
				nameGUID = value;
			}
		}

		/// <summary>
		/// Gets or sets the OpenGl-Material's Guid. The Guid of a Material is unique along
		/// the whole application. If this material is changed, all objects referencing this 
		/// identifier have to reload their whole material data. The scene manager is
		/// notified of every change.
		/// </summary>
		public virtual Guid GUID
		{
			get
			{
				return guid;
			}
			set
			{
				Guid oldGUID = this.guid;
				this.guid = value;
				// The scene manager is told the old and new GUIDs so that objects using the old
				// one can reload.
				SceneManager.OnMaterialGuidChanged( this, oldGUID, this.guid );
			}
		}

		/// <summary>
		/// Gets the creator of this material.
		/// </summary>
		public virtual IMaterialFactory Factory
		{
			get
			{
				return creator;
			}
		}

		/// <summary>
		/// Gets or sets the individual two-sided flag. If the flag is true and two-sided rendering
		/// is done, then front and backsides are rendered. If the flag is set to false and two-sided
		/// rendering is done, then only the frontside is rendered. The normals are always ensured to
		/// be reversely set such that if two-sided is done, the lighting is always computed correctly.
		/// In 2D orthogonal mode, it is ignored that means that the two sides are rendered.
		/// </summary>
		public virtual bool TwoSided
		{
			get
			{
				return isTwoSided;
			}
			set
			{
				isTwoSided = value;
			}
		}

		
		/// <summary>
		/// Gets the flag that determines whether this material has a base color. It is
		/// always true.
		/// </summary>
		public virtual bool HasColor
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Gets or sets the diffuse color of this material for the base color,
		/// within the range of [0..1] per channel. An exception is thrown, if null
		/// is set rather than a color.
		/// </summary>
		public virtual Color4 BaseColor
		{
			get
			{
				return baseColor;
			}
			set
			{
				// The values are copied into the existing Color4 rather than replacing the
				// reference, so the caller's instance never becomes shared. Each channel is then
				// clipped into 0..1.
				baseColor.CopyValuesFrom( value );
				baseColor.Clip();
			}
		}

		/// <summary>
		/// Gets or sets the diffuse intensity of this material in the interval [0..1].
		/// </summary>
		public virtual double DiffuseIntensity
		{
			get
			{
				return diffuseIntensity;
			}
			set
			{
				if ( value < 0.0 ) diffuseIntensity = 0.0;
				else if ( value > 1.0 ) diffuseIntensity = 1.0;
				else diffuseIntensity = value;
			}
		}

		/// <summary>
		/// Gets the flag that determines whether this material has a specular color. It is
		/// always true.
		/// </summary>
		public virtual bool HasSpecular
		{
			get
			{
				// always use specular since this is an OpenGL1.1 feature
				return true;
			}
		}

		/// <summary>
		/// Gets or sets the specular color of this material
		/// within the range of [0..1] per channel. An exception is thrown, if null
		/// is set rather than a color.
		/// </summary>
		public virtual Color4 SpecularColor
		{
			get
			{
				return specularColor;
			}
			set
			{
				specularColor.CopyValuesFrom( value );
				specularColor.Clip();
			}
		}

		/// <summary>
		/// Gets or sets the specular intensity of this material in the interval [0..2].
		/// Please note that the specular highlights are not those surface highlights
		/// which we are used to. The highlights are not quite round but fuzzy and oblong!
		/// As emissive property, specular is realised due to OpenGL 1.1 compatibility
		/// reasons.
		/// </summary>
		public virtual double SpecularIntensity
		{
			get
			{
				return specularIntensity;
			}
			set
			{
				if ( value < 0.0 ) specularIntensity = 0.0;
				else if ( value > 2.0 ) specularIntensity = 2.0;
				else specularIntensity = value;
			}
		}

		/// <summary>
		/// Gets or sets the shininess of this material in the interval [0..1]. A Teflon
		/// object has the shininess 0.0 while a polished metal or crystal object has
		/// a shininess of 1.0. Sheen is used in conjunction with SpecularIntensity. 
		/// </summary>
		public virtual double Shininess
		{
			get
			{
				return shininess;
			}
			set
			{
				if ( value < 0.0 ) shininess = 0.0;
				else if ( value > 1.0 ) shininess = 1.0;
				else shininess = value;
			}
		}

		/// <summary>
		/// Gets or sets the flag that indicates whether the material should be rendered reflective, which is only
		/// possible for single viewport applications.
		/// </summary>
		public virtual bool IsReflective
		{
			get
			{
				return isReflective;
			}
			set
			{
				isReflective = value;
			}
		}

		/// <summary>
		/// Gets the flag that determines whether this material has a visible emissive term.
		/// </summary>
		public virtual bool HasEmissive
		{
			get
			{
				// Intensities or channels under 1/256 count as no glow, because they would round
				// to zero at 8-bit output. For example, an intensity of 0.003 gives false.
				if ( emissiveIntensity < 1.0 / 256.0 ) return false;
				//	because  255 is the highest value, and it is /256'ed within scenemanager class!
				if ( emissiveColor.r < 1.0/256.0 &&
					 emissiveColor.g < 1.0/256.0 &&
					 emissiveColor.b < 1.0/256.0 ) return false;

				return true;
			}
		}

		/// <summary>
		/// Gets or sets the emissive color of this material used for glowing
		/// objects within the range of [0..1] per channel. An exception is thrown,
		/// if null is set rather than a color.
		/// </summary>
		public virtual Color4 EmissiveColor
		{
			get
			{
				return emissiveColor;
			}
			set
			{
				emissiveColor.CopyValuesFrom( value );
				emissiveColor.Clip();
			}
		}

		/// <summary>
		/// Gets or sets the emissive intensity of this material in the interval [0..1].
		/// If the emissive intensity is set to a minimal value, then no emissive
		/// term is used.
		/// </summary>
		public virtual double EmissiveIntensity
		{
			get
			{
				return emissiveIntensity;
			}
			set
			{
				if ( value < 0.0 ) emissiveIntensity = 0.0;
				else if ( value > 1.0 ) emissiveIntensity = 1.0;
				else emissiveIntensity = value;
			}
		}

		/// <summary>
		/// Gets the flag that indicates whether this material has a transparency value
		/// that renders this material to appear transparent.
		/// </summary>
		public virtual bool HasTransparency
		{
			get
			{
				// if has alpha channel, always see through
				if ( baseTexture != null && baseTexture.AlphaChannel ) return true;
											 
				// allow minimal transparancy
				if ( transparency <= 1.0 / 256.0 ) return false;
				
				// A base texture with an alpha channel makes the material transparent even when
				// transparency is 0. Otherwise, values up to 1/256 still count as opaque.
				return true;
			}
		}

		/// <summary>
		/// Gets or sets the transparency of this material.A value of 0.0 means
		/// non-transparent. 0.5 means semi-transparent and 1.0 is full transparency.
		/// </summary>
		public virtual double Transparency
		{
			get
			{
				return transparency;
			}
			set
			{
				if ( value < 0.0 ) transparency = 0.0;
				else if ( value > 1.0 ) transparency = 1.0;
				else transparency = value;
			}
		}

		/// <summary>
		/// Gets or sets the refraction of this material. The minimum value for
		/// refraction is 1.0 (meaning no refraction). Water e.g. has a refraction of 1.33,
		/// glass 1.52 and diamonds 2.42.
		/// </summary>
		public virtual double Refraction
		{
			get
			{
				return refraction;
			}
			set
			{
				// No upper bound is applied; 1.0 is the floor.
				if ( value < 1.0 ) refraction = 1.0;
				else refraction = value;
			}
		}

		/// <summary>
		/// Determines whether a base/diffuse texture map is attached to this material.
		/// </summary>
		public virtual bool HasTexture
		{
			get
			{
				return baseTexture != null;
			}
		}

		/// <summary>
		/// Gets or sets the harware specific base texture of this material.
		/// </summary>
		public virtual ITexture BaseTexture
		{
			get
			{
				return baseTexture;
			}
			set
			{
				ITexture oldTexture = baseTexture as ITexture;
				// Assigning the texture that is already set returns early, so the reference count
				// is not changed. The new texture is counted up before the old one is counted
				// down.
				if ( oldTexture == value ) return;

				// set other texture
				baseTexture = value;
				if ( baseTexture != null ) baseTexture.ReferenceCount++;
				if ( oldTexture != null ) oldTexture.ReferenceCount--;
			}
		}
		
		/// <summary>
		/// Determines whether a normal map is attached to this material.
		/// </summary>
		public virtual bool HasNormalMap
		{
			get
			{
				return normalMap != null;
			}
		}

		/// <summary>
		/// Gets or sets the hardware specific normal map of this material.
		/// </summary>
		public virtual ITexture NormalMap
		{
			get
			{
				return normalMap;
			}
			set
			{
				ITexture oldTexture = normalMap;
				// The same ordering is used as for BaseTexture.
				if ( oldTexture == value ) return;

				// set other texture
				normalMap = value;
				if ( normalMap != null ) normalMap.ReferenceCount++;
				if ( oldTexture != null ) oldTexture.ReferenceCount--;
			}
		}

		/// <summary>
		/// Gets or sets the normal map gain for the greyscale shift of the attached normal map. Must be within [-1.0..1.0]. A value of 1.0 results in maximal height, the 
		/// gamut -1.0 results in minimal height. Use a value of 0.0 to base the normal on the mathematical surface normal. A value of 0.5 results in a semimaximal gain.
		/// </summary>
		public virtual double NormalMapGain
		{
			get
			{
				return normalMapGain;
			}
			set
			{
				if ( value < -1.0 ) normalMapGain = -1.0;
				else if ( value > 1.0 ) normalMapGain = 1.0;
				else normalMapGain = value;
			}
		}

		/// <summary>
		/// Gets or sets whether an environmental map (also called sphere map) is computed
		/// using the camera's view direction. Gives a mirroring effect to objects.
		/// </summary>
		public virtual bool ReflectionMap
		{
			get
			{
				return reflectionMap;
			}
			set
			{
				reflectionMap = value;
			}
		}

		/// <summary>
		/// Gets or sets whether base/diffuse texture is modulated (overlayed) with the
		/// objects base color.
		/// </summary>
		public virtual bool TextureModulation
		{
			get
			{
				return textureModulation;
			}
			set
			{
				textureModulation = value;
			}
		}

		/// <summary>
		/// Gets or sets the mixing amount with which the base texture is combined with
		/// the object's material in the range of [0..1].
		/// </summary>
		public virtual double TextureMix
		{
			get
			{
				return textureMix;
			}
			set
			{
				if ( value < 0.0 ) textureMix = 0.0;
				else if ( value > 1.0 ) textureMix = 1.0;
				else textureMix = value;
			}
		}

		/// <summary>
		/// Gets or sets the user data atatched to this material as a tag. It might
		/// be null explicitly.
		/// </summary>
		public virtual object Tag
		{
			get
			{
				return tag;
			}
			set
			{
				tag = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the lock flag. An locked material will never be disposed onto the hardware.
		/// </summary>
		public virtual bool LockDispose
		{
			get
			{
				return disposeLocked;
			}
			set
			{
				disposeLocked = value;
			}
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Duplicates this material.
		/// </summary>
		/// <param name="cloneTextures">The flag determining if only material should be cloned or also
		/// the base texture if it is not null.</param>
		/// <returns>The fully copied material.</returns>
		public virtual IMaterial Clone( bool cloneTextures )
		{
			// The copy is created through the scene manager using this material's factory name, so
			// it is registered as a new material with its own GUIDs.
			IMaterial resultMaterial = SceneManager.CreateMaterial( Factory.Name );
			resultMaterial.CopyFrom( this, cloneTextures );
			return resultMaterial;
		}

		/// <summary>
		/// Copy this material from another one. Textures does not have to be cloned and
		/// in this case only the reference to a material is assigned.
		/// </summary>
		/// <param name="sourceMaterial">The material to use as source.</param>
		/// <param name="cloneTextures">The flag determining if only material should be cloned or also
		/// the base texture if it is not null.</param>
		public virtual void CopyFrom( IMaterial sourceMaterial, bool cloneTextures )
		{
			if ( sourceMaterial == null )
			{
				throw new BaseArgumentNullException( "sourceMaterial" );
			}
			// The name is copied into this material's own dictionary entry, and nameGUID is not
			// shared.
			this.Name = sourceMaterial.Name;

			isTwoSided = sourceMaterial.TwoSided;
			
			// base color
			baseColor.CopyValuesFrom( sourceMaterial.BaseColor );
			diffuseIntensity = sourceMaterial.DiffuseIntensity;

			// specular color
			specularColor.CopyValuesFrom( sourceMaterial.SpecularColor );
			specularIntensity = sourceMaterial.SpecularIntensity;
			shininess = sourceMaterial.Shininess;

			isReflective = sourceMaterial.IsReflective;

			// emissive color
			emissiveColor.CopyValuesFrom( sourceMaterial.EmissiveColor );
			emissiveIntensity = sourceMaterial.EmissiveIntensity;

			// transparency
			transparency = sourceMaterial.Transparency;
			refraction = sourceMaterial.Refraction;

            normalMapGain = sourceMaterial.NormalMapGain;
			reflectionMap = sourceMaterial.ReflectionMap;
			textureModulation = sourceMaterial.TextureModulation;
			textureMix = sourceMaterial.TextureMix;

			// The old textures are captured first and only counted down after the new ones have
			// been counted up. This way, copying the same texture onto itself never drops its
			// count to zero in between.
			ITexture oldTexture = baseTexture;
			ITexture oldNormalMap = normalMap;
			// clone textures, if any
			if ( cloneTextures ) 
			{
				if ( sourceMaterial.BaseTexture != null ) 
				{
					// A cloned texture also gets the increment below, on top of whatever count
					// Clone gives it.
					baseTexture = (ITexture) sourceMaterial.BaseTexture.Clone();
				} 
				else 
				{
					baseTexture = null;
				}
				if ( sourceMaterial.NormalMap != null ) 
				{
					normalMap = (ITexture) sourceMaterial.NormalMap.Clone();
				} 
				else 
				{
					normalMap = null;
				}
			}
				// simply assign textures without cloning
			else 
			{
				baseTexture = sourceMaterial.BaseTexture;
				normalMap = sourceMaterial.NormalMap;
			}
			if ( baseTexture != null ) baseTexture.ReferenceCount++;
			if ( normalMap != null ) normalMap.ReferenceCount++;
			if ( oldTexture != null ) oldTexture.ReferenceCount--;
			if ( oldNormalMap != null ) oldNormalMap.ReferenceCount--;
		}

		/// <summary>
		/// Copy this material onto another one. Textures does not have to be cloned and
		/// in this case only the reference to a material is assigned.
		/// </summary>
		/// <param name="targetMaterial">The material onto copy the values into.</param>
		/// <param name="cloneTextures">The flag determining if only material should be cloned or also
		/// the base texture if it is not null.</param>
		public virtual void CopyTo( IMaterial targetMaterial, bool cloneTextures )
		{
			if ( targetMaterial == null )
			{
				throw new BaseArgumentNullException( "targetMaterial" );
			}
			// Delegates to the target, so the target's own CopyFrom rules decide how it handles
			// the reference counts.
			targetMaterial.CopyFrom( this, cloneTextures );
		}

		/// <summary>
		/// Writes the binary data via given stream.
		/// </summary>
		/// <param name="inStream">The stream into which the chunk must be written.</param>
		/// <returns>The length of the written bytes.</returns>
		public virtual int WriteChunk( Stream inStream )
		{
			Encoding enc = Encoding.Default;
			// The writer is not disposed, so the caller's stream stays open.
			BinaryWriter bWriter = new BinaryWriter( inStream, enc );
			// write more data
			bWriter.Write( ( byte )( textureMix * 255.0 ) );
			bWriter.Write( ( byte )( normalMapGain * 255.0 ) );
			bWriter.Write( ( float ) specularIntensity );
			// The byte above cannot hold a negative gain, so the gain follows with its sign.
			bWriter.Write( ( float ) normalMapGain );
			// The return value is the byte count: two bytes plus two 4-byte floats.
			return( 1+1+4+4 );
		}

		/// <summary>
		/// Reads the binary data via given stream.
		/// </summary>
		/// <param name="inStream">The stream from which the chunk must be read.</param>
		/// <param name="dataLen">The length of the block.</param>
		/// <returns>Returns true if succeded.</returns>
		public virtual bool ReadChunk( Stream inStream, int dataLen )
		{
			// nothing is read if dataLen=0 !
			if ( dataLen > 0 ) 
			{
				Encoding enc = Encoding.Default;
				try 
				{
					BinaryReader bReader = new BinaryReader( inStream, enc );
					// Chunks are read according to their length: 1 byte gives only the mix, 2
					// bytes also give the gain, more also give the specular float, and more again
					// the gain with its sign. Fields not read keep their current values. For
					// example, 153 reads back as 0.6.
					textureMix = bReader.ReadByte() / 255.0;
					if ( dataLen > 1 )
					{
						normalMapGain = bReader.ReadByte() / 255.0;
						if ( dataLen > 2 )
						{
							specularIntensity = bReader.ReadSingle();
							if ( dataLen > 6 )
							{
								normalMapGain = bReader.ReadSingle();
							}
						}
					}
				}
				catch ( Exception ) 
				{
					// Read failures are reported as false, and fields read before the failure stay
					// updated.
					return false;
				}
			}
			// A zero or negative length reads nothing and still counts as success.
			return true;
		}

		/// <summary>
		/// Compares two materials if they are identical or different. That is,
		/// if both have equal values assigned.
		/// </summary>
		/// <param name="mat">The material to compare with.</param>
		/// <returns>Returns true if equal else false.</returns>
		public virtual bool IsEqualTo( IMaterial mat )
		{
			return IsEqualTo( mat, false );
		}

		/// <summary>
		/// Compares two materials if they are identical or different. No exception is thrown
		/// if <paramref name="mat"/> is null. In such cases false is returned.
		/// </summary>
		/// <param name="ignoreName">ignores the material name, if flag is true</param>
		/// <param name="mat">The material to compare with.</param>
		/// <returns>Returns true if equal else false.</returns>
		public virtual bool IsEqualTo( IMaterial mat, bool ignoreName )
		{
			if ( mat == null )
				return false;

			// check for type
			if ( this.GetType() != mat.GetType() )
				return false;

			// The name comparison is ordinal-aware but culture-sensitive, and case counts.
			if ( !ignoreName && ( String.Compare( this.Name, mat.Name ) != 0 ) )
				return false;

			if ( this.TwoSided != mat.TwoSided ) return false;
			if ( this.IsReflective != mat.IsReflective ) return false;
			if ( this.TextureModulation != mat.TextureModulation ) return false;
			if ( this.ReflectionMap != mat.ReflectionMap ) return false;

			// Colours and intensities match within 1/256, so values that differ by less than one
			// 8-bit step count as equal.
			if ( this.BaseColor.CompareTo( mat.BaseColor, 1.0/256.0 ) != 0 ) return false;
			if ( this.SpecularColor.CompareTo( mat.SpecularColor, 1.0/256.0 ) != 0 ) return false;
			if ( this.EmissiveColor.CompareTo( mat.EmissiveColor, 1.0/256.0 ) != 0 ) return false;
			
			if ( !Util.NearEqual( this.DiffuseIntensity, mat.DiffuseIntensity, 1.0/256.0 ) ) return false;
			if ( !Util.NearEqual( this.SpecularIntensity, mat.SpecularIntensity, 1.0/256.0 ) ) return false;
			if ( !Util.NearEqual( this.Shininess, mat.Shininess, 1.0/256.0 ) ) return false;
			if ( !Util.NearEqual( this.EmissiveIntensity, mat.EmissiveIntensity, 1.0/256.0 ) ) return false;

			if ( !Util.NearEqual( this.Transparency, mat.Transparency, 1.0/256.0 ) ) return false;
			// Refraction must match almost exactly, not within the 1/256 tolerance.
			if ( !Util.NearEqual( this.Refraction, mat.Refraction, double.Epsilon ) ) return false;
			if ( !Util.NearEqual( this.NormalMapGain, mat.NormalMapGain, 1.0/256.0 ) ) return false;
			if ( !Util.NearEqual( this.TextureMix, mat.TextureMix, 1.0/256.0 ) ) return false;
			
			if ( this.BaseTexture == null && mat.BaseTexture != null ) return false;
			if ( this.BaseTexture != null && mat.BaseTexture == null ) return false;
			// Textures count as equal when their GUIDs match, not when they are the same
			// reference.
			if ( this.BaseTexture != null && this.BaseTexture.GUID != mat.BaseTexture.GUID ) return false;
			
			if ( this.NormalMap == null && mat.NormalMap != null ) return false;
			if ( this.NormalMap != null && mat.NormalMap == null) return false;
			if ( this.NormalMap != null && this.NormalMap.GUID != mat.NormalMap.GUID ) return false;

			// all other attributes
			return true;
		}

		/// <summary>
		/// Returns the <see cref="BaseColor"/> as an instance of the <see cref="Color"/> class.
		/// </summary>
		/// <returns>A copy of <see cref="BaseColor"/> as Color structure.</returns>
		public virtual Color GetBaseColor()
		{
			Color hResult = new Color();
			// The result is converted through Color4, so the returned Color is a separate copy.
			baseColor.CopyValuesTo( out hResult );
			return hResult;
		}

		/// <summary>
		/// Sets the <see cref="BaseColor"/> to the given instance of the <see cref="Color"/> class.
		/// </summary>
		/// <param name="col">Color structur to use to set <see cref="BaseColor"/>.</param>
		public virtual void SetBaseColor( Color col )
		{
			// Unlike the BaseColor setter, no Clip is called here.
			baseColor.CopyValuesFrom( col );
		}

		/// <summary>
		/// Returns the <see cref="SpecularColor"/> as an instance of the <see cref="Color"/> class.
		/// </summary>
		/// <returns>A copy of <see cref="SpecularColor"/> as Color structure.</returns>
		public virtual Color GetSpecularColor()
		{
			Color hResult = new Color();
			specularColor.CopyValuesTo( out hResult );
			return hResult;
		}

		/// <summary>
		/// Sets the <see cref="SpecularColor"/> to the given instance of the <see cref="Color"/> class.
		/// </summary>
		/// <param name="col">Color structur to use to set <see cref="SpecularColor"/>.</param>
		public virtual void SetSpecularColor( Color col )
		{
			specularColor.CopyValuesFrom( col );
		}

		/// <summary>
		/// Gets or sets the reference count. If it drops to 0 or below, the material
		/// is removed from the scene.
		/// </summary>
		public virtual int ReferenceCount
		{
			get
			{
				return referenceCount;
			}
			set
			{ 
				referenceCount = value;
				// Setting zero or less removes the material from the scene, and this happens every
				// time such a value is set, not just the first time.
				if ( referenceCount <= 0 )
				{
					SceneManager.RemoveMaterial( this );
				}
			}
		}
		#endregion
	}
}
