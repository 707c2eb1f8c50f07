/*
 * Caches loaded scene nodes by exact file path without reference counts; a node stays until
 * DisposeSceneNode or ClearCache, and has LockDispose set while cached.
 */
using System;
using System.Collections.Generic;

using Torvolio.CyVisu.Public;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyVisu.Files
{
    public class SimpleSceneNodeCache
	{
        #region Private Fields

		private readonly SortedDictionary<string, ISceneNode> _sceneNodeCache = new SortedDictionary<string, ISceneNode>();

        #endregion

        #region Public Methods And Functions

        public ISceneNode GetSceneNode(string filePath)
		{
			lock (_sceneNodeCache)
			{
                ISceneNode node;
				if ((filePath != null) && _sceneNodeCache.TryGetValue(filePath, out node))
				{
					// return scene node
					return node;
				}

				// Reached on a miss: a null or empty path, or a missing file, returns null and
				// leaves the cache unchanged.
				if (string.IsNullOrEmpty(filePath) || !System.IO.File.Exists(filePath))
					return null;

				try
				{
					// load file and store the scene node
					node = SceneManager.LoadSceneNode(filePath);

					// prevent from disposing - should be done by cache management
					node.LockDispose = true;
				}
				catch (Exception ex)
				{
					// A failed load is logged and not stored, so a later call with the same path
					// loads again.
					Logging.Log(this, ex);
					node = null;
				}

				if (node != null)
				{
					// insert into cache store
					_sceneNodeCache.Add(filePath, node);
				}

				// return and optionally create scene node
				return node;
			}
		}
		public void DisposeSceneNode(string filePath)
		{
			lock (_sceneNodeCache)
			{
				try
				{
                    // The indexer throws for a path not in the cache; that exception is caught and
                    // only logged below.
                    ISceneNode node = _sceneNodeCache[filePath];
					if (node != null)
					{
						// remove dispose lock
						node.LockDispose = false;

						SceneManager.DisposeSceneNode(node);

						_sceneNodeCache.Remove(filePath);
					}
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
			}
		}

		public void ClearCache()
		{
			lock (_sceneNodeCache)
			{
                foreach (System.Collections.Generic.KeyValuePair<string, ISceneNode> kvp in _sceneNodeCache)
				{
					// Each entry has its own try, so one failing disposal does not stop the rest,
					// and the dictionary is cleared afterwards.
					try
					{
						// remove dispose lock
						kvp.Value.LockDispose = false;

						SceneManager.DisposeSceneNode(kvp.Value);
					}
					catch
					{
					}
				}

				_sceneNodeCache.Clear();
			}
		}

        #endregion
	}
}
