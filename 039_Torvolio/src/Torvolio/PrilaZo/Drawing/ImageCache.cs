/*
 * Shares loaded images by the name they were requested with and counts how many holders each has,
 * all under a lock on the one dictionary. GetImageRef resolves relative names against the image
 * default paths, loads the file and starts the count at one, or raises the count of an existing
 * entry; CopyImageRef raises it and ReleaseImageRef lowers it, removing and disposing the image
 * once it reaches zero. The chunk methods write and read a list of named, encoded images so a
 * cache can be saved and refilled.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Torvolio.PrilaZo.Drawing;
using Torvolio.PrilaZo.IO;

namespace Torvolio.PrilaZo.Drawing
{
    public class ImageCache : Singleton<ImageCache>
	{
	    readonly Dictionary<string, ICachedImage> images = new Dictionary<string, ICachedImage>();

	    protected ImageCache()
        {
        }
        
        public ICachedImage GetImageRef(string fileName)
		{
	        lock (images)
	        {
	            ICachedImage locationImage;
                if (images.TryGetValue(fileName, out locationImage))
                {
                    // Only entries of this type carry a count; other ICachedImage objects are
                    // returned unchanged.
                    if (locationImage is cyIcadInternalCachedImage internalImage)
                    {
                        internalImage.ReferenceCount++;
                    }

                    return locationImage;
                }

	            string resolvedPath;
	            if (PathListItem.IsRelativePath(fileName))
	            {
	                resolvedPath = IOManager.IORegistry[CyFileType.Image].DefaultPaths.GetAbsolutePath(fileName);
	            }
	            else
	            {
	                resolvedPath = fileName;
	            }

	            // A name that cannot be resolved to an existing file returns null and caches
	            // nothing.
	            if (string.IsNullOrEmpty(resolvedPath) || !File.Exists(resolvedPath))
	            {
	                return null;
	            }

	            // Keyed by the name as passed, so a relative and an absolute name for one file
	            // make two entries.
	            cyIcadInternalCachedImage cachedImage = new cyIcadInternalCachedImage(fileName, resolvedPath);

	            // Verify that loading the image was successful
	            if (cachedImage.Image == null)
	            {
	                return null;
	            }

	            cachedImage.ReferenceCount++;
	            images.Add(fileName, cachedImage);
	            return cachedImage;
	        }
        } //end of the function

        public ICachedImage CopyImageRef(ICachedImage cachedImage)
		{
            if (cachedImage is cyIcadInternalCachedImage internalImage)
            {
                // Locked like GetImageRef so concurrent changes to the count stay consistent.
                lock (images)
                {
                    internalImage.ReferenceCount++;
                }
            }
            return cachedImage;
		} //end of the function

        public void ReleaseImageRef(ICachedImage cachedImage)
        {
            if (cachedImage is cyIcadInternalCachedImage internalImage)
            {
                lock (images)
                {
                    internalImage.ReferenceCount--;
                    // Decoded entries start at zero, so releasing one that was never requested
                    // also removes it.
                    if (internalImage.ReferenceCount <= 0)
                    {
                        images.Remove(cachedImage.FileName);
                        cachedImage.Image.Dispose();
                    }
                }
            }
        } //end of the function

        public void DecodeImageCacheChunk(FileChunk theChunk)
		{
			BinaryReader	reader = theChunk.OpenRead();
			try
			{
				// Layout, matching CreateImageCacheChunk: a UInt32 count, then per entry a
				// length-prefixed name, an Int32 byte length and that many encoded bytes.
				int entryCount = (int)reader.ReadUInt32();
				lock (images)
				{
				for (int i=0; i<entryCount; i++)
				{
					string fileName = reader.ReadString();

					bool skipEntry;
					if (string.IsNullOrEmpty(fileName))
					{
						skipEntry = true;
					}
					else
					{
						skipEntry = images.ContainsKey(fileName);
					}
					// The length is read even for skipped entries so the reader stays on the next
					// entry; names that are empty or already cached are skipped by seeking past
					// their bytes.
					int	encBytes = reader.ReadInt32();
                    if (skipEntry)
                    {
                        reader.BaseStream.Position += encBytes;
                    }
                    else
                    {
                        // The MemoryStream stays open because GDI+ needs the source stream for the
                        // life of an image made by FromStream.
                        System.Drawing.Image imageLocal = System.Drawing.Image.FromStream(
                            new MemoryStream(reader.ReadBytes(encBytes)));
                        if (!string.IsNullOrEmpty(fileName))
                        {
                            images.Add(fileName, new cyIcadInternalCachedImage(fileName, imageLocal));
                        }
                    }
				}

				}

				// Nothing thrown, close chunk
				theChunk.Close();
			}
            catch (Exception ex)
			{
				// Something failed. Log it and close chunk
				Logging.Log(null, ex);
				// Entries decoded before the failure stay in the cache.
				theChunk.Close();
			}
        } //end of the function
        
        public static FileChunk CreateImageCacheChunk(List<ICachedImage> cachedImages)
		{
			FileChunk	chunk = null;
			try
			{
				chunk = new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_IMAGECACHE);
				BinaryWriter	writer = chunk.OpenWrite();
				writer.Write((UInt32)cachedImages.Count);
				foreach (ICachedImage cachedImage in cachedImages )
				{
					writer.Write(cachedImage.FileName);
					MemoryStream	memStream = new MemoryStream();
					cachedImage.Image.Save(memStream, cachedImage.Image.RawFormat);
					writer.Write((Int32)memStream.Length);
					// GetBuffer can be larger than the data, so only Length bytes are written; a
					// 1000-byte encoding writes 1000 and then exactly those 1000 bytes.
					writer.Write( memStream.GetBuffer(), 0, (int)memStream.Length);
                    memStream.Close();
				}
				chunk.Close();
				return (chunk);
			}
            catch (Exception ex)
			{
				Logging.Log(null, ex);
				if (chunk != null)
				{
					chunk.Close();
					chunk.Dispose();
				}
				return (null);
			}
		}
	} //end of the class
	
}
