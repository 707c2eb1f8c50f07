#region Using directives.
using System.IO;
using System.Drawing;
using System;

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
  /// The profile writer class.
  /// </summary>
  public class ProfileWriter : Writer, IBrivelinWriter, IWriter, IObjectWriter
  {
    #region Constructor methods.
    /// <summary>
    /// Constructs a new <see cref="ProfileWriter"/> object.
    /// </summary>
    public ProfileWriter()
      : base(1)
    {
      this.SupportedFileTypes.Add(
        new FileTypeDescription(ResourceHelper.GetString("strProfileFileDescription"), ".profile"));
      // Previews are on by default and are 64 by 64 pixels.
      WriterOptions.AddDefaultPreviewProperties(true, PreviewWidth, PreviewHeight);
      WriterOptions.AddPreviewNameProperty("");
    }
    #endregion


    #region Writer members.
    /// <summary>
    /// A useful name for this writer. It is a project ID at start-up, but
    /// this is up to the component programmer. This name is only used for
    /// information purposes.
    /// </summary>
    public override string Name
    {
      get { return "BriveLin Profile Writer"; }
    }
    #endregion.


    #region IBrivelinWriter interface members.
    /// <summary>
    /// Gets a <see cref="FourCC"/> which identifies this file type.
    /// </summary>
    public FourCC Signature => CYG_CHUNK_ID_PROFILE_FILEHEAD;

    /// <summary>
    /// Gets the higher writer version.
    /// </summary>
    public int VersionHigh
    {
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


    #region IObjectWriter interface members.
    /// <summary>
    /// Encodes a given object and stores it into the given file. This
    /// is the standard file interface which must be implement by a
    /// specific IObjectWriter.
    /// </summary>
    /// <param name="obj">The object to write.</param>
    /// <param name="fileName">The file to write to.</param>
    public virtual bool Write(object obj, string fileName)
    {
      return Write(obj, fileName, null);
    }

    /// <summary>
    /// Encodes a given object and stores it into the given file. This
    /// is the standard file interface which must be implement by a
    /// specific IObjectWriter.
    /// </summary>
    /// <param name="obj">The object to write.</param>
    /// <param name="fileName">The file to write to.</param>
    /// <param name="previewImage">An image used for the file preview, should be set to null
    /// if no image preview is needed.</param>
    public virtual bool Write(object obj, string fileName, Image previewImage)
    {
      Profile2 profile = obj as Profile2;
      if (profile == null)
        throw new BaseArgumentException("obj", "Given object has not the type 'Profile2'.");

      if (string.IsNullOrEmpty(fileName))
        return false;

      string validatedFileName = ValidateFileExtension(fileName);

      FileChunk previewChunk = null;
      // WithPreview and Name are the options registered in the constructor; the casts rely on the
      // types registered there.
      if ((bool) WriterOptions["WithPreview"]) {
        // If there is a preview image available, use it!
        try {
          Bitmap image = previewImage as Bitmap;
          if (image != null) {
            previewChunk = BrivelinFile.CreatePreviewChunk(image, (string) WriterOptions["Name"], validatedFileName);
            // The caller's image is disposed here once the preview chunk exists, so the caller
            // must not use it afterwards.
            image.Dispose();
          }
        } catch (Exception e) {
          Logging.Log(this, e);
        }
      }

      SerializationContextBackup contextBackup = SerializationContext.BackupContext();
      Stream stream = null;

      try {
        // FileMode.Create overwrites any existing file. If encoding fails partway, the file may be
        // left incomplete.
        stream = new FileStream(validatedFileName, FileMode.Create);
        using (BrivelinFile file = new BrivelinFile()) {
          // Set the header information.
          file.Header.Signature = CYG_CHUNK_ID_PROFILE_FILEHEAD;
          // The header version must match VersionHigh and VersionLow, which the loader also
          // reports.
          file.Header.VersionHigh = 0;
          file.Header.VersionLow = 1;

          // Set security information.
          SerializationContext bsc = Util.DefaultFormatter.Context.Context as SerializationContext;
          if (bsc != null) {
            bsc.CurrentLoader = null;
            bsc.CurrentWriter = this;
            bsc.FileVersionHigh = file.Header.VersionHigh;
            bsc.FileVersionLow = file.Header.VersionLow;
          }

          // Store the contained objects - fileHead is not stored.
          FileChunk systemObject = BrivelinFile.EncodeSystemObjectChunk(profile);
          if (systemObject != null)
            file.Chunks.Add(systemObject);

          // Only write a preview chunk if its valid!
          if (previewChunk != null)
            file.Chunks.Add(previewChunk);

          // Write the file to the harddisc!
          file.Write(stream);
        }

        stream.Close();

        return true;
      }
      catch (Exception e) {
        Logging.Log(this, e);

        if (stream != null)
          stream.Close();

        return false;
      }
      finally {
        if (contextBackup != null)
          contextBackup.Restore();
      }
    }
    #endregion

    #region AECFile header information.
    /// <summary>
    /// A unique System Chunk Identifier (FourCC).
    /// </summary>
    public static FourCC CYG_CHUNK_ID_PROFILE_FILEHEAD = new FourCC("PRFL");
    /// <summary>
    /// The file archive preview image width in pixels.
    /// </summary>
    private const int PreviewWidth = 64;
    /// <summary>
    /// The file archive preview image height in pixels.
    /// </summary>
    private const int PreviewHeight = 64;
    #endregion
  } // Brivelin.CyAEC.Elements.Profile.ProfileWriter
} // Brivelin.CyAEC.Elements.Profile
