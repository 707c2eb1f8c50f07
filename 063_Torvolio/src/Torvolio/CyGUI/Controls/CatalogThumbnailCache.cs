/*
 * Caches images read from files, keyed by file name, in two dictionaries: one for small icons and
 * one for large. GetImageRef returns the cached image when there is one and otherwise reads the
 * file and stores the result. CheckCacheLimits empties both caches once either grows past its
 * limit, and Dispose empties them as well. Cached images are handed out by reference and are
 * disposed when the caches are cleared.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using Torvolio.PrilaZo.Drawing;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Controls
{
    public class CatalogThumbnailCache: IDisposable
    {
        #region Initialization...Finalization

        private bool disposed = false; // To detect redundant calls

        private void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                if (disposing)
                {
                    ClearCaches();
                }
            }

            this.disposed = true;
        }

        #region IDisposable Members

        // Public implementation of Dispose pattern callable by consumers.
        public void Dispose()
        {
            Dispose(true);
        }

        #endregion

        #endregion

        private readonly Dictionary<string, Image> smallImageCache = new Dictionary<string, Image>();
        private readonly Dictionary<string, Image> largeImageCache = new Dictionary<string, Image>();
        /// <summary>
        /// When either dictionary holds more than 256 entries (257 or more), the next
        /// CheckCacheLimits clears both.
        /// </summary>
        private const int maxItems = 256;

        public void CheckCacheLimits()
        {
            if ((smallImageCache.Count > maxItems) || (largeImageCache.Count > maxItems))
            {
                ClearCaches();
            }
        }

        public Image GetImageRef(string fileName, bool large)
        {
            Dictionary<string, Image> dic = large ? largeImageCache : smallImageCache;

            // The chosen dictionary is locked while it is read and filled.
            lock (dic)
            {
                Image image;
                if (dic.TryGetValue(fileName, out image))
                {
                    return image;
                }

                try
                {
                    // If reading fails, the error is logged and image stays null, because
                    // TryGetValue set it to null on the miss.
                    image = IconUtils.ReadImageFromFile(fileName);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }

                // Failed reads are not stored, so the same file is read again on the next request.
                if (image != null)
                {
                    dic.Add(fileName, image);
                }

                return image;
            }
        }

        /// <summary>
        /// Disposes every cached image before emptying the dictionaries, so any reference obtained
        /// earlier from GetImageRef becomes unusable.
        /// </summary>
        private void ClearCaches()
        {
            foreach (KeyValuePair<string, Image> pair in largeImageCache)
            {
                if (pair.Value != null)
                {
                    pair.Value.Dispose();
                }
            }
            largeImageCache.Clear();

            foreach (KeyValuePair<string, Image> pair in smallImageCache)
            {
                if (pair.Value != null)
                {
                    pair.Value.Dispose();
                }
            }
            smallImageCache.Clear();
        }
    }
}
