/*
 * Shares loaded scene nodes between callers by file name, keeping one reference-counted entry per
 * name in a sorted dictionary that also serves as the lock for every count change. Callers take a
 * reference with GetSceneNodeRef, may hand out more with CopySceneNodeRef, and pair each with
 * ReleaseSceneNodeRef; the last release removes the entry and disposes its node.
 */
using System.Collections.Generic;

using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.CachedSceneNodes;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyVisu.Files
{
    #region SceneNodeCache class

    public class SceneNodeCache : Singleton<SceneNodeCache>
    {
        #region private Fields

        /// <summary>
        /// Keyed by the name exactly as passed to GetSceneNodeRef, so a relative and an absolute
        /// spelling of one file make two entries with separate counts.
        /// </summary>
        private readonly SortedDictionary<string, ICachedSceneNode> cachedobjects = new SortedDictionary<string, ICachedSceneNode>();

        #endregion

        #region Constructors

        protected SceneNodeCache() : base()
        {
        }

        #endregion

        #region Public Methods

        public ICachedSceneNode GetSceneNodeRef(string fileName)
        {
            lock (cachedobjects)
            {
                ICachedSceneNode obj;
                // A hit only raises the count; the file is neither checked nor reloaded, so a
                // cached node stays in use until all its references are released.
                if (cachedobjects.TryGetValue(fileName, out obj))
                {
                    SceneNodeCacheEntry cachedObj2 = obj as SceneNodeCacheEntry;
                    if (cachedObj2 != null)
                        cachedObj2.ReferenceCount++;

                    return obj;
                }

                string absPath;
                // Relative names are resolved against the default paths registered for the scene
                // file type, while the key stays the unresolved name.
                if (PathListItem.IsRelativePath(fileName))
                    absPath = IOManager.IORegistry[CyFileType.Scene].DefaultPaths.GetAbsolutePath(fileName);
                else
                    absPath = fileName;

                if ((string.IsNullOrEmpty(absPath)) || (!System.IO.File.Exists(absPath)))
                    return null;

                SceneNodeCacheEntry cachedObj = new SceneNodeCacheEntry(fileName, absPath);
                // A file that exists but yields no scene node is not cached, so the next request
                // tries again.
                if (cachedObj.SceneNode == null)
                    return null;

                cachedObj.ReferenceCount++;

                cachedobjects.Add(fileName, cachedObj);

                return cachedObj;
            }
        }
        /// <summary>
        /// This only increments the count and returns the same instance; the entry is not cloned.
        /// As in Get and Release, the count changes under the lock.
        /// </summary>
        public ICachedSceneNode CopySceneNodeRef(ICachedSceneNode cachedSceneNode)
        {
            SceneNodeCacheEntry cachedObj = cachedSceneNode as SceneNodeCacheEntry;
            if (cachedObj != null)
                lock (cachedobjects)
                    cachedObj.ReferenceCount++;

            return cachedSceneNode;
        }
        public void ReleaseSceneNodeRef(ICachedSceneNode cachedSceneNode)
        {
            SceneNodeCacheEntry cachedObj = cachedSceneNode as SceneNodeCacheEntry;
            if (cachedObj != null)
            {
                // The decrement runs under the lock, as do Get and Copy. At zero or below the
                // entry is removed by its original key and its node is disposed.
                lock (cachedobjects)
                {
                    cachedObj.ReferenceCount--;
                    if (cachedObj.ReferenceCount <= 0)
                    {
                        cachedobjects.Remove(cachedSceneNode.FileName);

                        SceneManager.DisposeSceneNode(cachedSceneNode.SceneNode);
                    }
                }
            }
        }

        #endregion
    }

    #endregion
}
