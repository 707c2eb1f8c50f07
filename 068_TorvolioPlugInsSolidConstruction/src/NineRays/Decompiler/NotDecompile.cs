using System;
namespace NineRays.Decompiler {

    /// <summary>
    /// Indicates the entire class/field/method should not be decompiled or displayed.
    /// </summary>
    class NotDecompile : Attribute {

    }
}
