/*
 * Holds a named link to a 3D object: name, Guid and link string, set once by a constructor and
 * read-only afterwards.
 */
using System;

namespace Torvolio.PlugIns.Converter.Online3DObjects
{
    public class Object3DLink
    {
        #region Constructors
        public Object3DLink(string name, Guid guid, string link)
        {
            this.Name = name;
            this.Guid = guid;
            this.Link = link;
        }

        /// <summary>
        /// Copies the three values of another instance; a null source throws.
        /// </summary>
        public Object3DLink(Object3DLink source)
        {
            this.Name = source.Name;
            this.Guid = source.Guid;
            this.Link = source.Link;
        }
        #endregion

        #region Properties
        public string Name { get; }
        public Guid Guid { get; }
        public string Link { get; }
        #endregion
    }
}
