// ---------------------------------------------------------------------
// Interface for all materials
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{

  using System;
  using System.Drawing;
  using System.Runtime.InteropServices;

  /// <summary> Material class.
  /// The 3D render in your use case can implement these interface to display the materials,
  /// construct an equal copy from managed material description.
  /// 
  /// Outside the render this class can be use as a material database class
  /// that can be processed form external applications.
  /// 
  /// textures:
  /// 	You can specify a texture for each texture channel.
  /// 		
  /// 		Texture channels are: 
  /// 			BaseTexture, NormalMap.
  /// </summary>
  [ ComVisible(true) ]
  [ InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("FD98EDA8-21D8-42F0-BC2D-D82DF6B20785") ]
  public interface IMaterial : System.ICloneable
  {

    /// <summary>
    /// Material contract shared by renderers and material databases; DispId values are fixed for
    /// COM clients, so new members take new numbers.
    /// </summary>
    [DispId(1)] string Name				// @fn string Name { get; set; }
    {
      get;
      set;
    }

    /// <summary>
    /// NameGUID and GUID are separate identities, so a renamed material can keep its GUID.
    /// </summary>
    [DispId(2)] Guid NameGUID				// @fn Guid NameGUID { get; set; }
    {
      get;
      set;
    }

    [DispId(3)] Guid GUID				// @fn Guid GUID { get; set; }
    {
      get;
      set;
    }

    /// <summary>
    /// Factory that created this material, which lets a copy be made of the same material type.
    /// </summary>
    [DispId(4)] IMaterialFactory Factory		// @fn IMaterialFactory Factory { get; }
    {
      get;
    }

    [DispId(5)] bool TwoSided				// @fn bool TwoSided { get; set; }
    {
      get;
      set;
    }

    /// <summary>
    /// The Has properties say which groups of values this material uses.
    /// </summary>
    [DispId(6)] bool HasColor				// @fn bool HasColor { get; }
    {
      get;
    }

    /// <summary>
    /// Color4 form of the base color; GetBaseColor and SetBaseColor give the same value as
    /// System.Drawing.Color.
    /// </summary>
    [DispId(7)] Color4 BaseColor			// @fn Color4 BaseColor { get; set; }
    {
      get;
      set;
    }

    [DispId(9)] double DiffuseIntensity			// @fn double DiffuseIntensity { get; set; }
    {
      get;
      set;
    } 

    [DispId(10)] bool HasSpecular			// @fn bool HasSpecular { get; }
    {
      get;
    }

    [DispId(11)] Color4 SpecularColor			// @fn Color4 SpecularColor { get; set; }
    {
      get;
      set;
    }

    [DispId(12)] double SpecularIntensity		// @fn double SpecularIntensity { get; set; }
    {
      get;
      set;
    }

    /// <summary>
    /// Size of the specular highlight.
    /// </summary>
    [DispId(13)] double Shininess			// @fn double Shininess { get; set; }
    {
      get;
      set;
    }

    [DispId(14)] bool IsReflective			// @fn bool IsReflective { get; set; }
    {
      get;
      set;
    }

    [DispId(15)] bool HasEmissive			// @fn bool HasEmissive { get; }
    {
      get;
    }

    [DispId(16)] Color4 EmissiveColor			// @fn Color4 EmissiveColor { get; set; }
    {
      get;
      set;
    }

    [DispId(17)] double EmissiveIntensity		// @fn double EmissiveIntensity { get; set; }
    {
      get;
      set;
    } 

    [DispId(18)] bool HasTransparency			// @fn bool HasTransparency { get; }
    {
      get;
    }

    /// <summary>
    /// Transparency of the material; Refraction sets how light bends through it.
    /// </summary>
    [DispId(19)] double Transparency			// @fn double Transparency { get; set; }
    {
      get;
      set;
    } 

    [DispId(20)] double Refraction			// @fn double Refraction { get; set; }
    {
      get;
      set;
    } 

    [DispId(21)] bool HasTexture			// @fn bool HasTexture { get; }
    {
      get;
    }

    /// <summary>
    /// Base texture channel.
    /// </summary>
    [DispId(22)] ITexture BaseTexture			// @fn ITexture BaseTexture { get; set; }
    {
      get;
      set;
    }


		
    /// <summary>
    /// Normal map channel; NormalMapGain sets how strongly it bends the surface normals.
    /// </summary>
    [DispId(23)] bool HasNormalMap			// @fn bool HasNormalMap { get; }
    {
      get;
    }

    // Bumpmapping
    [DispId(24)] ITexture NormalMap			// @fn ITexture NormalMap { get; set; }
    {
      get;
      set;
    }

    // Bumpmapping
    [DispId(25)] double NormalMapGain			// @fn double NormalMapGain { get; set; }
    {
      get;
      set;
    }


    [DispId(26)] bool ReflectionMap			// @fn bool ReflectionMap { get; set; }
    {
      get;
      set;
    }

    /// <summary>
    /// When set, the texture is combined with the base color, in the amount given by TextureMix.
    /// </summary>
    [DispId(27)] bool TextureModulation			// @fn bool TextureModulation { get; set; }
    {
      get;
      set;
    }

    [DispId(28)] double TextureMix			// @fn double TextureMix { get; set; }
    {
      get;
      set;
    }

    /// <summary>
    /// Free slot for caller data.
    /// </summary>
    [DispId(29)] object Tag				// @fn object Tag { get; set; }
    {
      get;
      set;
    }

    /// <summary>
    /// When set, the material is kept when it would otherwise be disposed.
    /// </summary>
    [DispId(30)] bool LockDispose			// @fn bool LockDispose { get; set; }
    {
      get;
      set;
    }

    /// <summary>
    /// With cloneTextures false, the copy shares its texture objects with this material.
    /// </summary>
    [DispId(31)] IMaterial Clone(bool cloneTextures);
					// @fn IMaterial Clone(bool cloneTextures)

    [DispId(32)] void CopyFrom(
      IMaterial sourceMaterial, 
      bool cloneTextures);		// @fn void CopyFrom(IMaterial sourceMaterial, bool cloneTextures);

    /// <summary>
    /// Copies this material's values into targetMaterial, with the same texture rule as Clone.
    /// </summary>
    [DispId(33)] void CopyTo(
      IMaterial targetMaterial, 
      bool cloneTextures);		// @fn void CopyTo(IMaterial targetMaterial, bool cloneTextures);

    /// <summary>
    /// Writes the material as a chunk to the stream and returns the number of bytes written.
    /// </summary>
    [DispId(34)] int WriteChunk(System.IO.Stream inStream);
					// @fn int WriteChunk(System.IO.Stream inStream);

    [DispId(35)] bool ReadChunk(
      System.IO.Stream inStream,
      int dataLen);			// @fn bool ReadChunk(System.IO.Stream inStream, int dataLen);

    /// <summary>
    /// With ignoreName true, two materials that differ only in Name count as equal.
    /// </summary>
    [DispId(36)] bool IsEqualTo(IMaterial mat);
					// @fn bool IsEqualTo(IMaterial mat);

    [DispId(37)] bool IsEqualTo(IMaterial mat, bool ignoreName);
					// @fn bool IsEqualTo(IMaterial mat, bool ignoreName);

    [DispId(38)] Color GetBaseColor();	// @fn Color GetBaseColor();

    /// <summary>
    /// Sets BaseColor from a System.Drawing.Color.
    /// </summary>
    [DispId(39)] void SetBaseColor(Color col);
					// @fn void SetBaseColor(Color col);

    [DispId(40)] Color GetSpecularColor();
					// @fn Color GetSpecularColor();

    [DispId(41)] void SetSpecularColor(Color col);
					// @fn void SetSpecularColor(Color col);


    [DispId(42)] int ReferenceCount

    {
      get;
      set;
    }

  }

}
