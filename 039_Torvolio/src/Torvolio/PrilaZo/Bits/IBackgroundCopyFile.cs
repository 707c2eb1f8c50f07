namespace Torvolio.PrilaZo.Bits
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// One file of a transfer job, as an error names it. The wrapper keeps it without calling it.
    /// </summary>
    [ComImport]
    [Guid("01B7BD23-FB88-4A77-8490-5891D3E4653A")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IBackgroundCopyFile
    {
    }
}
