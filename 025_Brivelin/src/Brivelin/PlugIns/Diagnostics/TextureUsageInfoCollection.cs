/*
 * Holds one TextureUsageInfo per texture in a typed CollectionBase wrapper. Building from an
 * ITextureList creates entries with empty user lists, and FindUsers then asks each entry to scan
 * the scene for materials. Clone copies every entry through the copy constructor, so the copy's
 * user lists are independent of the original. Every typed method rejects a null argument with
 * BaseArgumentNullException, and lookups by entry or by texture GUID are linear scans.
 */
using System;
using System.Collections;
using Brivelin.PrilaZo;
using Brivelin.CyVisu.Collections;
using Brivelin.CyVisu.Public;

namespace Brivelin.PlugIns.Diagnostics
{
    public class TextureUsageInfoCollection : CollectionBase, ICloneable
    {
        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public TextureUsageInfoCollection()
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="textures"></param>
        public TextureUsageInfoCollection( ITextureList textures )
        {
            // Duplicate textures in the list produce duplicate entries; nothing here filters them.
            foreach ( ITexture texture in textures )
            {
                TextureUsageInfo info = new TextureUsageInfo( texture );
                this.Add( info );
            }
        }
        #endregion

        #region Public methods
        public Object Clone()
        {
            TextureUsageInfoCollection infos = new TextureUsageInfoCollection();

            // Creating new entries rather than sharing them means FindUsers on the clone leaves
            // this collection's user lists untouched.
            foreach ( TextureUsageInfo info in List )
            {
                infos.Add( new TextureUsageInfo( info ) );
            }
            return infos;
        }

        /// <summary>
        /// add a new TextureInfo instance
        /// </summary>
        /// <param name="info"></param>
        public void Add( TextureUsageInfo info )
        {
            if ( info == null )
            {
                throw new BaseArgumentNullException( "info" );
            }
            this.List.Add( info );
        }

        public void AddRange( TextureUsageInfo[] infos )
        {
            if ( infos == null )
            {
                throw new BaseArgumentNullException( "infos" );
            }
            // Each element goes through Add, so a null element throws after the elements before it
            // have already been added.
            for ( int i = 0; i < infos.Length; i++ )
            {
                this.Add( infos[ i ] );
            }
        }

        public void Add( TextureUsageInfoCollection infos )
        {
            if ( infos == null )
            {
                throw new BaseArgumentNullException( "infos" );
            }
            for ( int i = 0; i < infos.Count; i++ )
            {
                this.Add( infos[ i ] );
            }
        }

        /// <summary>
        /// Insert a new TextureInfo instance
        /// </summary>
        /// <param name="index"></param>
        /// <param name="info"></param>
        public void Insert( int index, TextureUsageInfo info )
        {
            if ( info == null )
            {
                throw new BaseArgumentNullException( "info" );
            }
            // The index may range from 0 to Count; List.Insert rejects anything outside that
            // range.
            this.List.Insert( index, info );
        }

        /// <summary>
        /// Check if TextureInfo instance is already in the collection
        /// </summary>
        /// <param name="info"></param>
        /// <returns>bool</returns>
        public bool Contains( TextureUsageInfo info )
        {
            if ( info == null )
            {
                throw new BaseArgumentNullException( "info" );
            }
            // Membership is by reference through IndexOf, so a clone of an entry is not found.
            return ( IndexOf( info ) == -1 ? false : true );
        }

        public int IndexOf( TextureUsageInfo info )
        {
            if ( info == null )
            {
                throw new BaseArgumentNullException( "info" );
            }
            for ( int i = 0; i < this.Count; i++ )
            {
                if ( this[ i ] == info )
                {
                    return i;
                }
            }
            return -1;
        }

        public void Remove( TextureUsageInfo info )
        {
            if ( info == null )
            {
                throw new BaseArgumentNullException( "info" );
            }
            // Through CollectionBase, removing an entry that is not in the collection throws
            // ArgumentException.
            this.List.Remove( info );
        }

        /// <summary>
        /// This will search for the users of all the TextureInfo items
        /// in this collection.
        /// </summary>
        public void FindUsers()
        {
            // Entries are updated in order; if one throws, later entries keep their previous
            // users.
            foreach ( TextureUsageInfo info in this )
            {
                info.FindUsers();
            }
        }

        public virtual TextureUsageInfo this[ int index ]
        {
            get
            {
                // An out-of-range index throws from the underlying list.
                return this.List[ index ] as TextureUsageInfo;
            }
        }

        /// <summary>
        /// return the TextureUsageInformation of the texture with this guid
        /// </summary>
        public virtual TextureUsageInfo this[ Guid textureGuid ]
        {
            get
            {
                foreach ( TextureUsageInfo info in this.List )
                {
                    // Returns the first entry whose texture has this GUID, or null if none does;
                    // an entry built with a null texture would throw here.
                    if ( info.Texture.GUID == textureGuid )
                    {
                        return info;
                    }
                }
                return null;
            }
        }
        #endregion
    }
}
