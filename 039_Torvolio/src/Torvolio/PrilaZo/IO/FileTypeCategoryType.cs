/*
 * Kinds of file type category, numbered from zero upward, with Custom fixed at 99.
 */
namespace Torvolio.PrilaZo.IO {
    public enum FileTypeCategoryType {
        Backgrounds,
        NormalMaps,
        Images,
        Texture,
        Picture,
        PictureInput,
        None,
        Unknown,
        Image,
        Custom = 99,
    }
}
