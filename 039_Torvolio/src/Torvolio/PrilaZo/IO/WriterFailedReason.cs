/*
 * Reasons a write failed; NoWriteAccess is zero, so an unset value reads as NoWriteAccess.
 */
namespace Torvolio.PrilaZo.IO {
    public enum WriterFailedReason {
        NoWriteAccess = 0,
        Unknown = 1,
    }
}
