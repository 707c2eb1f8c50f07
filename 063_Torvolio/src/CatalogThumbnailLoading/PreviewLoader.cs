using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Drawing;

namespace CatalogThumbnailLoading
{
    /// <summary>
    /// Helper class for load preview files in a thread.
    /// </summary>
    internal class PreviewLoader : IDisposable
    {
        #region Private Delegates

        /// <summary>
        /// Loads thumbnails and icons for list items on a background thread. Each list view access
        /// goes through one of these delegates with Invoke, so the worker blocks until the UI
        /// thread has run the call.
        /// </summary>
        private delegate void RefreshDelegate();
        private delegate int CountDelegate();
        private delegate StructuredListViewItem ItemDelegate(int index);
        private delegate void SetItemDelegate(int index, string text, int imageIndex);
        private delegate int ImageIndexDelegate(Image image, bool largeItems);

        #endregion

        #region Private Fields

        private readonly StructuredListView _parentListView;
        private Thread _loadePreviewsThread;
        private Image _upFolderImage;
        private TextureBrush _upFolderBrush;
        private bool _isDisposed;
        /// <summary>
        /// Volatile, so the worker sees a stop request set from another thread instead of a cached
        /// value.
        /// </summary>
        private volatile bool _abort;
        /// <summary>
        /// Milliseconds AbortListLoading waits for a cooperative stop before aborting the thread.
        /// </summary>
        private const int Timeout = 1000;

        #endregion

        #region ctor

        /// <summary>
        /// Public ctor.
        /// </summary>
        /// <param name="parentStructuredListView"></param>
        public PreviewLoader(StructuredListView parentStructuredListView)
        {
            _parentListView = parentStructuredListView;

            // Image 0 of the small image list serves as the overlay drawn on large thumbnails of
            // items with children. Without that image the brush stays null.
            if (parentStructuredListView.m_SmallImagelist != null && parentStructuredListView.m_SmallImagelist.Images.Count > 0)
            {
                _upFolderImage = parentStructuredListView.m_SmallImagelist.Images[0];
                _upFolderBrush = new TextureBrush(_upFolderImage);
            }
        }

        #endregion

        #region IDispose Members

        /// <summary>
        /// Dispose all used resources.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (_isDisposed == false)
            {
                if (disposing == true)
                {
                    AbortListLoading();

                    _upFolderImage = null;

                    if (_upFolderBrush != null)
                    {
                        _upFolderBrush.Dispose();
                        _upFolderBrush = null;
                    }
                }
            }

            _isDisposed = true;
        }

        /// <summary>
        /// Dispose all used resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Initializes the worker thread with necessary and required cleanups.
        /// </summary>
        public void InitializeBeforeRebuildListView()
        {
            // Stops the running pass before items are replaced, so the worker does not read
            // indices of a list being rebuilt.
            AbortListLoading();
        }

        /// <summary>
        /// Starts the worker thread.
        /// </summary>
        public void StartAfterRebuildListView()
        {
            // This method does not stop a running worker. InitializeBeforeRebuildListView must be
            // called first, or two threads would fill the same list.
            _abort = false;

            _loadePreviewsThread = new Thread(LoadPreviews);
            // Both cultures come from Application.CurrentCulture, so ToLower and text formatting
            // on the worker match the UI thread.
            _loadePreviewsThread.CurrentCulture = System.Windows.Forms.Application.CurrentCulture;
            _loadePreviewsThread.CurrentUICulture = System.Windows.Forms.Application.CurrentCulture;
            _loadePreviewsThread.Start();
        }

        #endregion

        #region Thread Loader

        /// <summary>
        /// Loads the preview files in a thread.
        /// </summary>
        private void LoadPreviews()
        {
            if (_parentListView == null)
                return;

            try
            {
                // Read once, so items added later are not visited.
                int count = GetListItemsCount();

                for (int idx = 0; idx < count; idx++)
                {
                    // Abort is checked between every cross-thread call, so a stop request takes
                    // effect after at most one step.
                    if (IsAborted() == true)
                        break;

                    // Get the item to edit.
                    StructuredListViewItem item = GetListItem(idx);

                    // No item, no work.
                    if (item == null)
                        continue;

                    if (IsAborted() == true)
                        break;

                    // Only items without an image index are loaded. A failure skips the item and
                    // its refresh.
                    try
                    {
                        // Load only new ones.
                        if (item.ImageIndex < 0)
                            LoadPreviewImage(item, idx);
                    }
                    catch { continue; }

                    // The whole list is redrawn after each item.
                    if (IsAborted() == true)
                        break;

                    // Update the listview.
                    Refresh();
                }
            }
            catch (System.Threading.ThreadAbortException) { } // Thread was intentional aborted.
            catch (Exception ex) { Logging.Log(this, ex); }
        }

