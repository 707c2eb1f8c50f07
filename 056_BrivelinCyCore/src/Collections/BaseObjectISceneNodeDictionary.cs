using System;
using System.Collections.Generic;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Collections
{
	/// <summary>
	/// The scene node that shows each base object in a 3D view manager.
	/// </summary>
	public class BaseObjectISceneNodeDictionary
	{
		private readonly List<BaseObject> keys = new List<BaseObject>();
		private readonly List<ISceneNode> values = new List<ISceneNode>();

		public int Count
		{
			get { return this.keys.Count; }
		}

		/// <summary>
		/// The object's scene node; null when the object has none.
		/// </summary>
		public ISceneNode this[BaseObject key]
		{
			get
			{
				int index = this.IndexOfKey(key);
				return index >= 0 ? this.values[index] : null;
			}
		}

		public int Add(BaseObject key, ISceneNode value)
		{
			if (key == null)
			{
				throw new ArgumentNullException("key");
			}

			if (this.IndexOfKey(key) >= 0)
			{
				throw new ArgumentException("The object is held already.", "key");
			}

			this.keys.Add(key);
			this.values.Add(value);
			return this.keys.Count - 1;
		}

		public int IndexOfKey(BaseObject key)
		{
			return this.keys.IndexOf(key);
		}

		public void Remove(BaseObject key)
		{
			int index = this.IndexOfKey(key);
			if (index >= 0)
			{
				this.keys.RemoveAt(index);
				this.values.RemoveAt(index);
			}
		}

		public void Clear()
		{
			this.keys.Clear();
			this.values.Clear();
		}
	}
}
