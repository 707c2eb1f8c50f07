/*
 * Finds, for each texture, which scene materials use it as a base texture or a normal map. A
 * TextureUsageInfo pairs one texture with a MaterialList of users, and its Users list stays empty
 * until FindUsers scans SceneManager.GetMaterials(false). TextureUsageInfoCollection builds one
 * such entry per texture, and its FindUsers refreshes every entry in turn. Cloning shares the
 * texture reference, while the users list comes from MaterialList.Clone.
 */
using System;
using System.Collections.Generic;

using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;

namespace Torvolio.PlugIns.Diagnostics
{
    #region TextureUsageInfo

    public class TextureUsageInfo : ICloneable
    {
		#region private variables

		private ITexture  _texture;
		private MaterialList _users;

		#endregion

		public TextureUsageInfo (ITexture texture)
        {
            _texture = texture;
			_users = new MaterialList ();
		}

        public TextureUsageInfo(TextureUsageInfo source)
        {
            _texture = source._texture;
            // The copy's users list comes from MaterialList.Clone rather than being assigned the
            // source's list field directly.
            _users = (MaterialList)source._users.Clone();
        }

        public object Clone()
        {
            return new TextureUsageInfo(this);
        }

        public ITexture Texture
        {
            get { return _texture; }
        }

		public MaterialList Users
		{
			get { return _users; }
		}

		/// <summary>
		/// Rebuilds the list from scratch on each call, so results from an earlier scan never pile
		/// up.
		/// </summary>
		public void FindUsers ()
		{
			if (_users == null) 
			{
				_users = new MaterialList();
			}
			else
			{
				_users.Clear();			
			}

			IMaterialCollection materials = SceneManager.GetMaterials(false);
			foreach (IMaterial material in materials)
			{
				// The two checks are independent: a material whose base texture and normal map are
				// both this texture is added twice.
				if (material.HasTexture && material.BaseTexture == _texture)
					_users.Add(material);
				if (material.HasNormalMap && material.NormalMap == _texture)
					_users.Add(material);
			}			
		}
    }

    #endregion

    #region TextureUsageInfoCollection

    public class TextureUsageInfoCollection : System.Collections.CollectionBase , ICloneable
    {
		public TextureUsageInfoCollection()
		{
		}

        /// <summary>
        /// Each texture gets its own entry in list order, with an empty users list until FindUsers
        /// runs.
        /// </summary>
        public TextureUsageInfoCollection(ITextureList textures)
        {
            foreach (ITexture texture in textures)
            {
                TextureUsageInfo textureUsageInfo = new TextureUsageInfo(texture);
                Add(textureUsageInfo);
            }
        }

        public object Clone()
        {
            TextureUsageInfoCollection c = new TextureUsageInfoCollection();
            foreach (TextureUsageInfo textureUsageInfo in this.List)
            {
                c.Add(new TextureUsageInfo(textureUsageInfo));
            }

            return c;
        }

		public void Add(TextureUsageInfo info)
		{
			if (info == null)
				throw new BaseArgumentNullException("info");

			List.Add(info);	
		}

		public void AddRange(TextureUsageInfo[] infos)
		{
			if (infos == null)
				throw new BaseArgumentNullException("infos");

			for (int i = 0; i < infos.Length; i++)
				Add(infos[i]);
		}

		public void Add(TextureUsageInfoCollection infos)
		{
			if (infos == null)
				throw new BaseArgumentNullException("infos");

			for (int i = 0; i < infos.Count; i++)
				Add(infos[i]);
		}

		public void Insert(int index, TextureUsageInfo info)
		{
			if (info == null)
				throw new BaseArgumentNullException("info");

			List.Insert(index, info);	
		}

		public bool Contains(TextureUsageInfo info)
		{
			if (info == null)
				throw new BaseArgumentNullException("info");

			// A match here means the same instance is stored in the collection, because IndexOf
			// compares references.
			return (((int)IndexOf(info)) == -1) ? false : true;	
		}

		public int IndexOf(TextureUsageInfo info)
		{
			if (info == null)
				throw new BaseArgumentNullException("info");

			int count = Count;
			for (int i = 0; i < count; ++i)
			{
				// This class defines no == operator, so the comparison is by reference and an
				// equal-looking copy made by Clone is not found.
				if (this[i] == info)
					return i;
			}
			return -1;
		}

		public void Remove(TextureUsageInfo info)
		{
			if (info == null)
				throw new BaseArgumentNullException("info");
	
			List.Remove(info);	
		}

		public virtual TextureUsageInfo this [int index]  
		{
			get  
			{
				return (this.List[index] as TextureUsageInfo);
			}
		}

        /// <summary>
        /// Linear scan that returns the first entry whose texture GUID matches, or null when none
        /// does.
        /// </summary>
        public virtual TextureUsageInfo this[Guid textureGuid]
        {
            get
            {
                foreach (TextureUsageInfo ti in List)
                {
                    if (ti.Texture.GUID == textureGuid)
                        return ti;
                }

                return null;
            }
        }

		/// <summary>
		/// Each entry rescans all scene materials, so the total cost grows as textures times
		/// materials.
		/// </summary>
		public void FindUsers()
		{
			foreach (TextureUsageInfo info in this)
			{
                info.FindUsers();
			}
		}
	}

	#endregion  
}
