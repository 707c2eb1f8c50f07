/*
 * Records which scene materials use one texture, either as base texture or as normal map. The
 * texture constructor starts with an empty user list. The copy constructor and Clone share the
 * same texture reference but give the copy its own cloned list. Users stays empty until FindUsers
 * runs, and each run rebuilds it from the scene's current materials.
 */
using System;
using Brivelin.CyVisu.Collections;
using Brivelin.CyVisu.Public;

namespace Brivelin.PlugIns.Diagnostics
{
    public class TextureUsageInfo : ICloneable
    {
        #region Members
        private ITexture texture_;
        private MaterialList          materialList        = null;
        #endregion

        #region Constructors
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="texture"></param>
        public TextureUsageInfo( ITexture texture )
        {
            this.texture_       = texture;
            materialList        = new MaterialList();
        }

        public TextureUsageInfo( TextureUsageInfo source )
        {
            this.texture_       = source.texture_;

            // Cloning the list keeps later FindUsers calls on the copy from changing the source's
            // Users.
            materialList        = ( MaterialList ) source.materialList.Clone();
        }

        /// <summary>
        /// Clone the object
        /// </summary>
        public Object Clone()
        {
            return new TextureUsageInfo( this );
        }
        #endregion

        #region Public properties

        public ITexture Texture
        {
            get{ return this.texture_;}
        }

        public MaterialList Users
        {
            get{ return this.materialList;}
        }

        #endregion

        #region Public members

        public void FindUsers()
        {
            // delete already stored references
            if ( materialList == null )
            {
                materialList        = new MaterialList();
            }
            else
            {
                // Clearing first means repeated calls reflect only the current scene rather than
                // accumulating earlier matches.
                materialList.Clear();
            }

            // find new references
            foreach ( IMaterial material in SceneManager.GetMaterials( false ) )
            {
                // lookup the base texture
                if ( material.HasTexture )
                {
                    // Interface operands compare by reference, so only the very same texture
                    // object counts as a match.
                    if ( material.BaseTexture == this.texture_ )
                    {
                        this.materialList.Add( material );
                    }
                }

                // if it's a normal map the texture is also used by the material
                if ( material.HasNormalMap )
                {
                    // This is checked independently of the base texture, so a material using this
                    // texture for both slots is added twice.
                    if ( material.NormalMap == this.texture_ )
                    {
                        this.materialList.Add( material );
                    }
                }
            }
        }
        #endregion
    }
}
