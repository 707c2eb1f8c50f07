namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The open drawings of the application.
    /// </summary>
    [ComImport]
    [Guid("6E1D8AF4-2D1C-5A97-9203-90A03AD2188A")]
    public interface IAcadDocuments : System.Collections.IEnumerable
    {
        int Count { get; }

        AcadDocument Open(string Name, object ReadOnly, object Password);

        void Close();
    }
}
