using System;
using System.Collections.Generic;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.PlugIns.DxfImport;

/// <summary>List of entities which can be imported from an Autocad DWG or DXF file.</summary>
[Serializable]
public class AcadImportEntityList : List<AcadImportEntity>, ICloneable
{
    public object Clone()
    {
        // Null entries are dropped from the copy, so the clone may hold fewer items than the
        // source.
        var acadImportEntityList = new AcadImportEntityList();
        foreach (var item in (this))
        {
            if (item != null)
            {
                acadImportEntityList.Add((AcadImportEntity)item.Clone());
            }
        }

        return acadImportEntityList;
    }

    /// <summary>Calculates the current bounding box.</summary>
    /// <param name="boundingBox">The bounding box to update.</param>
    public void AddBounds(BBox2 boundingBox)
    {
        foreach (var item in this)
        {
            // Entities without a resolved layer always count; entities on a deselected layer are
            // left out of the bounds. Null entries would throw here.
            if (item.Layer == null || item.Layer.Selected)
            {
                item.AddBounds(boundingBox);
            }
        }
    }

    /// <summary>Calculates the current bounding box.</summary>
    /// <param name="boundingBox">The bounding box to update.</param>
    /// <param name="transformation">The transforamtion to apply.</param>
    public void AddBounds(BBox2 boundingBox, Matrix4 transformation)
    {
        foreach (var item in this)
        {
            if (item.Layer == null || item.Layer.Selected)
            {
                item.AddBounds(boundingBox, transformation);
            }
        }
    }

    /// <summary>Translates the coordinates of the entity by the given translation vector.</summary>
    /// <param name="translation">The translation vector to use.</param>
    public void Translate(Vector2 translation)
    {
        foreach (var item in this)
        {
            // Translation ignores the layer selection and moves every entity.
            item.Translate(translation);
        }
    }
}
