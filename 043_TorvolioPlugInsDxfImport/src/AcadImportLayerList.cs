using System;
using System.Collections.Generic;

namespace Torvolio.PlugIns.DxfImport;

/// <summary>List of layers which can be imported from an Autocad DWG or DXF file.</summary>
[Serializable]
public class AcadImportLayerList : List<AcadImportLayer>, ICloneable
{
    /// <summary>Returns a copy of the layer list.</summary>
    /// <returns>A copy of the layer list.</returns>
    public object Clone()
    {
        var acadImportLayerList = new AcadImportLayerList();
        foreach (var item in this)
        {
            acadImportLayerList.Add((AcadImportLayer)item.Clone());
        }

        return acadImportLayerList;
    }

    /// <summary>Gets the layer with the given name, <see langword="null" /> if none was found.</summary>
    public virtual AcadImportLayer this[string name]
    {
        get
        {
            foreach (var item in this)
            {
                // Passing null finds LAYER0, whose name is null.
                if (item.Name == name)
                {
                    return item;
                }
            }

            return null;
        }
    }
}
