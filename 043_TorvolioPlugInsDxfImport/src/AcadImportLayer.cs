using System;
using System.Runtime.Serialization;

namespace Torvolio.PlugIns.DxfImport;

/// <summary>Represents a layer with its name and the ID of the original layer used in the Autocad DXF or DWG file.</summary>
[Serializable]
public class AcadImportLayer : ICloneable, ISerializable
{
    /// <summary>ID of the original layer in Autocad DXF (>= 1) or DWG file (>= 11), negative if not set.</summary>
    private int mId;

    /// <summary>Name of the original layer in Autocad DXF or DWG file, <see langword="null" /> for LAYER0.</summary>
    private string mName;

    /// <summary>True, if entities on the layer should be selected, otherwise false.</summary>
    private bool mSelected;

    /// <summary>Initializes the import-layer by the given ID and name.</summary>
    /// <param name="id">The id to use.</param>
    /// <param name="name">The name to use.</param>
    public AcadImportLayer(int id, string name)
    {
        mId = id;
        mName = name;
        // New layers start out selected, so by default everything is imported.
        mSelected = true;
    }

    /// <summary>Copy-constructor, clones the given layer.</summary>
    /// <param name="source">Layer to copy.</param>
    public AcadImportLayer(AcadImportLayer source)
    {
        mId = source.mId;
        mName = source.mName;
        mSelected = source.mSelected;
    }

    /// <summary>Serialization constructor.</summary>
    /// <param name="info">SerializationInfo with all fields.</param>
    /// <param name="context">Streaming context for deserialization.</param>
    protected AcadImportLayer(SerializationInfo info, StreamingContext context)
    {
        // Unlike entities, layers read every field strictly, so a missing field makes loading
        // fail.
        mId = info.GetInt32("ID");
        mName = info.GetString("Name");
        mSelected = info.GetBoolean("Selected");
    }

    /// <summary>Returns a copy of the layer.</summary>
    /// <returns>Copy of the layer.</returns>
    public object Clone()
    {
        return new AcadImportLayer(this);
    }

    /// <summary>Performs serialization.</summary>
    /// <param name="info">SerializationInfo for serialization.</param>
    /// <param name="context">Streaming context for serialization.</param>
    public void GetObjectData(SerializationInfo info, StreamingContext context)
    {
        //id
        info.AddValue("ID", mId);
        //name
        info.AddValue("Name", mName);
        //selected
        info.AddValue("Selected", mSelected);
    }

    /// <summary>Gets the ID of the original layer.</summary>
    public int ID => mId;

    /// <summary>Gets the name of the original layer, <see langword="null" /> for LAYER0.</summary>
    public string Name => mName;

    /// <summary>True, if entities on the layer should be selected, otherwise false.</summary>
    public bool Selected
    {
        get => mSelected;
        set => mSelected = value;
    }

    /// <summary>Copies the basic values to the give destination layer.</summary>
    /// <param name="destLayer">The destination layer.</param>
    public void CopyValuesTo(AcadImportLayer destLayer)
    {
        if (destLayer == null)
        {
            return;
        }

        //id
        destLayer.mId = mId;
        //name
        destLayer.mName = mName;
        //selected
        destLayer.mSelected = mSelected;
    }

    /// <summary>Copies the basic values from the given source layer.</summary>
    /// <param name="sourceLayer">The source layer.</param>
    public void CopyValuesFrom(AcadImportLayer sourceLayer)
    {
        if (sourceLayer == null)
        {
            return;
        }

        sourceLayer.CopyValuesTo(this);
    }

    /// <summary>Returns a string that represents the current object.</summary>
    /// <returns>A string that represents the current object.</returns>
    public override string ToString()
    {
        // May return null for LAYER0, as the name is null there.
        return mName;
    }
}
