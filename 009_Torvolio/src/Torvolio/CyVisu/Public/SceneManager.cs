using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Files;
using Torvolio.Preview;
using SceneControls;
using App.Rendering;
using Materials;
using Lighting;
using SceneFactories;
using System;
using System.Drawing;
using System.IO;

namespace Torvolio.CyVisu.Public
{
	/// <summary>
	/// SceneManager
	/// </summary>
	public sealed class SceneManager
	{
		#region cached materials
		/// <summary>
		/// Null until StartupInitialize has run.
		/// </summary>
		public static IMaterial DefaultMaterial {
			get { return ms_defaultMaterial; }
		}
		
		public static IMaterial SelectionMaterial {
			get { return ms_selectionMaterial; }
		}
		
		public static IMaterial TransparentMaterial {
			get { return ms_transparentMaterial; }
		}

		public static IMaterial HighlightMaterial {
			get { return ms_highlightMaterial; }
		}

		public static IMaterial CustomMaterial {
			get { return ms_customMaterial; }
		}
		#endregion

		public static RendererList Renderers {
			// Callers get a read-only wrapper, and the internal list changes only through the
			// create and dispose methods.
			get { return RendererList.ReadOnly(ms_renderers); }
		}
		
		public static SceneGraphList SceneGraphs {
			get { return SceneGraphList.ReadOnly(ms_sceneGraphs); }
		}

		// Prevent creation
		private SceneManager()
		{
		}
		
