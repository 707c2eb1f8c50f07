using devDept.Eyeshot.Translators;

namespace A
{
    /// <summary>
    /// The reader factory of the DXF drawing: the reader of a drawing file. Written from its caller
    /// (DxfDrawing.Load), which runs the reader and adds what it read to its workspace.
    /// </summary>
    internal static class LX
    {
        internal static ReadFileAsync L(string fileName)
        {
            return new ReadDXF(fileName);
        }
    }
}
