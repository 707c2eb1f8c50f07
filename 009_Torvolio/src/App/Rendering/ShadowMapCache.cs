/*
 * Tracks OpenGL texture names for light shadow maps and for textures, each in a dictionary keyed
 * by the owner's GUID, and deletes the GPU textures when entries are removed or go unused. Lookups
 * stamp an entry with the cache's current frame number. Callers advance that number by calling
 * NextFrame once per frame, which also runs Validate. Validate scans only on every 25th call and
 * evicts entries whose stamp lags more than 200 frames behind. TextureCache also uploads pixel
 * data itself and caches the generated name so repeat requests reuse it.
 */
using System;
using System.Collections.Generic;

using Torvolio.CyMath;
using Torvolio.CyVisu.Public;

using Tao.OpenGl;

namespace App.Rendering
{
    //! \brief Stores shadow map data for a light
    internal class ShadowMapEntry
    {
        /// <summary>
        /// OpenGL texture name; a negative value means there is no GPU texture, so removal and
        /// eviction skip deleting it.
        /// </summary>
        public int id;
        public Vector3 position;
        public Vector3 direction;
        /// <summary>
        /// InvalidateShadowMaps sets this to true on every entry; nothing in this class clears it.
        /// </summary>
        public bool needsUpdate;

        public Matrix4 lightProjection;
        public Matrix4 lightView;
        public double lightFarPlane = -1.0;

        /// <summary>
        /// Cache frame number at the last FindShadowMap hit; Validate compares it with the current
        /// frame to decide eviction.
        /// </summary>
        public int lastFrame;
    };

    //! \brief Manages shadow maps for light sources and frees those not used for a while.
    internal class ShadowMapCache : Dictionary<Guid, ShadowMapEntry>
    {
        /// <summary>
        /// Returns null for a null light or an unknown GUID; a hit refreshes lastFrame so the entry
        /// survives the next eviction scan.
        /// </summary>
        public ShadowMapEntry FindShadowMap(ILightNode lt)
        {
            if (lt == null)
                return null;

            if (ContainsKey(lt.GUID))
            {
                ShadowMapEntry sm = this[lt.GUID];
                sm.lastFrame = mLastFrame;
                return sm;
            }

            return null;
        }

        public void RemoveShadowMap(ILightNode lt)
        {
            if (lt == null)
                return;

            if (ContainsKey(lt.GUID))
            {
                ShadowMapEntry sm = this[lt.GUID];
                // The entry leaves the dictionary before its texture is freed; an id below zero
                // has no GPU texture to delete.
                Remove(lt.GUID);

                if (sm.id >= 0)
                {
                    int[] a = { sm.id };
                    Gl.glDeleteTextures(1, a);
                }
            }
        }

        public void RemoveAllShadowMaps()
        {
            foreach (KeyValuePair<Guid, ShadowMapEntry> kvp in this)
            {
                ShadowMapEntry sm = kvp.Value;
                if (sm != null && sm.id >= 0)
                {
                    int[] a = { sm.id };
                    Gl.glDeleteTextures(1, a);
                }
            }

            // Clear runs after the loop because changing a Dictionary while enumerating it throws.
            Clear();
        }

        public void Validate()
        {
            // An empty cache neither counts calls nor scans, so the 25-call cycle only advances
            // while entries exist.
            if (Count <= 0)
                return;

            mFrameCount++;
            if (mFrameCount < kValidateFrames)
                return;

            mFrameCount = 0;

            // For each texture that wasn't used for while, free
            List<Guid> validKeys = null;
            foreach (KeyValuePair<Guid, ShadowMapEntry> kvp in this)
            {
                ShadowMapEntry sm = kvp.Value;
                // Eviction needs a gap of more than 200 frames. With lastFrame 10, the entry
                // survives at frame 210 (gap 200) and is evicted by the first scan at 211 or
                // later. Because scans run every 25 calls, removal can come up to 24 frames after
                // that. Entries with a negative id are never evicted.
                if (sm != null && sm.id >= 0 && (mLastFrame - sm.lastFrame) > kVMissedFrames)
                {
                    int[] a = { sm.id };
                    Gl.glDeleteTextures(1, a);

                    if (validKeys == null)
                        validKeys = new List<Guid>();

                    validKeys.Add(kvp.Key);
                }
            }

            // Keys are removed only after enumeration ends, since removing during the foreach
            // would invalidate the enumerator.
            if (validKeys != null)
            {
                foreach (Guid guid in validKeys)
                    Remove(guid);
            }
        }

