/*
 * COM view of an open drawing: its layers, database and model space, and the calls that save or
 * close it.
 */
namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// An open drawing.
    /// </summary>
    [ComImport]
    [Guid("03D0F8F8-C903-5FD7-B8BB-7B278EADD848")]
    public interface IAcadDocument
    {
        AcadLayers Layers { get; }

        IAcadDatabase Database { get; }

        IAcadModelSpace ModelSpace { get; }

        /// <summary>
        /// Both calls take their settings as object arguments, passed as COM variants.
        /// </summary>
        void SaveAs(string FullFileName, object SaveAsType, object vSecurityParams);

        void Close(object SaveChanges, object FileName);
    }
}
