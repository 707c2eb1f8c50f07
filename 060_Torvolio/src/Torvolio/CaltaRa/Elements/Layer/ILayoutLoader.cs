using Torvolio.PrilaZo.IO;

namespace Torvolio.CaltaRa.Elements.Layer
{
    /// <summary>
    /// <para> Provides the methods to read a file containing layout information
    /// with which the layout properties class is constructed. </para>
    /// <seealso cref="Torvolio.CyUtil.IO.ITorvolioLoader" />
    /// <seealso cref="Torvolio.CyUtil.IO.ILoaderPreviewProvider" />
    /// </summary>
    public interface ILayoutLoader : ITorvolioLoader, ILoaderPreviewProvider
    {
        /// <summary>
        /// <para> Creates a <see cref="BaseLayoutProperties" /> instance from
        /// the file defined by the argument. </para>
        /// </summary>
        BaseLayoutProperties Load(string fileName);
    }
}