        public void InvalidateShadowMaps()
        {
            foreach (KeyValuePair<Guid, ShadowMapEntry> kvp in this)
            {
                ShadowMapEntry sm = kvp.Value;
                if (sm != null)
                    sm.needsUpdate = true;
            }
        }


        /// <summary>
        /// Call once per rendered frame: advancing mLastFrame ages every entry that has not been
        /// looked up since.
        /// </summary>
        public void NextFrame()
        {
            mLastFrame++;
            Validate();
        }

        public int CurrentFrame { get { return mLastFrame; } }

        private const int kValidateFrames = 25;
        private const int kVMissedFrames = 200;

        /// <summary>
        /// Counts Validate calls since the last scan and is reset to 0 when it reaches
        /// kValidateFrames.
        /// </summary>
        private int mFrameCount;
        private int mLastFrame;
    };

    //! \brief A structure stored for each texture
    internal class TextureEntry
    {
        public int id;
        public int lastFrame;
    };

    //! \brief Manages texture's GPU data as well as validity
    internal class TextureCache : Dictionary<Guid, TextureEntry>
    {
        /// <summary>
        /// Returns the cached GL name, or -1 for a null texture or an unknown GUID; a hit refreshes
        /// lastFrame.
        /// </summary>
        public int FindTexture(ITexture tex)
        {
            if (tex == null)
                return -1;

            if (ContainsKey(tex.GUID))
            {
                TextureEntry obj = this[tex.GUID];
                obj.lastFrame = mLastFrame;
                return obj.id;
            }

            return -1;
        }

        public void RemoveTexture(ITexture tex)
        {
            if (tex == null)
                return;

            if (ContainsKey(tex.GUID))
            {
                TextureEntry obj = this[tex.GUID];
                Remove(tex.GUID);

                if (obj.id >= 0)
                {
                    int[] a = { obj.id };
                    Gl.glDeleteTextures(1, a);
                }
            }
        }

        public void RemoveAllTextures()
        {
            foreach (KeyValuePair<Guid, TextureEntry> kvp in this)
            {
                TextureEntry obj = kvp.Value;
                if (obj != null && obj.id >= 0)
                {
                    int[] a = { obj.id };
                    Gl.glDeleteTextures(1, a);
                }
            }

            Clear();
        }

        /// <summary>
        /// Dictionary.Add throws on a duplicate GUID, so callers check FindTexture first, as
        /// TextureToGL and NormalMapToGL do.
        /// </summary>
        public void AddTexture(ITexture theTex, int id)
        {
            if (theTex == null)
                return;

            TextureEntry obj = new TextureEntry();
            obj.id = id;
            obj.lastFrame = mLastFrame;
            Add(theTex.GUID, obj);
        }

        /// <summary>
        /// Same scan as ShadowMapCache.Validate: on every 25th call to a non-empty cache, entries
        /// unused for more than 200 frames are deleted from the GPU and the dictionary.
        /// </summary>
        public void Validate()
        {
            if (Count <= 0)
                return;

            mFrameCount++;
            if (mFrameCount < kValidateFrames)
                return;

            mFrameCount = 0;

            // For each texture that wasn't used for while, free
            List<Guid> validKeys = null;
            foreach (KeyValuePair<Guid, TextureEntry> kvp in this)
            {
                TextureEntry obj = kvp.Value;
                if (obj != null && obj.id >= 0 && (mLastFrame - obj.lastFrame) > kVMissedFrames)
                {
                    int[] a = { obj.id };
                    Gl.glDeleteTextures(1, a);

                    if (validKeys == null)
                        validKeys = new List<Guid>();

                    validKeys.Add(kvp.Key);
                }
            }

            if (validKeys != null)
            {
                foreach (Guid guid in validKeys)
                    Remove(guid);
            }
        }

