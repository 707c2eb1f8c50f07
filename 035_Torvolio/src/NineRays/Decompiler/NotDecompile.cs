/*
 * Defines an internal attribute type with no members besides an empty public constructor.
 */
namespace NineRays.Decompiler {

    internal class NotDecompile : System.Attribute {

        public NotDecompile() {
        }
    }
}
