namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The layers of a drawing.
    /// </summary>
    [ComImport]
    [Guid("591AEA96-86AA-54F7-9604-BFF93D3736A0")]
    public interface AcadLayers : IAcadLayers
    {    }
}
