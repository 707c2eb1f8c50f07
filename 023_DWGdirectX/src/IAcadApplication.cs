namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The drawing server's application object.
    /// </summary>
    [ComImport]
    [Guid("99035E55-17AD-5B4B-8C12-D4F308D401EB")]
    public interface IAcadApplication
    {
        AcadDocuments Documents { get; }

        object GetInterfaceObject(string ProgID);
    }
}
