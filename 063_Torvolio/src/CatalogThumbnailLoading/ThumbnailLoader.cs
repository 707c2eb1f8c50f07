/*
 * Builds thumbnails and icons for the items of a CatalogListView on a background worker thread, so
 * the UI stays responsive while previews load. The worker visits every item that has no image yet.
 * For each one it either makes a preview thumbnail or falls back to a shell icon, registers the
 * image with the list view, then updates the item and refreshes the view. Every read or write of
 * the list view goes through a helper that marshals the call with Invoke when it runs off the UI
 * thread. The intended order is InitializeBeforeRebuildListView, then the list view rebuild, then
 * StartAfterRebuildListView. The volatile stopThread flag is checked between steps so that a
 * running pass can be cancelled quickly.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Threading;
using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Drawing;
using Torvolio.CyGUI.Controls;

namespace CatalogThumbnailLoading
{
    // This class generates thumbnails in background thread
    class ThumbnailLoader : IDisposable
    {
        // This must be volatile to make sure thread gets
        // a fresh value during every access.
        private volatile bool stopThread;
        /// <summary>
        /// The current worker. It stays null until StartAfterRebuildListView runs, and AbortThread
        /// clears it again once it has stopped a live worker.
        /// </summary>
        private Thread thread;

        /// <summary>
        /// Milliseconds that AbortThread waits for the worker to stop on its own before it aborts
        /// the thread.
        /// </summary>
        private const int TIMEOUT = 1000;

        private readonly CatalogListView parentListView;

        /// <summary>
        /// Copy of the first image of the parent's large image list. In large view it is painted
        /// over folder thumbnails; it stays null when that list is missing or empty.
        /// </summary>
        private Image thumbBackground = null;
        /// <summary>
        /// Texture brush built from thumbBackground. Dispose releases the brush, but it only drops
        /// the reference to the image.
        /// </summary>
        private TextureBrush thumbBackgroundBrush = null;

        #region Initialization...Finalization

        public ThumbnailLoader(CatalogListView parentCatalogListView)
        {
            parentListView = parentCatalogListView;

            if (parentCatalogListView.largeImageList != null)
            {
                if (parentCatalogListView.largeImageList.Images.Count > 0)
                {
                    thumbBackground = parentCatalogListView.largeImageList.Images[0];
                    thumbBackgroundBrush = new TextureBrush(thumbBackground);
                }
            }
        }

        private bool disposed = false; // To detect redundant calls

        // Public implementation of Dispose pattern callable by consumers.
        public void Dispose()
        {
            Dispose(true);
        }

        // Protected implementation of Dispose pattern.
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    // The worker is stopped first so it cannot be using the brush when the brush
                    // is disposed below.
                    AbortThread();

                    // Free any other managed objects here.
                    thumbBackground = null;
                    if (thumbBackgroundBrush != null)
                    {
                        thumbBackgroundBrush.Dispose();
                        thumbBackgroundBrush = null;
                    }
                }
            }

            disposed = true;
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Stops the worker so it does not read items while the list view is being rebuilt, then
        /// lets the cache clear itself if it has grown past its limit.
        /// </summary>
        public void InitializeBeforeRebuildListView()
        {
            AbortThread();

            if (parentListView.catalogThumbnailCache != null)
            {
                parentListView.catalogThumbnailCache.CheckCacheLimits();
            }
        }

        public void StartAfterRebuildListView()
        {
            // AbortThread leaves the flag set to true, so it must be reset or the new worker would
            // exit at once.
            stopThread = false;

            // Each call replaces the thread field with a new thread. If an earlier worker is still
            // alive, only AbortThread (through InitializeBeforeRebuildListView) stops it, so this
            // method expects that call first.
            thread = new Thread(CreateThumbnails);
            // Both cultures are taken from Application.CurrentCulture, so text formatted on the
            // worker matches the UI.
            thread.CurrentCulture = Application.CurrentCulture;
            thread.CurrentUICulture = Application.CurrentCulture;

            // Start the Thumbnail thread
            thread.Start();
        }

        #endregion

        #region Private methods

        // This function crates the thumbnails
        private void CreateThumbnails()
        {
            if (parentListView == null) return;

            try
            {
                // The count is read once, so items added to the view after the pass starts are not
                // visited.
                int count = GetParentListViewItemCount();
                for (int i = 0; i < count; i++)
                {
                    // If another thread has requested abortion of this
                    // thread, then simply exit, no need to update
                    // list view.
                    if (ThreadShouldBeAborted())
                    {
                        break;
                    }

                    // A null item, or the ".." entry, is skipped without updating or refreshing
                    // the view.
                    CatalogListViewItem lvi = GetItemAt(i);

                    // do not update the DirUp (..) item
                    if (lvi == null || lvi.IsDirUp)
                    {
                        continue;
                    }

                    if (ThreadShouldBeAborted())
                    {
                        break;
                    }

                    // Only items whose ImageIndex is negative (no image yet) get work; items that
                    // already have one still lead to a refresh. An exception from one item skips
                    // only that item, and the refresh for it.
                    try
                    {
                        // Do not create Thumbnail if it exists.
                        if (lvi.ImageIndex < 0)
                        {
                            if (lvi.IsDir)
                            {
                                UpdateFolderIcon(lvi, i);
                            }
                            else
                            {
                                UpdateFileIcon(lvi, i);
                            }
                        }
                    }
                    catch
                    {
                        // silently ignore all exceptions
                        continue;
                    }

                    // If another thread has requested abortion of this
                    // thread, then simply exit, no need to update
                    // list view.
                    if (ThreadShouldBeAborted())
                    {
                        break;
                    }

                    // Now refresh it so that the changes
                    // are immediately visible
                    RefreshParentListView();
                }
            }
            catch (ThreadAbortException) { /* silently ignore */ }
            catch (Exception ex)
            {
                // Any other exception ends the whole pass after it is logged. The
                // ThreadAbortException raised by AbortThread's Abort is swallowed above instead.
                Logging.Log(this, ex);
            }
        }

        // Returns true if this thread has to be aborted
        private bool ThreadShouldBeAborted()
        {
            // Reads the volatile flag, so a stop request set on the UI thread is seen on the next
            // check.
            return stopThread;
        }

        // Stops the thread (if it's running).
        private void AbortThread()
        {
            // Does nothing if the worker was never started. A thread that has already finished
            // keeps its reference until the next start overwrites it.
            if (thread != null)
            {
                if (thread.IsAlive)
                {
                    // Signal thread to abort itself
                    stopThread = true;

                    // In case the thread does not honor this flag,
                    // wait for a while. Pending calls marshalled from the
                    // worker are processed meanwhile so it can finish them.
                    int deadline = Environment.TickCount + TIMEOUT;
                    // The loop compares the difference with zero rather than TickCount with
                    // deadline, so it still works when the int tick counter wraps around. DoEvents
                    // matters because a worker blocked in Invoke needs the UI thread to pump
                    // messages; a plain Join would block both threads until the timeout.
                    while (thread.IsAlive && Environment.TickCount - deadline < 0)
                    {
                        Application.DoEvents();
                        // Waits at most 1 ms per turn, so messages keep being pumped until the
                        // worker exits or the deadline passes.
                        thread.Join(1);
                    }

                    // If it's still doesn't die, kill it.
                    if (thread.IsAlive)
                    {
                        // Last resort: this raises ThreadAbortException in the worker, which
                        // CreateThumbnails catches and ignores.
                        thread.Abort();
                    }

                    thread = null;
                }
            }
        }

        // Update the folder icon for a given directory in the shell.
        private void UpdateFolderIcon(CatalogListViewItem lvi, int itemIndex)
        {
            // Text of the item
            string iconText = lvi.Text;
            // Index of the item
            int iconIndex = 0;

            // Preview data comes from a sibling file named after the folder plus ".path". Failing
            // that it uses one with ".dir" (for folder Foo, Foo.path and then Foo.dir), and only
            // for file-system folders.
            PreviewInfo previewInfo = null;
            if (ThreadShouldBeAborted()) return;


            string filePathName = lvi.ShellFolderItem.Path + ".path";
            if ((lvi.ShellFolderItem.IsFileSystem) && (File.Exists(filePathName)))
            {
                previewInfo = PathFile.CreatePreviewInfo(filePathName);
            }
            else
            {
                filePathName = lvi.ShellFolderItem.Path + ".dir";
                if ((lvi.ShellFolderItem.IsFileSystem) && (File.Exists(filePathName)))
                {
                    previewInfo = DirFile.CreatePreviewInfo(filePathName);
                }
            }

            if (ThreadShouldBeAborted()) return;

            // The view mode is read directly, without Invoke, and picks both the thumbnail size
            // and the icon size.
            bool isInLargeView = (parentListView.CatalogView == CatalogViewType.LargeItems);
            if (previewInfo != null)
            {
                iconText = previewInfo.Name;
                try
                {
                    if ((previewInfo.Image != null) && (previewInfo.Image.Height > 0))
                    {
                        // Thumbnails are 48x48 in large view and 24x24 otherwise, whatever the
                        // source aspect ratio.
                        int tw = (isInLargeView) ? 48 : 24;
                        int th = (isInLargeView) ? 48 : 24;

                        // GetThumbnailImage requires an abort callback and a callback-data
                        // pointer; here they are a lambda that returns false and IntPtr.Zero.
                        Image image = previewInfo.Image.GetThumbnailImage(tw, th, () => { return false; }, IntPtr.Zero);

                        if (ThreadShouldBeAborted())
                        {
                            image.Dispose();
                            return;
                        }

                        if (isInLargeView)
                        {
                            try
                            {
                                using (Graphics gfx = Graphics.FromImage(image))
                                {
                                    // Fills a rectangle the size of the background image, starting
                                    // 2 pixels down, using that image as a texture, so the
                                    // background is drawn over the thumbnail and clipped to its
                                    // 48x48 bounds.
                                    gfx.FillRectangle(thumbBackgroundBrush, 0, 2, thumbBackground.Width, thumbBackground.Height);
                                }
                            }
                            catch
                            {
                                // The thumbnail has not been handed to the list yet, so it is
                                // freed here before the exception goes to the outer catch to be
                                // logged.
                                image.Dispose();
                                throw;
                            }
                        }

                        if (ThreadShouldBeAborted())
                        {
                            image.Dispose();
                            return;
                        }

                        // The image is registered on the UI thread and the index it returns
                        // becomes the item's image.
                        iconIndex = AddImageToLists(image, isInLargeView);
                    }
                }
                catch (Exception ex)
                {
                    Logging.Log(this, ex);
                }
                finally
                {
                    // Runs on every path, including the early returns inside the try, so the
                    // preview's resources are always released.
                    previewInfo.Dispose();
                }
            }


            // if there is no thumbnail, find a standard icon
            if (iconIndex == 0)
            {
                // An index of 0 here means no thumbnail was added. If no folder icon is found
                // either, the item ends up with image index 0.
                if (ThreadShouldBeAborted()) return;
                // get the item icon
                Image iconImage = IconUtils.GetFolderIconImage(lvi.FileName, (isInLargeView) ? IconUtils.IconSize.Large : IconUtils.IconSize.Small);
                if (iconImage != null)
                {
                    if (ThreadShouldBeAborted())
                    {
                        iconImage.Dispose();
                        return;
                    }

                    iconIndex = AddImageToLists(iconImage, isInLargeView);
                }
            }

            // update the catalog list view item text and image
            UpdateCatalogListViewItem(itemIndex, iconText, iconIndex);
        }

        // Update the file icon for a given file.
        private void UpdateFileIcon(CatalogListViewItem lvi, int itemIndex)
        {
            // The loader is looked up by the view's Filter first, then by its FilterList, and only
            // then by the file's extension.
            ILoader loader = null;
            if (parentListView.Filter != null)
            {
                loader = IOManager.FindLoaderByFilter(parentListView.Filter);
            }
            else if (parentListView.FilterList != null)
            {
                loader = IOManager.FindLoaderByFilter(parentListView.FilterList);
            }

            if (ThreadShouldBeAborted()) return;

            if (loader == null)
            {
                loader = IOManager.FindLoaderByExtension(lvi.ShellFolderItem.Path);
            }

            // Text of the item
            string iconText = lvi.Text;
            // Index of the item
            int iconIndex = ((loader != null) ? 3 : 2);

            // From here on iconIndex is 3 when a loader was found and 2 when none was. Both values
            // mean "no real image yet" in the check below.
            if (ThreadShouldBeAborted()) return;

            bool isInLargeView = (parentListView.CatalogView == CatalogViewType.LargeItems);

            // Only loaders that implement ILoaderPreviewProvider supply preview data; for any
            // other loader, or none, the code goes straight to the shell icon.
            ILoaderPreviewProvider loaderPreviewProvider = loader as ILoaderPreviewProvider;
            if (loaderPreviewProvider != null)
            {
                PreviewInfo previewInfo = loaderPreviewProvider.CreatePreviewInfo(lvi.ShellFolderItem.Path);
                if (previewInfo != null)
                {
                    // set preview provider
                    lvi.PreviewDescription = previewInfo.Description;
                    // Name, description and provider are stored on the item even when no image is
                    // produced, so other code can use them later.
                    lvi.PreviewName = previewInfo.Name;
                    lvi.PreviewProvider = loaderPreviewProvider;

                    // The preview name replaces the file name as item text unless the view is set
                    // to show file names.
                    if (parentListView.ShowFileNameAsItemText == false)
                    {
                        iconText = previewInfo.Name;
                    }

                    try
                    {
                        if (ThreadShouldBeAborted()) return;

                        // try to get some other text from the catalog
                        string itemText = GetItemText(lvi.ShellFolderItem.Name.ToLower());
                        // A non-empty text found in the catalog under the lower-cased file name
                        // takes priority over both the preview name and the file name.
                        if (!string.IsNullOrEmpty(itemText))
                        {
                            iconText = itemText;
                        }

                        // this is a preview provider, try to assign an image
                        if ((previewInfo.Image != null) && (previewInfo.Image.Height > 0))
                        {
                            int tw = (isInLargeView) ? 48 : 24;
                            int th = (isInLargeView) ? 48 : 24;

                            Image image = previewInfo.Image.GetThumbnailImage(tw, th, () => { return false; }, IntPtr.Zero);
                            if (ThreadShouldBeAborted())
                            {
                                image.Dispose();
                                return;
                            }

                            // The thumbnail is kept on the item and also registered with the image
                            // lists. The PreviewImage setter disposes any image the item held
                            // before.
                            lvi.PreviewImage = image;

                            iconIndex = AddImageToLists(image, isInLargeView);
                        }
                    }
                    catch (Exception x)
                    {
                        Logging.Log(this, x);
                    }
                    finally
                    {
                        previewInfo.Dispose();
                    }
                }
            }

            // A thumbnail index added above skips this step. Otherwise the shell file icon is
            // used, and if none is found the placeholder index 2 or 3 stays.
            if ((iconIndex == 2) || (iconIndex == 3))
            { 
                if (ThreadShouldBeAborted()) return;

                // find file icon
                Image iconImage = IconUtils.GetFileIconImage(lvi.FileName, (isInLargeView) ? IconUtils.IconSize.Large : IconUtils.IconSize.Small);
                if (iconImage != null)
                {
                    if (ThreadShouldBeAborted())
                    {
                        iconImage.Dispose();
                        return;
                    }

                    iconIndex = AddImageToLists(iconImage, isInLargeView);
                }
            }

            // update the catalog list view item text and image
            UpdateCatalogListViewItem(itemIndex, iconText, iconIndex);
        }

        /// <summary>
        /// Called once per visited item. Invoke blocks the worker until the UI thread has repainted
        /// the view.
        /// </summary>
        private void RefreshParentListView()
        {
            if (parentListView.InvokeRequired)
            {
                parentListView.Invoke(new RefreshDelegate(parentListView.Refresh));
            }
            else
            {
                parentListView.Refresh();
            }
        }

        /// <summary>
        /// This helper and the ones below share one pattern: when called off the UI thread they run
        /// the list view method through Invoke and wait for its return value, and otherwise they
        /// call it directly.
        /// </summary>
        private int GetParentListViewItemCount()
        {
            if (parentListView.InvokeRequired)
            {
                return (int)parentListView.Invoke(new GetItemCountDelegate(parentListView.GetParentListViewItemCount));
            }
            else
            {
                return parentListView.GetParentListViewItemCount();
            }
        }

        private CatalogListViewItem GetItemAt(int index)
        {
            if (parentListView.InvokeRequired)
            {
                // Returns null if the call returned nothing or something that is not a
                // CatalogListViewItem; CreateThumbnails then skips that index.
                return parentListView.Invoke(new GetItemDelegate(parentListView.GetItemAt), new object[] { index }) as CatalogListViewItem;
            }
            else
            {
                return parentListView.GetItemAt(index);
            }
        }

        private void UpdateCatalogListViewItem(int index, string text, int imageIndex)
        {
            if (parentListView.InvokeRequired)
            {
                parentListView.Invoke(new SetItemPreviewDelegate(parentListView.UpdateCatalogListViewItem), new object[] { index, text, imageIndex });
            }
            else
            {
                parentListView.UpdateCatalogListViewItem(index, text, imageIndex);
            }
        }

        private int AddImageToLists(Image image, bool largeItems)
        {
            if (parentListView.InvokeRequired)
            {
                // The returned boxed int is unboxed to give the list index of the newly added
                // image.
                return (int)parentListView.Invoke(new RegisterThumbnailDelegate(parentListView.AddImageToLists), new object[] { image, largeItems });
            }
            else
            {
                return parentListView.AddImageToLists(image, largeItems);
            }
        }

        private string GetItemText(string lowerCaseFileName)
        {
            if (parentListView.InvokeRequired)
            {
                return (string)parentListView.Invoke(new LookupPreviewNameDelegate(parentListView.GetItemText), new object[] { lowerCaseFileName });
            }
            else
            {
                return parentListView.GetItemText(lowerCaseFileName);
            }
        }

        #endregion

        #region thread delegates

        /// <summary>
        /// Delegate types whose signatures match the list view methods passed to Control.Invoke by
        /// the helpers above.
        /// </summary>
        private delegate void RefreshDelegate();
        private delegate int GetItemCountDelegate();
        private delegate CatalogListViewItem GetItemDelegate(int index);
        private delegate void SetItemPreviewDelegate(int index, string text, int imageIndex);
        private delegate int RegisterThumbnailDelegate(Image image, bool largeItems);
        private delegate string LookupPreviewNameDelegate(string lowerCaseFileName);

        #endregion
    }
}