		#region material handler
		/// <summary>
		/// Returns the material factory with the given name if it exists, otherwise null.
		/// </summary>
		public static IMaterialFactory FindMaterialFactory(string factoryName)
		{
			try
			{
				foreach (IMaterialFactory factory in ms_materialFactories)
				{
					if (factory!=null)
					{
						// ignore case
						if (String.Compare(factory.Name, factoryName, true)==0)
						{
							return factory;
						}
					}
				}
				return null;
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Registers a new material factory.
		/// When a user wants to provide a custom material to the engine,
		/// he just needs to create a new factory which creates custom 
		/// materials and register it in the engine.
		/// </summary>
		public static void RegisterMaterialFactory(IMaterialFactory factory)
		{
			try
			{
				if (factory==null)
				{
					throw new BaseArgumentNullException("factory");
				}
				
				// Names are unique without regard to case; a second factory with a matching name
				// is silently ignored.
				IMaterialFactory existing = FindMaterialFactory(factory.Name);
				if (existing!=null)
				{
					return;
				}
				
				// add it to the list
				ms_materialFactories.Add(factory);
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.RegisterMaterialFactory", e);
			}
		}
		
		/// <summary>
		/// Unregisters the material factory with the given name
		/// </summary>
		public static IMaterialFactory UnregisterMaterialFactory(string factoryName)
		{
			try
			{
				// An empty name is treated the same as null, and both only give a null result.
				if (factoryName==null || factoryName.Equals(String.Empty))
				{
					throw new BaseArgumentNullException("factoryName");
				}
				
				IMaterialFactory existing = FindMaterialFactory(factoryName);
				if (existing==null)
				{
					return null;
				}
			
				// remove it from the list
				ms_materialFactories.Remove(existing);
				return existing;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates a material with the given factory.
		/// </summary>
		public static IMaterial CreateMaterial(string factoryName)
		{
			try
			{
				IMaterialFactory factory = FindMaterialFactory(factoryName);
				if (factory==null)
				{
					return null;
				}
				
				IMaterial material = factory.CreateMaterial();
				if (material==null)
				{
					return null;
				}
				
				// add it to the list
				ms_materials.Add(material.GUID, material);
				
				return material;
			}
			catch
			{
				return null;
			}
		}
		
		public static IMaterial CreateBaseMaterial()
		{
			try
			{
				return CreateMaterial("BaseMaterial");
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Loads a material from a file.
		/// First the file extension is examined to find the correct loader, then the file is loaded.
		/// </summary>
		public static IMaterial LoadMaterial(string fileName)
		{
			try
			{
				if (PathListItem.IsRelativePath(fileName))
				{
					fileName = IOManager.IORegistry[CyFileType.Material].DefaultPaths.GetAbsolutePath(fileName);
				}
			
				ILoader loader = IOManager.IORegistry[CyFileType.Material].FindLoaderByExtension(fileName);
				if (loader==null || !(loader is IMaterialLoader))
				{
					return null;
				}
				
				return (loader as IMaterialLoader).Load(fileName);
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Loads a material from a stream.
		/// </summary>
		public static IMaterial LoadMaterial(Stream inStream, string ext)
		{
			try
			{
				// Extension lookup expects a file name, so a dummy "x" is put before ext; ext must
				// include its leading dot, e.g. ".png" gives "x.png".
				ILoader loader = IOManager.IORegistry[CyFileType.Material].FindLoaderByExtension("x" + ext);
				if (loader==null || !(loader is IMaterialLoader))
				{
					return null;
				}
				
				return (loader as IMaterialLoader).Load(inStream);
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Writes a material to a file.
		/// First the file extension is examined to find the correct writer, then the file is written.
		/// </summary>
		public static bool WriteMaterial(IMaterial mat, string fileName)
		{
			try
			{
				IWriter writer = IOManager.IORegistry[CyFileType.Material].FindWriterByExtension(fileName);
				if (writer==null || !(writer is IMaterialWriter))
				{
					return false;
				}
				
				return (writer as IMaterialWriter).Write(mat, fileName);
			}
			catch
			{
				return false;
			}
		}
		
		/// <summary>
		/// Writes a material to an outgoing stream.
		/// </summary>
		public static bool WriteMaterial(IMaterial mat, Stream inStream, string ext)
		{
			try
			{
				IWriter writer = IOManager.IORegistry[CyFileType.Material].FindWriterByExtension("x" + ext);
				if (writer==null || !(writer is IMaterialWriter))
				{
					return false;
				}

				return (writer as IMaterialWriter).Write(mat, inStream);
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Adds a material to the internal storage manually.
		/// </summary>
		public static void AddMaterial(IMaterial theMat)
		{
			try
			{
				if (theMat==null)
				{
					throw new BaseArgumentNullException("theMat");
				}
				
				// check to see if we already have that object
				if (ms_materials.ContainsKey(theMat.GUID))
				{
					return;
				}
				
				// add it to the list
				ms_materials.Add(theMat.GUID, theMat);
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.AddMaterial", e);
			}
		}

		/// <summary>
		/// Disposes a material by decrementing its reference count value.
		/// </summary>
		/// <param name="theMaterial">Material to dispose.</param>
		public static void DisposeMaterial(IMaterial theMaterial)
		{
			try
			{
				if (theMaterial==null)
				{
					return;
				}	
				// The count may go below zero; removal treats any value of zero or less as unused.
				theMaterial.ReferenceCount--;
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.DisposeMaterial", e);
			}
		}
		
		/// <summary>
		/// Disposes a material and removes it from material storage manually.
		/// </summary>
		/// <param name="theMaterial">Material to remove.</param>
		public static void RemoveMaterial(IMaterial theMaterial)
		{
			try
			{
				if (theMaterial==null)
				{
					return;
				}
				// check to see if we have that object
				if (!ms_materials.ContainsKey(theMaterial.GUID))
				{
					return;
				}
				if (theMaterial.LockDispose)
				{
					return;
				}
				// Only materials whose reference count has dropped to zero or below are removed;
				// DisposeMaterial does this decrement.
				if (theMaterial.ReferenceCount>0)
				{
					return;
				}
				// The built-in materials are compared by GUID, so this throws if StartupInitialize
				// has not run; the catch below logs it.
				if (theMaterial.GUID==ms_defaultMaterial.GUID)
				{
					return;
				}
				if (theMaterial.GUID==ms_selectionMaterial.GUID)
				{
					return;
				}
				if (theMaterial.GUID==ms_transparentMaterial.GUID)
				{
					return;
				}
				if (theMaterial.GUID==ms_highlightMaterial.GUID)
				{
					return;
				}
				if (theMaterial.GUID==ms_customMaterial.GUID)
				{
					return;
				}
				
				// release associated textures
				theMaterial.BaseTexture = null;
				theMaterial.NormalMap = null;

				// remove it from the list
				ms_materials.Remove(theMaterial.GUID);
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.RemoveMaterial", e);
			}
		}
		
		/// <summary>
		/// Disposes all materials that are unused.
		/// </summary>
		public static void DisposeAllMaterials()
		{
			try
			{
				// create a list to hold the materials we want to remove
				MaterialList toDispose = new MaterialList();
				// Candidates are first gathered in a list because removing entries while
				// enumerating the dictionary would throw.
				foreach (System.Collections.Generic.KeyValuePair<System.Guid, IMaterial> pair in ms_materials)
				{
					if (pair.Value.ReferenceCount<=0 && pair.Value.LockDispose==false)
					{
						if (pair.Value.GUID==ms_defaultMaterial.GUID)
						{
							continue;
						}
						if (pair.Value.GUID==ms_selectionMaterial.GUID)
						{
							continue;
						}
						if (pair.Value.GUID==ms_transparentMaterial.GUID)
						{
							continue;
						}
						if (pair.Value.GUID==ms_highlightMaterial.GUID)
						{
							continue;
						}
						if (pair.Value.GUID==ms_customMaterial.GUID)
						{
							continue;
						}

						// add it to the list we want to remove
						toDispose.Add(pair.Value);
					}
				}
				
				// remove them from the dictionary
				foreach (IMaterial mat in toDispose)
				{
					// release associated textures
					mat.BaseTexture = null;
					mat.NormalMap = null;

					// remove it from the list if it exist
					ms_materials.Remove(mat.GUID);
				}
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.DisposeAllMaterials", e);
			}
		}
		
		/// <summary>
		/// Returns the materials in the material storage.
		/// </summary>
		public static IMaterialList GetMaterials(bool skipInternal)
		{
			MaterialList theList = new MaterialList();
			
			foreach (System.Collections.Generic.KeyValuePair<System.Guid, IMaterial> pair in ms_materials)
			{
				// Only materials still referenced are listed. Built-in materials are left out when
				// skipInternal is false and kept when it is true.
				if (pair.Value.ReferenceCount>0)
				{
					if (!skipInternal && (pair.Value.GUID==ms_defaultMaterial.GUID))
					{
						continue;
					}
					if (!skipInternal && (pair.Value.GUID==ms_selectionMaterial.GUID))
					{
						continue;
					}
					if (!skipInternal && (pair.Value.GUID==ms_transparentMaterial.GUID))
					{
						continue;
					}
					if (!skipInternal && (pair.Value.GUID==ms_highlightMaterial.GUID))
					{
						continue;
					}
					if (!skipInternal && (pair.Value.GUID==ms_customMaterial.GUID))
					{
						continue;
					}
					theList.Add(pair.Value);
				}
			}
			
			return theList;
		}

		/// <summary>
		/// Finds a material with the given name and returns it.
		/// </summary>
		public static IMaterial FindMaterial(string materialName)
		{
			try
			{
				foreach (System.Collections.Generic.KeyValuePair<System.Guid, IMaterial> pair in ms_materials)
				{
					if (pair.Value.Name==materialName)
					{
						return pair.Value;
					}
				}
				// found nothing
				return null;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Finds a material with the given GUID and returns it.
		/// </summary>
		public static IMaterial FindMaterial(Guid materialGuid)
		{
			try
			{
				// get material according to GUID
				IMaterial retValue;
				if (ms_materials.TryGetValue(materialGuid, out retValue))
				{
					return retValue;
				}
				// found nothing
				return null;
			}
			catch
			{
				return null;
			}
		}

		public static void OnMaterialGuidChanged(IMaterial mat, Guid oldGuid, Guid newGuid)
		{
			// The entry is re-keyed under the new GUID; if that GUID is already taken, the
			// material is dropped from storage altogether.
			ms_materials.Remove(oldGuid);

			// add new GUID
			if (ms_materials.ContainsKey(newGuid) == false)
			{
				ms_materials.Add(newGuid, mat);
			}
		}
		#endregion

		#region texture handler
		/// <summary>
		/// Returns the texture factory with the given name if it exists, otherwise null.
		/// </summary>
		public static ITextureFactory FindTextureFactory(string factoryName)
		{
			try
			{
				foreach (ITextureFactory factory in ms_textureFactories)
				{
					if (factory!=null)
					{
						// ignore case
						if (String.Compare(factory.Name, factoryName, true)==0)
						{
							return factory;
						}
					}
				}
				return null;
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Registers a new texture factory.
		/// When a user wants to provide a custom texture to the engine,
		/// he just needs to create a new factory which creates custom 
		/// textures and register it in the engine.
		/// </summary>
		public static void RegisterTextureFactory(ITextureFactory factory)
		{
			try
			{
				if (factory==null)
				{
					throw new BaseArgumentNullException("factory");
				}
				
				ITextureFactory existing = FindTextureFactory(factory.Name);
				if (existing!=null)
				{
					return;
				}
				
				// add it to the list
				ms_textureFactories.Add(factory);
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.RegisterTextureFactory", e);
			}
		}
		
		/// <summary>
		/// Unregisters the texture factory with the given name
		/// </summary>
		public static ITextureFactory UnregisterTextureFactory(string factoryName)
		{
			try
			{
				if (factoryName==null || factoryName.Equals(String.Empty))
				{
					throw new BaseArgumentNullException("factoryName");
				}
				
				ITextureFactory existing = FindTextureFactory(factoryName);
				if (existing==null)
				{
					return null;
				}
			
				// remove it from the list
				ms_textureFactories.Remove(existing);
				return existing;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates a texture with the given factory.
		/// </summary>
		public static ITexture CreateTexture(string factoryName)
		{
			try
			{
				ITextureFactory factory = FindTextureFactory(factoryName);
				if (factory==null)
				{
					return null;
				}
				
				ITexture texture = factory.CreateTexture();
				if (texture==null)
				{
					return null;
				}
				
				// add it to the list
				ms_textures.Add(texture.GUID, texture);
				
				return texture;
			}
			catch
			{
				return null;
			}
		}
		
		public static ITexture CreateBaseTexture()
		{
			try
			{
				return CreateTexture("BaseTexture");
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Loads a texture from a file.
		/// First the file extension is examined to find the correct loader, then the file is loaded.
		/// </summary>
		public static ITexture LoadTexture(string fileName)
		{
			return LoadTexture(fileName, FileTypeCategoryType.None);
		}
		
		/// <summary>
		/// Loads a texture from a file.
		/// First the file extension is examined to find the correct loader, then the file is loaded.
		/// </summary>
		public static ITexture LoadTexture(string fileName, FileTypeCategoryType fileTypeCategory)
		{
			try
			{
				if (PathListItem.IsRelativePath(fileName))
				{
					string requestedName = fileName;
					// this is added for support of custom search paths
					if ( fileTypeCategory == FileTypeCategoryType.Image )
					{
						fileName = IOManager.IOCategories[FileTypeCategoryType.Image].DefaultPaths.GetAbsolutePath(fileName);
					}
					else if ( fileTypeCategory == FileTypeCategoryType.Texture )
					{
						fileName = IOManager.IOCategories[FileTypeCategoryType.Texture].DefaultPaths.GetAbsolutePath(fileName);
					}

					// fallback to default search paths
					if ( fileTypeCategory == FileTypeCategoryType.None || fileName == null )
					{
						fileName = IOManager.IORegistry[CyFileType.Texture].DefaultPaths.GetAbsolutePath(requestedName);
					}
				}
				
				// first of all, look to see if we already have this texture in our list
				ITexture existing = FindTexture(fileName);
				if (existing!=null)
				{
					return existing;
				}

				// if it's not loaded yet, we need to load it now ...
				ILoader loader = IOManager.IORegistry[CyFileType.Texture].FindLoaderByExtension(fileName);
				if (loader==null || !(loader is ITextureLoader))
				{
					return null;
				}
				
				ITexture tex = (loader as ITextureLoader).Load(fileName);
				if (tex==null)
				{
					return null;
				}
				
				// try to construct a relative path from the fileName that was found ...
				String fullFileName = null;
				if ( fileTypeCategory == FileTypeCategoryType.Image )
				{
					fullFileName = IOManager.IOCategories[FileTypeCategoryType.Image].DefaultPaths.GetRelativePath(fileName);
				}
				else if ( fileTypeCategory == FileTypeCategoryType.Texture )
				{
					fullFileName = IOManager.IOCategories[FileTypeCategoryType.Texture].DefaultPaths.GetRelativePath(fileName);
				}
				// The name stored on the texture is, if possible, a path relative to the search
				// roots, so that later FindTexture calls by that relative name hit the cache.
				if ( fileTypeCategory == FileTypeCategoryType.None || fullFileName == null )
				{
					fullFileName = IOManager.IORegistry[CyFileType.Texture].DefaultPaths.GetRelativePath(fileName);
				}
				tex.Name = fullFileName!=null ? fullFileName : fileName;

                // Check for possible additional parameters in separate image database file
                string imagesDatabaseFileName = Path.Combine(Path.GetDirectoryName(fileName), "images.dat");
                if ( File.Exists(imagesDatabaseFileName) )
                {
                    using (ImageDatabaseFile imageDatabaseFile = new ImageDatabaseFile())
                    {
                        try
                        {
                            if ( imageDatabaseFile.Read(imagesDatabaseFileName) )
                            {
                                // Database keys are matched by the lower-case file name without
                                // its directory.
                                string relTexFilename = Path.GetFileName(fileName).ToLower();
                                if ( imageDatabaseFile.ImageDatabase.ContainsKey(relTexFilename) )
                                {
                                    ImageData img = imageDatabaseFile.ImageDatabase[relTexFilename];
                                    if ( img != null )
                                    {
                                        tex.PhysicalWidth = img.Width;
                                        tex.PhysicalHeight = img.Height;
                                    }
                                }
                            }
                        }
                        catch (Exception e)
                        {
                            Logging.Log(null, "SceneManager.LoadTexture(string, FileTypeCategoryType)", e);
                        }
                    }
                }
				
				return tex;
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Loads a texture from a stream.
		/// </summary>
		public static ITexture LoadTexture(Stream inStream, string ext)
		{
			try
			{
				ILoader loader = IOManager.IORegistry[CyFileType.Texture].FindLoaderByExtension("x" + ext);
				if (loader==null || !(loader is ITextureLoader))
				{
					return null;
				}
				
				ITexture tex = (loader as ITextureLoader).Load(inStream);
				// add it to the list if it wasn't already added during load time ...
				if (!ms_textures.ContainsKey(tex.GUID))
				{
					ms_textures.Add(tex.GUID, tex);
				}
				return tex;
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Writes a texture to a file.
		/// First the file extension is examined to find the correct writer, then the file is written.
		/// </summary>
		public static bool WriteTexture(ITexture tex, string fileName)
		{
			try
			{
				// get writer
				IWriter writer = IOManager.IORegistry[CyFileType.Texture].FindWriterByExtension(fileName);
				if (writer==null || !(writer is ITextureWriter))
				{
					return false;
				}
				
				return (writer as ITextureWriter).Write(tex, fileName);
			}
			catch
			{
				return false;
			}
		}
		
		/// <summary>
		/// Writes a texture to an outgoing stream.
		/// </summary>
		public static bool WriteTexture(ITexture tex, Stream inStream, string ext)
		{
			try
			{
				IWriter writer = IOManager.IORegistry[CyFileType.Texture].FindWriterByExtension("x" + ext);
				if (writer==null || !(writer is ITextureWriter))
				{
					return false;
				}
				
				return (writer as ITextureWriter).Write(tex, inStream, ext);
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Adds a texture to the internal storage manually.
		/// </summary>
		public static void AddTexture(ITexture theTex)
		{
			try
			{
				if (theTex==null)
				{
					throw new BaseArgumentNullException("theTex");
				}
				
				// check to see if we already have that object
				if (ms_textures.ContainsKey(theTex.GUID))
				{
					return;
				}
				
				// add it to the list
				ms_textures.Add(theTex.GUID, theTex);
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.AddTexture", e);
			}
		}

		/// <summary>
		/// Disposes a texture by decrementing its reference count value.
		/// </summary>
		/// <param name="theTexture">Texture to dispose.</param>
		public static void DisposeTexture(ITexture theTexture)
		{
			try
			{
				if (theTexture==null)
				{
					return;
				}
				theTexture.ReferenceCount--;
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.DisposeTexture", e);
			}
		}
		
		/// <summary>
		/// Removes a texture from texture storage manually.
		/// </summary>
		/// <param name="theTexture">Texture to remove.</param>
		public static void RemoveTexture(ITexture theTexture)
		{
			try
			{
				if (theTexture==null)
				{
					return;
				}
				// A texture that is still referenced is left in place. Otherwise renderers are
				// told first, so that they release cached copies before the entry is removed.
				if (theTexture.ReferenceCount>0)
				{
					return;
				}
				// check to see if we have that object
				if (!ms_textures.ContainsKey(theTexture.GUID))
				{
					return;
				}
				if (theTexture.LockDispose)
				{
					return;
				}
				
				// remove it from any renderer
				foreach (IRenderer rd in ms_renderers)
				{
					if (rd!=null)
					{
						rd.TextureDeleted(theTexture);
					}
				}
				
				// remove it from the list
				ms_textures.Remove(theTexture.GUID);
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.RemoveTexture", e);
			}
		}
		
		/// <summary>
		/// Disposes all textures that are unused.
		/// </summary>
		public static void DisposeAllTextures()
		{
			try
			{
				// create a list to hold the textures we want to remove
				TextureList toDispose = new TextureList();
				foreach (System.Collections.Generic.KeyValuePair<System.Guid, ITexture> pair in ms_textures)
				{
					if (pair.Value.ReferenceCount<=0 && pair.Value.LockDispose==false)
					{
						// add it to the list we want to remove
						toDispose.Add(pair.Value);
					}
				}
				
				// remove them from the dictionary
				foreach (ITexture tex in toDispose)
				{
					// remove it from any renderer
					foreach (IRenderer rd in ms_renderers)
					{
						// Unlike RemoveTexture, this loop does not skip null renderers; one null
						// entry ends the whole sweep, and the catch logs it.
						rd.TextureDeleted(tex);
					}
				
					// remove it from the list if it exist
					ms_textures.Remove(tex.GUID);
				}
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.DisposeAllTextures", e);
			}
		}
		
		/// <summary>
		/// Finds a texture with the given name and returns it.
		/// </summary>
		public static ITexture FindTexture(string textureName)
		{
			try
			{
				foreach (System.Collections.Generic.KeyValuePair<System.Guid, ITexture> pair in ms_textures)
				{
					// ignore case
					if (String.Compare(pair.Value.Name, textureName, true)==0)
					{
						return pair.Value;
					}
				}
				// found nothing
				return null;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Finds a texture with the given GUID and returns it.
		/// </summary>
		public static ITexture FindTexture(Guid textureGuid)
		{
			try
			{
				// get texture according to GUID
				ITexture retValue;
				if (ms_textures.TryGetValue(textureGuid, out retValue))
				{
					return retValue;
				}
				// found nothing
				return null;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Returns the textures in the texture storage.
		/// </summary>
		public static ITextureList GetTextures()
		{
			TextureList theList = new TextureList();

			foreach (System.Collections.Generic.KeyValuePair<System.Guid, ITexture> pair in ms_textures)
			{
				if (pair.Value.ReferenceCount>0)
				{
					theList.Add(pair.Value);
				}
			}

			return theList;
		}

		public static void OnTextureGuidChanged(ITexture tex, Guid oldGuid, Guid newGuid)
		{
			// Same re-keying rule as for materials: if the new GUID collides, the texture ends up
			// unregistered.
			ms_textures.Remove(oldGuid);

			// add new GUID
			if (ms_textures.ContainsKey(newGuid) == false)
			{
				ms_textures.Add(newGuid, tex);
			}
		}
		#endregion

		#region node handler
		/// <summary>
		/// Returns the node factory with the given name if it exists, otherwise null.
		/// </summary>
		public static ISceneNodeFactory FindSceneNodeFactory(string factoryName)
		{
			try
			{
				foreach (ISceneNodeFactory factory in ms_sceneNodeFactories)
				{
					if (factory!=null)
					{
						// ignore case
						if (String.Compare(factory.Name, factoryName, true)==0)
						{
							return factory;
						}
					}
				}
				return null;
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Registers a new scene node factory with the scene manager.
		/// The factory must have a unique name.
		/// </summary>
		public static void RegisterSceneNodeFactory(ISceneNodeFactory factory)
		{
			try
			{
				if (factory==null)
				{
					throw new BaseArgumentNullException("factory");
				}
				
				ISceneNodeFactory existing = FindSceneNodeFactory(factory.Name);
				if (existing!=null)
				{
					return;
				}
				
				// add it to the list
				ms_sceneNodeFactories.Add(factory);
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.RegisterSceneNodeFactory", e);
			}
		}
		
		/// <summary>
		/// Unregisters the factory with the given name.
		/// </summary>
		public static ISceneNodeFactory UnregisterSceneNodeFactory(string factoryName)
		{
			try
			{
				if (factoryName==null || factoryName.Equals(String.Empty))
				{
					throw new BaseArgumentNullException("factoryName");
				}
				
				ISceneNodeFactory existing = FindSceneNodeFactory(factoryName);
				if (existing==null)
				{
					return null;
				}
			
				// remove it from the list
				ms_sceneNodeFactories.Remove(existing);
				return existing;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates an object using the factory with the given name.
		/// </summary>
		public static ISceneNode CreateSceneNode(string factoryName)
		{
			try
			{
				ISceneNodeFactory factory = FindSceneNodeFactory(factoryName);
				if (factory==null)
				{
					return null;
				}
				
				ISceneNode obj = factory.CreateNode();
				if (obj==null)
				{
					return null;
				}
				
				// add it to the list
				ms_sceneNodes.Add(obj.GUID, obj);
				
				return obj;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates an object reference to another scene node.
		/// </summary>
		public static ISceneNodeReference CreateSceneNodeReference(ISceneNode source)
		{
			try
			{
				// If the factory returns another type, the cast throws and the result is null.
				ISceneNodeReference obj = (ISceneNodeReference)CreateSceneNode("SceneNodeReference");
				obj.ReferencedNode = source;
				return obj;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates a group node.
		/// </summary>
		public static IGroupNode CreateGroupNode()
		{
			try
			{
				return (IGroupNode)CreateSceneNode("GroupNode");
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates a drawable node.
		/// </summary>
		public static IGeometryNode CreateGeometryNode()
		{
			try
			{
				return (IGeometryNode)CreateSceneNode("GeometryNode");
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates a node that shows drag points of the given kind (as its snap points).
		/// </summary>
		public static IDragpointsNode CreateDragpointsNode(DragpointsType type, System.Collections.Generic.List<Vector3> points, bool closed)
		{
			try
			{
				IDragpointsNode node = new Torvolio.CyVisu.Geometry.DragpointsNode(FindSceneNodeFactory("SceneNode"), type, points, closed);
				ms_sceneNodes.Add(node.GUID, node);
				return node;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates an ambient light node.
		/// </summary>
		public static ILightNode CreateAmbientLight()
		{
			try
			{
				return (ILightNode)CreateSceneNode("AmbientLight");
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates a directional light node.
		/// </summary>
		public static ILightNode CreateDirectionalLight()
		{
			try
			{
				return (ILightNode)CreateSceneNode("DirectionalLight");
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates a spot light node.
		/// </summary>
		public static ILightNode CreateSpotLight()
		{
			try
			{
				return (ILightNode)CreateSceneNode("SpotLight");
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates a positional light node.
		/// </summary>
		public static ILightNode CreatePositionalLight()
		{
			try
			{
				return (ILightNode)CreateSceneNode("PositionalLight");
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates a camera node.
		/// </summary>
		public static ICameraNode CreateCameraNode()
		{
			try
			{
				return (ICameraNode)CreateSceneNode("BaseCamera");
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Loads a scene node from a file.
		/// First the file extension is examined to find the correct loader, then the file is loaded.
		/// </summary>
		public static ISceneNode LoadSceneNode(string fileName)
		{
			try
			{
				if (PathListItem.IsRelativePath(fileName))
				{
					fileName = IOManager.IORegistry[CyFileType.Mesh].DefaultPaths.GetAbsolutePath(fileName);
				}
				
				ILoader loader = IOManager.IORegistry[CyFileType.Mesh].FindLoaderByExtension(fileName);
				if (loader==null || !(loader is ISceneNodeLoader))
				{
					return null;
				}
				
				return (loader as ISceneNodeLoader).Load(fileName);
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Loads a scene node from a stream.
		/// </summary>
		public static ISceneNode LoadSceneNode(Stream inStream, string ext)
		{
			try
			{
				ILoader loader = IOManager.IORegistry[CyFileType.Mesh].FindLoaderByExtension("x" + ext);
				if (loader==null || !(loader is ISceneNodeLoader))
				{
					return null;
				}
				
				return (loader as ISceneNodeLoader).Load(inStream);
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Writes a scene node to a file.
		/// First the file extension is examined to find the correct writer, then the file is written.
		/// </summary>
		public static bool WriteSceneNode(ISceneNode node, string fileName)
		{
			try
			{
				IWriter writer = IOManager.IORegistry[CyFileType.Mesh].FindWriterByExtension(fileName);
				if (writer==null || !(writer is ISceneNodeWriter))
				{
					return false;
				}
				
				return (writer as ISceneNodeWriter).Write(node, fileName);
			}
			catch
			{
				return false;
			}
		}
		
		/// <summary>
		/// Writes a scene node to an outgoing stream.
		/// </summary>
		public static bool WriteSceneNode(ISceneNode node, Stream inStream, string ext)
		{
			try
			{
				IWriter writer = IOManager.IORegistry[CyFileType.Mesh].FindWriterByExtension("x" + ext);
				if (writer==null || !(writer is ISceneNodeWriter))
				{
					return false;
				}
				
				return (writer as ISceneNodeWriter).Write(node, inStream, ext);
			}
			catch
			{
				return false;
			}
		}
		
		/// <summary>
		/// Writes a list of scene nodes to a file.
		/// First the file extension is examined to find the correct writer, then the file is written.
		/// </summary>
		public static bool WriteSceneNode(ISceneNodeList nodes, string fileName)
		{
			try
			{
				IWriter writer = IOManager.IORegistry[CyFileType.Mesh].FindWriterByExtension(fileName);
				if (writer==null || !(writer is ISceneNodeWriter))
				{
					return false;
				}
				
				return (writer as ISceneNodeWriter).Write(nodes, fileName);
			}
			catch
			{
				return false;
			}
		}
		
		/// <summary>
		/// Writes a list of scene nodes to an outgoing stream.
		/// </summary>
		public static bool WriteSceneNode(ISceneNodeList nodes, Stream inStream, string ext)
		{
			try
			{
				IWriter writer = IOManager.IORegistry[CyFileType.Mesh].FindWriterByExtension("x" + ext);
				if (writer==null || !(writer is ISceneNodeWriter))
				{
					return false;
				}
				
				return (writer as ISceneNodeWriter).Write(nodes, inStream, ext);
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Disposes a scene node and removes it from the collection.
		/// </summary>
		/// <param name="node">Scene node to dispose.</param>
		public static void DisposeSceneNode(ISceneNode node)
		{
			try
			{
				if (node==null)
				{
					return;
				}
				// check to see if we have that object
				if (!ms_sceneNodes.ContainsKey(node.GUID))
				{
					return;
				}
				// check if we are allowed to remove this object
				if (node.IsInternal || node.LockDispose)
				{
					return;
				}
				// check to see if this node is part of any scene graph
				for (int i=0; i<ms_sceneGraphs.Count; i++)
				{
					if (ms_sceneGraphs[i]!=null)
					{
						if (ms_sceneGraphs[i].Objects.Contains(node))
						{
							return;
						}
					}
				}

				// so far so good ... remove the node from the collection
				ms_sceneNodes.Remove(node.GUID);
				// decrement material reference
				IDisplayList dl = node.DisplayList;
				// Clearing the material is what releases this node's material reference.
				if (dl!=null)
				{
					dl.Material = null;
				}
				// remove children too ... but in reverse order to fit collection manipulation ...
				for (int index=node.ChildCount-1; index>=0; index--)
				{
					DisposeSceneNode(node.GetChild(index));
				}
				// remove the node from its parent
				node.Parent = null;
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.DisposeSceneNode", e);
			}
		}
		
		/// <summary>
		/// Disposes all scene nodes that are unused.
		/// </summary>
		public static void DisposeAllSceneNodes()
		{
			try
			{
				// go through the list of nodes and remove them
				ISceneNodeList nodesToRemove = GetSceneNodes(true);
				foreach (ISceneNode node in nodesToRemove)
				{
					DisposeSceneNode(node);
				}
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.DisposeAllSceneNodes", e);
			}
		}
		
		/// <summary>
		/// Finds a scene node with the given name and returns it.
		/// </summary>
		public static ISceneNode FindSceneNode(string nodeName)
		{
			try
			{
				foreach (System.Collections.Generic.KeyValuePair<System.Guid, ISceneNode> pair in ms_sceneNodes)
				{
					if (String.Compare(pair.Value.Name, nodeName, true)==0)
					{
						return pair.Value;
					}
				}
				// found nothing
				return null;
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Finds a scene node with the given GUID and returns it.
		/// </summary>
		public static ISceneNode FindSceneNode(Guid nodeGuid)
		{
			try
			{
				// get node according to GUID
				ISceneNode retValue;
				if (ms_sceneNodes.TryGetValue(nodeGuid, out retValue))
				{
					return retValue;
				}
				// found nothing
				return null;
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Returns the scene nodes in the scene node storage.
		/// </summary>
		public static ISceneNodeList GetSceneNodes(bool skipInternal)
		{
			SceneNodeList theList = new SceneNodeList();

			foreach (System.Collections.Generic.KeyValuePair<System.Guid, ISceneNode> pair in ms_sceneNodes)
			{
				if (skipInternal && pair.Value.IsInternal)
				{
					continue;
				}
				theList.Add(pair.Value);
			}

			return theList;
		}

		public static void OnSceneNodeGuidChanged(ISceneNode node, Guid oldGuid, Guid newGuid)
		{
			// Same re-keying rule: if the new GUID collides, the node ends up unregistered.
			ms_sceneNodes.Remove(oldGuid);

			// add new GUID
			if (ms_sceneNodes.ContainsKey(newGuid) == false)
			{
				ms_sceneNodes.Add(newGuid, node);
			}
		}
		#endregion

		#region renderer handler
		/// <summary>
		/// Returns the renderer factory with the given name if it exists, otherwise null.
		/// </summary>
		public static IRendererFactory FindRendererFactory(string factoryName)
		{
			try
			{
				foreach (IRendererFactory factory in ms_rendererFactories)
				{
					if (factory!=null)
					{
						// ignore case
						if (String.Compare(factory.Name, factoryName, true)==0)
						{
							return factory;
						}
					}
				}
				return null;
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Registers a new renderer factory with the scene manager.
		/// The factory must have a unique name.
		/// </summary>
		public static void RegisterRendererFactory(IRendererFactory factory)
		{
			try
			{
				if (factory==null)
				{
					throw new BaseArgumentNullException("factory");
				}
				
				IRendererFactory existing = FindRendererFactory(factory.Name);
				if (existing!=null)
				{
					return;
				}
				
				// add it to the list
				ms_rendererFactories.Add(factory);
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.RegisterRendererFactory", e);
			}
		}
		
		/// <summary>
		/// Unregisters the renderer factory with the given name.
		/// </summary>
		public static IRendererFactory UnregisterRendererFactory(string factoryName)
		{
			try
			{
				if (factoryName==null || factoryName.Equals(String.Empty))
				{
					throw new BaseArgumentNullException("factoryName");
				}
				
				IRendererFactory existing = FindRendererFactory(factoryName);
				if (existing==null)
				{
					return null;
				}
				
				// remove it from the list
				ms_rendererFactories.Remove(existing);
				return existing;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates a renderer with the given renderer factory name..
		/// </summary>
		public static IRenderer CreateRenderer(string factoryName)
		{
			try
			{
				IRendererFactory factory = FindRendererFactory(factoryName);
				if (factory==null)
				{
					return null;
				}
				
				IRenderer rd = factory.CreateRenderer();
				if (rd==null)
				{
					return null;
				}
				
				// add it to the list
				ms_renderers.Add(rd);
				
				return rd;
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Disposes the renderer.
		/// </summary>
		/// <param name="rd"></param>
		public static void DisposeRenderer(IRenderer rd)
		{
			try
			{
				if (rd==null)
				{
					return;
				}
				int idx = ms_renderers.IndexOf(rd);
				if (idx<0)
				{
					return;
				}
				
				// remove renderer from list of available renderers
				ms_renderers.RemoveAt(idx);
				
				// deactivate background image
				rd.BackgroundImage = null;
				// invalidate the texture cache in all others
				foreach (IRenderer someRenderer in ms_renderers)
				{
					someRenderer.InvalidateTextureCache();
				}
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.DisposeRenderer", e);
			}
		}
		
		/// <summary>
		/// Disposes all renderers.
		/// </summary>
		public static void DisposeAllRenderers()
		{
			try
			{
				// remove all those renderers
				for (int index = ms_renderers.Count-1; index>=0; index--)
				{
					DisposeRenderer(ms_renderers[index]);
				}
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.DisposeAllRenderers", e);
			}
		}
		
		/// <summary>
		/// Finds a renderer with the given name and returns it.
		/// </summary>
		public static IRenderer FindRenderer(string rendererName)
		{
			try
			{
				foreach (IRenderer renderer in ms_renderers)
				{
					if (renderer!=null)
					{
						// ignore case
						if (String.Compare(renderer.Name, rendererName, true)==0)
						{
							return renderer;
						}
					}
				}
				return null;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Finds a renderer with the given GUID and returns it.
		/// </summary>
		public static IRenderer FindRenderer(Guid rendererGuid)
		{
			try
			{
				foreach (IRenderer renderer in ms_renderers)
				{
					if (renderer!=null && renderer.GUID==rendererGuid)
					{
						return renderer;
					}
				}
				return null;
			}
			catch
			{
				return null;
			}
		}
		#endregion

		#region scene graph handler
		/// <summary>
		/// Create a new scene graph.
		/// </summary>
		/// <returns></returns>
		public static ISceneGraph CreateSceneGraph()
		{
			try
			{
				ISceneGraph graph = new DefaultSceneGraph();
				if (graph == null)
				{
					return null;
				}

				ms_sceneGraphs.Add(graph);
				return graph;
			}
			catch
			{
				return null;
			}
		}
		
		/// <summary>
		/// Disposes the scene graph
		/// </summary>
		/// <param name="sg"></param>
		public static void DisposeSceneGraph(ISceneGraph sg)
		{
			try
			{
				if (sg==null)
				{
					return;
				}
				if (sg.LockDispose)
				{
					return;
				}

				int idx = ms_sceneGraphs.IndexOf(sg);
				if (idx<0)
				{
					return;
				}
				
				// remove scene graph from list of available scene graphs
				ms_sceneGraphs.RemoveAt(idx);
				
				foreach (ISceneNode node in sg.Objects)
				{
					DisposeSceneNode(node);
				}
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.DisposeSceneGraph", e);
			}
		}
		
		/// <summary>
		/// Disposes all scene graphs.
		/// </summary>
		public static void DisposeAllSceneGraphs()
		{
			try
			{
				// remove all those scene graphs
				for (int index = ms_sceneGraphs.Count-1; index>=0; index--)
				{
					DisposeSceneGraph(ms_sceneGraphs[index]);
				}
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.DisposeAllSceneGraphs", e);
			}
		}
		#endregion
		
		#region special routines
		/// <summary>
		/// Creates a preview picture for the given object.
		/// </summary>
		public static Bitmap CreatePreviewForObject(ISceneNode theNode, int width, int height)
		{
			try
			{
				// create a temporary node list
				SceneNodeList nodes = new SceneNodeList();
				nodes.Add(theNode);
				
				// and render it
				return CreatePreviewForObject(nodes, width, height);
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Creates a preview picture for the given list of objects.
		/// </summary>
		public static Bitmap CreatePreviewForObject(ISceneNodeList theNodes, int width, int height)
		{
			RayTracingRenderer rd = null;
			try
			{
				// create a scene graph
				ISceneGraph sg = new DefaultSceneGraph();
				
				// add the objects to it
				foreach (ISceneNode node in theNodes)
				{
					sg.AddObject(node);
				}

				// create some lights
				ILightNode ambient = CreateAmbientLight();
				sg.AddObject(ambient);
				ambient.Enabled = true;
				ambient.AmbientIntensity = 0.2;
				
				ILightNode dirlight1 = CreateDirectionalLight();
				sg.AddObject(dirlight1);
				dirlight1.Enabled = true;
				dirlight1.Direction = new Vector3(1, 1, -1);
				dirlight1.LightColor = new Color4(1, 1, 1, 1);
                dirlight1.CastsShadows = true;

                ILightNode dirlight2 = CreateDirectionalLight();
				sg.AddObject(dirlight2);
				dirlight2.Enabled = true;
				dirlight2.Direction = new Vector3(1, -1, -1);
                dirlight2.LightColor = new Color4(0.8, 0.8, 0.8, 1);
                dirlight2.CastsShadows = false;

                ILightNode dirlight3 = CreateDirectionalLight();
				sg.AddObject(dirlight3);
				dirlight3.Enabled = true;
				dirlight3.Direction = new Vector3(-1, 1, -1);
                dirlight3.LightColor = new Color4(0.6, 0.6, 0.6, 1);
                dirlight3.CastsShadows = false;

                ILightNode dirlight4 = CreateDirectionalLight();
				sg.AddObject(dirlight4);
				dirlight4.Enabled = true;
				dirlight4.Direction = new Vector3(-1, -1, -1);
                dirlight4.LightColor = new Color4(0.6, 0.6, 0.6, 1);
                dirlight4.CastsShadows = false;

                // create an image renderer
				rd = (RayTracingRenderer)CreateRenderer("RendererImage");
				// The image renderer is run without a window handle, so all output goes to its
				// Target bitmap.
				rd.GotWindow(IntPtr.Zero);
				rd.Resize(width, height);
				rd.BackgroundColor = new Color4(0.5, .5, .5, 0.0);
                rd.AAMode = AntialiasMode.Middle;
                
				// create a camera ...
				ICameraNode cam = CreateCameraNode();
				// mark so it won't be returned on scene node query
				cam.IsInternal = true;
				
				// adjust camera
				double r = sg.WorldBounds.SphereRadius;
				Vector3 c = sg.WorldBounds.SphereCenter;

				// A scene with no extent, or one smaller than 1e-08, keeps the camera's default
				// target and position, because a radius near zero would put the camera onto the
				// centre.
				if ( r > 1e-08 )
				{
					cam.Target = c;
				
					// take the correct width/height ratio into account
					double wh = ((double)width) / height;
					if (wh>1)
					{
						// Folds the ratio into (0,1], so 400x800 and 800x400 both give 0.5 and the
						// camera distance depends only on the smaller screen dimension.
						wh = 1/wh;	// make sure width is the smaller value
					}
				
					// compute the camera position using the bounding sphere of the
					// object to be rendered to warrant a sufficient back clip distance;
					// since it takes the smaller screen dimension it should be
					// always valid for the larger one as well
					double projsz = Math.Sqrt(r*r*5.5d)/wh;	// 5.5 = 2^2 + 1^2 + 1/2^2 + (1/3)^2 with w/h = 1/2	
					// The camera is placed along +Y from the sphere centre, and SetPhiPsi then
					// turns it to the fixed preview viewing angles.
					cam.Position = new Vector3( c.x, c.y+projsz, c.z);
					cam.SetPhiPsi( 310, -30);
				}

				// and render
				rd.Render(sg, cam);
				
				// now get the image
				Bitmap retImage = rd.Target;
				
				// bye bye
				rd.LostWindow();
				// Once removed from the list, the renderer makes every remaining renderer drop its
				// texture cache.
				DisposeRenderer(rd);
				
				// remove nodes from sg, so they won't be disposed ...
				foreach (ISceneNode node in theNodes)
				{
					sg.RemoveObject(node);
				}
				// the lights and the camera were only needed for this preview
				ms_sceneNodes.Remove(ambient.GUID);
				ms_sceneNodes.Remove(dirlight1.GUID);
				ms_sceneNodes.Remove(dirlight2.GUID);
				ms_sceneNodes.Remove(dirlight3.GUID);
				ms_sceneNodes.Remove(dirlight4.GUID);
				ms_sceneNodes.Remove(cam.GUID);
				
				return retImage;
			}
			catch
			{
				DisposeRenderer(rd);
				return null;
			}
		}
		
		/// <summary>
		/// Creates a preview picture for a material.
		/// </summary>
		public static Bitmap CreatePreviewForMaterial(IMaterial theMaterial, int width, int height)
		{
			return CreatePreviewForMaterial(theMaterial, width, height, AntialiasMode.Middle);
		}

		/// <summary>
		/// Creates a preview picture for a material.
		/// </summary>
		public static Bitmap CreatePreviewForMaterial(IMaterial theMaterial, int width, int height, AntialiasMode aaMode)
		{
			RayTracingRenderer rd = null;
			try
			{
				// create a scene graph
				ISceneGraph sg = new DefaultSceneGraph();
				
				// add the objects to it
				ISceneNode node = CreateSceneNode("MaterialPreviewNode");
				node.Material = theMaterial;
				sg.AddObject(node);

				// create an image renderer
				rd = (RayTracingRenderer)CreateRenderer("RendererImage");
				rd.GotWindow(IntPtr.Zero);
				rd.Resize(width, height);
				rd.BackgroundColor = new Color4(.5, .5, .5, 0.0);
                rd.BackgroundMode = BackgroundMode.GradientColors;
                rd.AAMode = aaMode;
                
				// create a camera ...
				ICameraNode cam = CreateCameraNode();
				// mark so it won't be returned on scene node query
				cam.IsInternal = true;
				cam.Position = new Vector3(1.2, -1.0, 0.9);
				
				// and render
				rd.Render(sg, cam);
				
				// now get the image
				Bitmap retImage = rd.Target;
				
				// bye bye
				rd.LostWindow();
				DisposeRenderer(rd);
				
				// the preview node, its children and the camera were only needed for this preview
				sg.RemoveObject(node);
				DisposeSceneNode(node);
				ms_sceneNodes.Remove(cam.GUID);
                
				return retImage;
			}
			catch
			{
				DisposeRenderer(rd);
				return null;
			}
		}

		/// <summary>
		/// Creates preview pictures for a list of materials.
		/// </summary>
		public static System.Collections.Generic.List<Bitmap> CreatePreviewForMaterials(IMaterialList materials, int width, int height, AntialiasMode aaMode)
		{
			// These checks run outside the try, so a null list throws to the caller, unlike the
			// other methods here, which return null.
			if ( materials == null )
			{
				throw new BaseArgumentNullException("materials");
			}

			// An empty list returns an empty result and never creates a renderer.
			if ( materials.Count == 0 )
			{
				return new System.Collections.Generic.List<Bitmap>();
			}

			RayTracingRenderer rd = null;
			try
			{
                // create a scene graph
                ISceneGraph sg = new DefaultSceneGraph();

                // add the objects to it
                ISceneNode node = CreateSceneNode("MaterialPreviewNode");
                System.Collections.Generic.List<Bitmap> resultImages = new System.Collections.Generic.List<Bitmap>( materials.Count );
                sg.AddObject(node);

                // create an image renderer
                rd = (RayTracingRenderer)CreateRenderer("RendererImage");
                rd.GotWindow(IntPtr.Zero);
                rd.Resize(width, height);
                rd.BackgroundColor = new Color4(.5, .5, .5, 0.0);
                rd.BackgroundMode = BackgroundMode.GradientColors;
                rd.AAMode = aaMode;

                // create a camera ...
                ICameraNode cam = CreateCameraNode();
                // mark so it won't be returned on scene node query
                cam.IsInternal = true;
                cam.Position = new Vector3( 1.2, -1.0, 0.9 );

                foreach ( IMaterial mat in materials )
                {
                    // Only the material changes between passes, so the scene, renderer and camera
                    // are built once for the whole list.
                    node.Material = mat;
				
                    // and render
                    rd.Render(sg, cam);
				
                    // now get the image
                    resultImages.Add( rd.Target );
                }

                // bye bye
                rd.LostWindow();
                DisposeRenderer(rd);

                // the preview node, its children and the camera were only needed for this preview
                sg.RemoveObject(node);
                DisposeSceneNode(node);
                ms_sceneNodes.Remove(cam.GUID);
                
				return resultImages;
			}
			catch
			{
				// Any failure, including one part-way through the list, gives null rather than the
				// images rendered so far.
				DisposeRenderer(rd);
				return null;
			}
		}
		#endregion

		#region startup and cleanup routines
		/// <summary>
		/// Get the global render lock, so it is impossible to
		/// get even a second OpenGL context running.
		/// </summary>
		public static void GetRenderLock()
		{
			try
			{
				// The critical section is created lazily on the first lock request;
				// ReleaseRenderLock does nothing until this has happened.
				lock (ms_lockInitSync)
				{
					if (ms_lockNotInitialized)
					{
						Kernel32Api.InitializeCriticalSection(ref ms_renderLock);
						ms_lockNotInitialized = false;
					}
				}
				// Every GetRenderLock must be matched by a ReleaseRenderLock on the same thread,
				// or other threads block for ever.
				Kernel32Api.EnterCriticalSection(ref ms_renderLock);
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.GetRenderLock", e);
			}
		}
		
		public static void ReleaseRenderLock()
		{
			try
			{
				// A release before any acquire is ignored, because the critical section does not
				// exist yet.
				if (!ms_lockNotInitialized)
				{
					Kernel32Api.LeaveCriticalSection(ref ms_renderLock);
				}
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.ReleaseRenderLock", e);
			}
		}

		/// <summary>
		/// Performs the startup initialization of the engine.
		/// 
		/// There must always be a default material because each loader which doesn't have a way
		/// to load/identify materials will create a default material instead.
		/// And since users of the engine might not be able to create a material on their own
		/// there must always be a default material available
		/// </summary>
		public static void StartupInitialize()
		{
			try
			{
				// Repeat calls do nothing; if startup throws part-way, the flag stays false and a
				// later call adds the same factories and materials again.
				if (ms_initDone==false)
				{
					// CreateMaterialFactories
                    ms_materialFactories.Add(new BaseMaterialFactory());
					// CreateBaseMaterial1
					ms_defaultMaterial = ms_materialFactories[0].CreateMaterial();
					// These five materials are kept in storage and are never removed by
					// RemoveMaterial or DisposeAllMaterials.
					ms_defaultMaterial.Name = ResourceHelper.GetString("strDefMaterialName");
					ms_materials.Add(ms_defaultMaterial.GUID, ms_defaultMaterial);
					
					// CreateSelectionMaterial
					ms_selectionMaterial = ms_materialFactories[0].CreateMaterial();
					ms_selectionMaterial.BaseColor = new Color4(1, 0, 0);
					ms_selectionMaterial.Name = ResourceHelper.GetString("strSelectionMaterialName");
					ms_materials.Add(ms_selectionMaterial.GUID, ms_selectionMaterial);
					
					// CreateTransparentMaterial
					ms_transparentMaterial = ms_materialFactories[0].CreateMaterial();
					ms_transparentMaterial.Transparency = 0.5;
					ms_transparentMaterial.Name = ResourceHelper.GetString("strTransparentMaterialName");
					ms_materials.Add(ms_transparentMaterial.GUID, ms_transparentMaterial);
					
					// CreateHighlightMaterial
					ms_highlightMaterial = ms_materialFactories[0].CreateMaterial();
					ms_highlightMaterial.BaseColor = new Color4(0, 1, 0);
					ms_highlightMaterial.Name = ResourceHelper.GetString("strHighlightMaterialName");
					ms_materials.Add(ms_highlightMaterial.GUID, ms_highlightMaterial);

					// CreateMaterialCustomMaterial
					ms_customMaterial = ms_materialFactories[0].CreateMaterial();
					ms_customMaterial.BaseColor = new Color4(0, 0, 1);
					ms_customMaterial.Name = ResourceHelper.GetString("strCustomMaterialName");
					ms_customMaterial.Transparency = 0.4;
					ms_materials.Add(ms_customMaterial.GUID, ms_customMaterial);
					
					// Registering loaders/writers for material files
					IOManager.IORegistry[CyFileType.Material].Loaders.Add(new BaseMaterialLoader());
					IOManager.IORegistry[CyFileType.Material].Writers.Add(new BaseMaterialWriter());
					// the catalog lists its materials by the loaders of cyMaterial (its textures by those of cyTexture, Texture's other name)
					IOManager.IORegistry[CyFileType.cyMaterial].Loaders.Add(new BaseMaterialLoader());
					
					// Registering factories to create texture implementations
					ms_textureFactories.Add(new TextureFactory());
					
					// Registering loaders/writers for texture files
					IOManager.IORegistry[CyFileType.Texture].Loaders.Add(new GdiTextureLoader());
					IOManager.IORegistry[CyFileType.Texture].Writers.Add(new GdiTextureWriter());
				
					// Register factories to create scene node implementations
					ms_sceneNodeFactories.Add(new LightNodeFactory());
					ms_sceneNodeFactories.Add(new AmbientLightNodeFactory());
					ms_sceneNodeFactories.Add(new DirectionalLightFactory());
					ms_sceneNodeFactories.Add(new PositionalLightFactory());
					ms_sceneNodeFactories.Add(new SpotLightFactory());         
					ms_sceneNodeFactories.Add(new CameraNodeFactory());
					ms_sceneNodeFactories.Add(new SceneNodeFactory());
					ms_sceneNodeFactories.Add(new GroupNodeFactory());
					ms_sceneNodeFactories.Add(new GeometryNodeFactory());
					ms_sceneNodeFactories.Add(new BoxNodeFactory());
					ms_sceneNodeFactories.Add(new SphereNodeFactory());
					ms_sceneNodeFactories.Add(new TorusNodeFactory());
					ms_sceneNodeFactories.Add(new CylinderNodeFactory());
					ms_sceneNodeFactories.Add(new SceneNodeReferenceFactory());
					ms_sceneNodeFactories.Add(new MaterialPreviewNodeFactory());
					
					// Registering loaders/writers for scene nodes
					IOManager.IORegistry[CyFileType.Mesh].Loaders.Add(new CygSceneNodeLoader());
					IOManager.IORegistry[CyFileType.Mesh].Writers.Add(new CYGObjectWriter());
					// the views tell dropped scene node files by their own register (ViewMapGeo.IsDropableFile)
					IOManager.IORegistry[CyFileType.SceneNode].Loaders.Add(new CygSceneNodeLoader());
					// railings, fences, the converter and the catalog read their .cyg files through these types' registers
					foreach (CyFileType meshFileType in new[] { CyFileType.TriangularGrid, CyFileType.Geometry, CyFileType.Sweep, CyFileType.DirectX, CyFileType.CyFile, CyFileType.cyObject })
						IOManager.IORegistry[meshFileType].Loaders.Add(new CygSceneNodeLoader());
					// the object converter's browser loads its objects through the scene register
					IOManager.IORegistry[CyFileType.Scene].Loaders.Add(new CygSceneNodeLoader());

					// Registering factories to create renderer implementations
					ms_rendererFactories.Add(new BaseRendererFactory());
					ms_rendererFactories.Add(new GLRendererFactory());
					ms_rendererFactories.Add(new RendererImageFactory());
					
					// preload OpenGL
					SceneGraphRenderer.PreloadOpenGL();
					// init done
					ms_initDone = true;
				}
			}
			catch(Exception e)
			{
				Logging.Log(null, "SceneManager.StartupInitialize", e);
			}
		}
		#endregion

		#region shared data storage variables
		private static bool ms_initDone = false;
		
		// the global list of materials
		private static readonly MaterialDictionary ms_materials = new MaterialDictionary();
		private static readonly MaterialFactoryList ms_materialFactories = new MaterialFactoryList();
		// these are special materials needed by the engine itself
		private static IMaterial ms_defaultMaterial = null;
		private static IMaterial ms_selectionMaterial = null;
		private static IMaterial ms_transparentMaterial = null;
		private static IMaterial ms_highlightMaterial = null;
		private static IMaterial ms_customMaterial = null;

		// the global list of textures
		private static readonly TextureDictionary ms_textures = new TextureDictionary();
		private static readonly TextureFactoryList ms_textureFactories = new TextureFactoryList();

		// the global list of nodes
		private static readonly SceneNodeDictionary ms_sceneNodes = new SceneNodeDictionary();
		private static readonly SceneNodeFactoryList ms_sceneNodeFactories = new SceneNodeFactoryList();

		// the global list of renderers
		private static readonly RendererList ms_renderers = new RendererList();
		private static readonly RendererFactoryList ms_rendererFactories = new RendererFactoryList();
		
		// the global list of scene graphs
		private static readonly SceneGraphList ms_sceneGraphs = new SceneGraphList();

		// global render lock
		private static Kernel32Api.CRITICAL_SECTION ms_renderLock;
		/// <summary>
		/// Guards the lazy set-up of ms_renderLock; the set-up is synchronised on ms_lockInitSync.
		/// </summary>
		private static bool ms_lockNotInitialized = true;
		private static readonly object ms_lockInitSync = new object();
		#endregion
	}
}