        private bool IsAborted()
        {
            return _abort;
        }

        private void AbortListLoading()
        {
            // Asks the worker to stop, waits up to Timeout, then calls Thread.Abort. Pending calls
            // marshalled from the worker are processed meanwhile so it can finish them.
            if (_loadePreviewsThread != null && _loadePreviewsThread.IsAlive)
            {
                _abort = true;

                int deadline = Environment.TickCount + Timeout;
                while (_loadePreviewsThread.IsAlive && Environment.TickCount - deadline < 0)
                {
                    System.Windows.Forms.Application.DoEvents();
                    _loadePreviewsThread.Join(1);
                }

                if (_loadePreviewsThread.IsAlive)
                    _loadePreviewsThread.Abort();

                _loadePreviewsThread = null;
            }
        }

        /// <summary>
        /// GetThumbnailImage requires this callback. It always returns false, so it never cancels.
        /// </summary>
        private static bool Aborted()
        {
            return false;
        }

        #endregion

        #region Private Helpers

        /// <summary>
        /// Loads the preview image for the given item.
        /// </summary>
        /// <param name="item"></param>
        /// <param name="index"></param>
        private void LoadPreviewImage(StructuredListViewItem item, int index)
        {
            // Handle level up item seperatly
            if (item.IsLevelUp == true)
            {
                // Level-up entries get ".." and image index 1 and need no file access.
                SetItemText(index, "..", 1);
                return;
            }

            // No entry, no entry.
            if (string.IsNullOrEmpty(item.PreviewFile) == true)
                return;

            // Default indices are 0 for items with children and 2 otherwise. 3 replaces 2 below
            // when a loader handles the extension.
            string name = item.ItemData != null ? item.ItemData.ToString() : Path.GetFileNameWithoutExtension(item.PreviewFile);
            int imageIndex = item.HasChildren == true ? 0 : 2;

            if (IsAborted() == true)
                return;

            PreviewInfo pinfo = null;
            // Lowercased once for case-insensitive extension checks. This lowercased path is also
            // what loaders receive.
            string lowerCaseFileName = item.PreviewFile.ToLower();

            // Check for pathes or directories.
            if (lowerCaseFileName.EndsWith(".path") == true)
            {
                pinfo = PathFile.CreatePreviewInfo(item.PreviewFile);

                // A .path or .dir file without preview info keeps its name and default index.
                if (pinfo == null)
                {
                    SetItemText(index, name, imageIndex);
                    return;
                }
            }
            else if (lowerCaseFileName.EndsWith(".dir") == true)
            {
                pinfo = DirFile.CreatePreviewInfo(item.PreviewFile);

                if (pinfo == null)
                {
                    SetItemText(index, name, imageIndex);
                    return;
                }
            }

            if (IsAborted() == true)
                return;

            // Could be handled by any loader like for entities or images.
            ILoaderPreviewProvider previewProvider = null;
            // Only files other than .path and .dir ask a loader. For those two, previewProvider
            // stays null and is stored as null.
            if (pinfo == null)
            {
                ILoader loader = IOManager.FindLoaderByExtension(lowerCaseFileName);

                imageIndex = loader != null ? 3 : 2;

                if (IsAborted() == true)
                    return;

                previewProvider = loader as ILoaderPreviewProvider;

                if (previewProvider != null)
                    pinfo = previewProvider.CreatePreviewInfo(lowerCaseFileName);
            }

            // Without preview info, nothing is set on the item.
            if (pinfo != null)
            {
                item.PreviewDescription = pinfo.Description;
                item.PreviewName = pinfo.Name;
                item.PreviewProvider = previewProvider;

                if (string.IsNullOrEmpty(name) == true)
                    name = pinfo.Name;

                bool largeItems = _parentListView.ViewType == StructuredViewType.LargeItems;

                try
                {
                    if (IsAborted() == true)
                        return;

                    // Try to create a thumbnail of the image.
                    if (pinfo.Image != null && pinfo.Image.Height > 0)
                    {
                        // The thumbnail is square, 48 or 24 pixels, regardless of the source's
                        // aspect ratio.
                        int thumbWidth = largeItems == true ? 48 : 24;
                        int thumbHeight = largeItems == true ? 48 : 24;

                        Image previewImage = pinfo.Image.GetThumbnailImage(thumbWidth, thumbHeight, Aborted, System.IntPtr.Zero);

                        if (IsAborted() == true)
                        {
                            // Not yet stored anywhere, so it is disposed here on abort.
                            previewImage.Dispose();
                            return;
                        }

                        // Create the folder preview image.
                        if (largeItems == true && item.HasChildren == true && _upFolderBrush != null)
                        {
                            // The overlay goes at the bottom-left corner: a 16-pixel overlay on a
                            // 48-pixel thumbnail starts at y 32.
                            Graphics g = Graphics.FromImage(previewImage);
                            g.FillRectangle(_upFolderBrush, 0, thumbHeight - _upFolderImage.Height, _upFolderImage.Width, _upFolderImage.Height);
                            g.Dispose();
                        }

                        if (IsAborted() == true)
                        {
                            previewImage.Dispose();
                            return;
                        }

                        // Save the thumbnail.
                        item.PreviewImage = previewImage;

                        // Get the index of the new image.
                        imageIndex = AddPreviewImage(previewImage, largeItems);
                    }
                }
                catch (Exception e)
                {
                    Logging.Log(this, e);
                }
                finally
                {
                    // Also runs on the early returns inside the try, so pinfo is disposed on every
                    // path once obtained.
                    pinfo.Dispose();
                }

                // Try the default program icon
                if (imageIndex == 2 || imageIndex == 3)
                {
                    // Without a thumbnail, imageIndex is still 2 or 3, so the shell icon for the
                    // file is tried instead.
                    if (IsAborted() == true)
                        return;

                    Image defaultPreviewImage = IconUtils.GetFileIconImage(item.PreviewFile, largeItems == true ? IconUtils.IconSize.Large : IconUtils.IconSize.Small);

                    if (defaultPreviewImage != null)
                    {
                        if (IsAborted() == true)
                        {
                            defaultPreviewImage.Dispose();
                            return;
                        }

                        // Get the index of the new image.
                        imageIndex = AddPreviewImage(defaultPreviewImage, largeItems);
                    }
                }

                // Update item text with Name and assigned index of the new created imagelist (might be -1).
                SetItemText(index, name, imageIndex);
            }
        }

