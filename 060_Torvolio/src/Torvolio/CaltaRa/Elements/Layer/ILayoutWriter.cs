using Torvolio.PrilaZo.IO;

namespace Torvolio.CaltaRa.Elements.Layer
{
    /// <summary>
    /// <para> Creates a file to store the information contained in the
    /// argument. </para>
    /// </summary>
    public interface ILayoutWriter : ITorvolioWriter
    {
        /// <summary>
        /// <para> Saves the information - contained in the
        /// <see cref="BaseLayoutProperties" /> argument - to the path defined
        /// by the string argument. </para>
        /// <para> Returns true if operation was successful, false otherwise.
        /// </para>
        /// </summary>
        bool Write(Layer.BaseLayoutProperties layoutProps, string fileName);
    }
}
