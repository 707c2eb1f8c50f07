namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The drawing server's application object.
    /// </summary>
    [ComImport]
    [Guid("31DFA539-6878-5D5E-91E8-2C7FF7A4C644")]
    public interface IAcadApplication
    {
        AcadDocuments Documents { get; }

        void Quit();
    }
}
