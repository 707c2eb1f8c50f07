using System;
using System.Collections.Generic;

namespace MelviZa.Dxf.Translators
{
    /// <summary>
    /// The protocol of a DXF import: the entity types that were not converted into drawing objects, with their
    /// counts (written from its caller, the protocol dialog ImportProtocolcs).
    /// </summary>
    internal class DxfImportProtocol
    {
        public DxfImportProtocol(Dictionary<Type, int> items)
        {
            Items = items;
        }

        public Dictionary<Type, int> Items { get; private set; }
    }
}
