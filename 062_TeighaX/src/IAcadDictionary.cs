namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A dictionary object of the drawing.
    /// </summary>
    [ComImport]
    [Guid("27B45450-4E67-5AE4-8E2E-44BA2E8E6B64")]
    public interface IAcadDictionary : IAcadObject
    {    }
}
