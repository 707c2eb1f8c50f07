/*
 * Embedding modes numbered from Never at zero upward; no member has an explicit value, so no two
 * names share a number, and reordering members changes their numeric values.
 */
namespace Torvolio.PrilaZo.IO {
    public enum FileEmbeddingType {
        Never,
        Always,
        OnlyIfNotFound,
        OnlyIfNotLocal,
        Default,
        Auto,
        Embed,
        EmbedUsedTextures,
        EmbedUsedTexturesSave,
        External,
        NotCompressed,
        All,
        None,
        LinkFile,
        EmbedFile,
        Reference,
        AllowExternalFile,
        ForceInternalFile,
        Embedded,
        Internal,
        // named by the mesh object (056 Graphics3D/BMeshObject.cs), each its own
        NonStandard,
        AllowForeignFormat,
    }
}
