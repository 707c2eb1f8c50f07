#region Using directives.
using System;
using System.IO;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Serialization.Binary;
using Brivelin.PrilaZo.Serialization;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyCore;
using Brivelin.PrilaZo.IO;
using Brivelin.CyGUI.Resources;
#endregion


namespace Brivelin.CyAEC.Elements.Profile
{
  /// <summary>
  /// The profile loader class.
  /// </summary>
  public class ProfileLoader : IBrivelinLoader, ILoader, ILoaderPreviewProvider, IObjectLoader
  {
    #region Constructor methods.
    /// <summary>
    /// Constructs a new <see cref="ProfileLoader"/> object.
    /// </summary>
    public ProfileLoader()
    {
      supportedFileTypes = new FileTypeDescriptionList(1);
      supportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strProfileFileDescription"),
        ".profile"));
    }
    #endregion.


    #region ILoader interface members.
    /// <summary>
    /// A useful name for this loader. It is a project ID at start-up, but
    /// this is up to the component programmer. This name is only used for
    /// information purposes.
    /// </summary>
    public virtual string Name
    {
      get
      {
        return "BriveLin Profile Loader";
      }
    }

    /// <summary>
    /// Gets a list of supported file type descriptions which this
    /// loader provides.
    /// </summary>
    public virtual FileTypeDescriptionList SupportedFileTypes
    {
      get
      {
        return supportedFileTypes;
      }
    }
    #endregion.


    #region IBrivelinLoader interface members.
    /// <summary>
    /// Gets a <see cref="FourCC"/> which identifies files supported by this loader.
    /// </summary>
    public FourCC Signature
    {
      get { return ProfileWriter.CYG_CHUNK_ID_PROFILE_FILEHEAD; }
    }

    /// <summary>
    /// Gets the higher writer version.
    /// </summary>
    public int VersionHigh
    {
      // Together with VersionLow this gives version 0.1, the same version that ProfileWriter puts
      // in the header.
      get { return 0; }
    }

    /// <summary>
    /// Gets the lower writer version.
    /// </summary>
    public int VersionLow
    {
      get { return 1; }
    }
    #endregion


    #region Interface ILoaderPreviewProvider members.
    /// <summary>
    /// Creates a preview image from the chunked file and return relevant preview informations.
    /// </summary>
    public PreviewInfo CreatePreviewInfo(string file)
    {
      return BrivelinFile.CreatePreviewInfo(file, IOManager.IORegistry[AECManager.CustomProfileFileTypeID]);
    }
    #endregion


    #region IObjectLoader interface members.
    /// <summary>
    /// Decodes and returns an object from the given file. If no loading
    /// was possible, 'null' is returned.
    /// </summary>
    /// <param name="fileName">The file to get the object from.</param>
    public virtual object Load(string fileName)
    {
      Profile2 profile = null;
      Stream stream = null;
      // The serialization context is backed up and then restored in finally, because the lines
      // below change the shared formatter context.
      SerializationContextBackup contextBackup = SerializationContext.BackupContext();

      try {
        // A missing file returns null without an exception and without logging.
        if (File.Exists(fileName) == false)
          return null;

        stream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);

        using (BrivelinFile file = new BrivelinFile()) {
          if (file.Read(stream) == false)
            throw new BaseException("Reading the profile file stream failed.");

          // Set security information.
          SerializationContext bsc = Util.DefaultFormatter.Context.Context as SerializationContext;
          // The file version is passed on so objects being decoded can adjust to the format they
          // were written with.
          if (bsc != null) {
            bsc.CurrentLoader = this;
            bsc.CurrentWriter = null;
            bsc.FileVersionHigh = file.Header.VersionHigh;
            bsc.FileVersionLow = file.Header.VersionLow;
          }

          // Every system-object chunk is decoded, and the last one wins. A chunk that is not a
          // Profile2 makes the whole load fail with null.
          foreach (FileChunk fc in file.Chunks) {
            if (fc.ChunkID == BrivelinChunkIDs.CYG_CHUNK_ID_SYSTEM_OBJECT) {
              profile = BrivelinFile.DecodeSystemObjectChunk(fc) as Profile2;
              if (profile == null)
                throw new BaseNullReferenceException("Reading profile failed.");

              Poly2 poly = profile.profile as Poly2;
              // Only polygon outlines are tidied after loading; other outline types are returned
              // unchanged.
              if (poly != null)
                poly.RemoveUnnecessaryPoints();
            }
          }
        }

        stream.Close();

        return profile;
      }
      catch (Exception e) {
        Logging.Log(this, e);

        if (stream != null)
          stream.Close();

        return null;
      }
      finally {
        // The context is restored on every path, including the early return for a missing file.
        if (contextBackup != null)
          contextBackup.Restore();
      }
    }
    #endregion


    #region Methods to switch from relative to absolute file path and vice versa.
    /// <summary>
    /// Gets the absolute path to the given relative path.
    /// </summary>
    /// <param name="relativePath">The relative file path for a profile file.</param>
    /// <returns>The absolute path.</returns>
    public static string GetAbsoluteProfilePath(string relativePath)
    {
      IFileTypeCategory tileTypeCategory = IOManager.IOCategories[AECCategoryType.Profiles];

      if (tileTypeCategory != null)
        return tileTypeCategory.DefaultPaths.GetAbsolutePath(relativePath);

      return relativePath;
    }

    /// <summary>
    /// Gets the relative path to the given absolute path.
    /// </summary>
    /// <param name="absolutePath">The absolute path.</param>
    /// <returns>The relative profile file path.</returns>
    public static string GetRelativeProfilePath(string absolutePath)
    {
      if (string.IsNullOrEmpty(absolutePath))
        return null;

      string relativePath = null;
      // A path that is already relative is returned as it is, even if the file does not exist.
      if (PathListItem.IsRelativePath(absolutePath))
        return absolutePath;

      // A path to a file that does not exist returns null.
      if (File.Exists(absolutePath)) {
        IFileTypeCategory tileTypeCategory = IOManager.IOCategories[AECCategoryType.Profiles];
        if (tileTypeCategory != null) {
          relativePath = tileTypeCategory.DefaultPaths.GetRelativePath(absolutePath);
          // If the path lies outside the default profile folders, the absolute path is kept.
          if (relativePath == null)
            relativePath = absolutePath;
        }
        else
          relativePath = absolutePath;
      }

      return relativePath;
    }
    #endregion


    #region Private members.
    /// <summary>
    /// The list of supported file types.
    /// </summary>
    private readonly FileTypeDescriptionList supportedFileTypes;
    #endregion
  } // Brivelin.CyAEC.Elements.Profile.ProfileLoader
} // Brivelin.CyAEC.Elements.Profile
