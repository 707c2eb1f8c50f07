namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The layers of a drawing.
    /// </summary>
    [ComImport]
    [Guid("92F4D598-6F8C-589C-961A-2C6D4CF703C2")]
    public interface AcadLayers : IAcadLayers
    {    }
}