        /// <summary>
        /// Triggers refreshing the whole list.
        /// </summary>
        private void Refresh()
        {
            if (_parentListView.InvokeRequired == true)
                _parentListView.Invoke(new RefreshDelegate(_parentListView.Refresh));
            else
                _parentListView.Refresh();
        }

        /// <summary>
        /// Gets the number of list items.
        /// </summary>
        /// <returns></returns>
        private int GetListItemsCount()
        {
            if (_parentListView.InvokeRequired == true)
                return (int)_parentListView.Invoke(new CountDelegate(_parentListView.GetListItemsCount));
            else
                return _parentListView.GetListItemsCount();
        }

        /// <summary>
        /// Gets the item at the given index.
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        private StructuredListViewItem GetListItem(int index)
        {
            if (_parentListView.InvokeRequired == true)
                return _parentListView.Invoke(new ItemDelegate(_parentListView.GetListItem), index) as StructuredListViewItem;
            else
                return _parentListView.GetListItem(index);
        }

        /// <summary>
        /// Sets a new text and image index to an item at the given index.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="text"></param>
        /// <param name="imageIndex"></param>
        private void SetItemText(int index, string text, int imageIndex)
        {
            if (_parentListView.InvokeRequired == true)
                _parentListView.Invoke(new SetItemDelegate(_parentListView.SetItemText), index, text, imageIndex);
            else
                _parentListView.SetItemText(index, text, imageIndex);
        }

        /// <summary>
        /// Adds a preview image to a listview image collection.
        /// </summary>
        /// <param name="image"></param>
        /// <param name="largeItems"></param>
        /// <returns></returns>
        private int AddPreviewImage(Image image, bool largeItems)
        {
            if (_parentListView.InvokeRequired == true)
                return (int)_parentListView.Invoke(new ImageIndexDelegate(_parentListView.AddPreviewImage), image, largeItems);
            else
                return _parentListView.AddPreviewImage(image, largeItems);
        }

        #endregion
    }
}