        /// <summary>
        /// Uploads the pixels as a mipmapped 2D texture in BGRA byte order and returns its GL name.
        /// It returns -1 if the texture or its pixels are null, or if any GL call throws. A texture
        /// already in the cache returns its existing name without another upload. The new texture
        /// is left bound on return.
        /// </summary>
        public int TextureToGL(ITexture tex)
        {
            if (tex == null || tex.Pixels == null)
                return -1;

            // If texture already uploaded, reuse it
            int id = FindTexture(tex);
            // The cache is keyed only by GUID, so a texture first uploaded through NormalMapToGL
            // returns that upload here too.
            if (id >= 0)
                return id;

            int[] texId = { 0 };
            bool success = true;

            try
            {
                Gl.glEnable(Gl.GL_TEXTURE_2D);

                Gl.glGenTextures(1, texId);
                Gl.glBindTexture(Gl.GL_TEXTURE_2D, texId[0]);

                // Internal format 4 requests four color components per texel.
                Glu.gluBuild2DMipmaps(Gl.GL_TEXTURE_2D, 4, tex.Width, tex.Height,
                    Gl.GL_BGRA, Gl.GL_UNSIGNED_BYTE, tex.Pixels );

                // Either side at or below 32 selects nearest filtering. A 32x512 texture gets
                // GL_NEAREST, while a 64x64 texture gets linear magnification and trilinear mipmap
                // minification.
                if (tex.Width <= 32 || tex.Height <= 32)
                {
                    Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MAG_FILTER, Gl.GL_NEAREST);
                    Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MIN_FILTER, Gl.GL_NEAREST);
                }
                else
                {
                    Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MAG_FILTER, Gl.GL_LINEAR);
                    Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MIN_FILTER, Gl.GL_LINEAR_MIPMAP_LINEAR);
                }

                Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_WRAP_S, Gl.GL_REPEAT);
                Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_WRAP_T, Gl.GL_REPEAT);
            }
            catch
            {
                success = false;
            }

            // A failed upload is not cached, so the next call tries again.
            if ( !success )
                return -1;

            AddTexture(tex, texId[0]);

            return texId[0];
        }

        /// <summary>
        /// Works like TextureToGL, but uploads only base level 0 without mipmaps and always uses
        /// nearest filtering, so each sample is one unblended texel.
        /// </summary>
        public int NormalMapToGL(ITexture tex)
        {
            if (tex == null || tex.Pixels == null)
                return -1;

            // If texture already uploaded, reuse it
            int id = FindTexture(tex);
            if (id >= 0)
                return id;

            int[] texId = { 0 };
            bool success = true;

            try
            {
                Gl.glEnable(Gl.GL_TEXTURE_2D);

                Gl.glGenTextures(1, texId);
                Gl.glBindTexture(Gl.GL_TEXTURE_2D, texId[0]);

                Gl.glTexImage2D(Gl.GL_TEXTURE_2D, 0, 4,
                    tex.Width, tex.Height, 0, Gl.GL_BGRA, Gl.GL_UNSIGNED_BYTE, tex.Pixels);

                Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MAG_FILTER, Gl.GL_NEAREST);
                Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_MIN_FILTER, Gl.GL_NEAREST);

                Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_WRAP_S, Gl.GL_REPEAT);
                Gl.glTexParameteri(Gl.GL_TEXTURE_2D, Gl.GL_TEXTURE_WRAP_T, Gl.GL_REPEAT);
            }
            catch
            {
                success = false;
            }

            if (!success)
                return -1;

            AddTexture(tex, texId[0]);

            return texId[0];
        }

        public void NextFrame()
        {
            mLastFrame++;
            Validate();
        }

        /// <summary>
        /// Same thresholds as ShadowMapCache: scan on every 25th call, and evict after more than
        /// 200 frames without a lookup.
        /// </summary>
        private const int kValidateFrames = 25;
        private const int kVMissedFrames = 200;

        private int mFrameCount;
        private int mLastFrame;
    };
}
