using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo.Serialization;
using TeighaX;

namespace Torvolio.PlugIns.DxfImport;

/// <summary>Entity imported from an Autocad DWG of DXF file.</summary>
public abstract class AcadImportEntity : ISerializable, ICloneable
{
    /// <summary>The ID of the original entity.</summary>
    private long mId;

    /// <summary>The layer of the entity.</summary>
    private string mLayerName;

    /// <summary>
    /// Serialized format version of the entity; the Version setter only ever raises it.
    /// </summary>
    private int mVersion;

    /// <summary>The block that contains the entity.</summary>
    private AcadImportBlock mBlock;

    /// <summary>
    ///     The layer of the entity (references AcadDrawingProperties.LayerList if not <see langword="null" />, otherwise a copy
    ///     of the current real layer).
    /// </summary>
    private AcadImportLayer mLayer;

    private const int cCurrentVersion = 0;

    /// <summary>Returns a copy of the entity.</summary>
    /// <returns>A copy of the entity.</returns>
    public abstract object Clone();

    /// <summary>Converts the current entity to a 2D-object.</summary>
    /// <returns>Returns the converted entity.</returns>
    public abstract V2DObject CreateV2DObject();

    /// <summary>Calculates the currents bounding box.</summary>
    /// <param name="boundingBox">The bounding box to update.</param>
    public abstract void AddBounds(BBox2 boundingBox);

    /// <summary>Translates the coordinates of the entity by the given translation vector.</summary>
    /// <param name="translation">The translation vector to use.</param>
    public abstract void Translate(Vector2 translation);

    /// <summary>Initializes the import-entity by an autocad-entity.</summary>
    /// <param name="entity">The autocad-entity as base value.</param>
    public AcadImportEntity(IAcadEntity entity)
    {
        // The layer is kept by name only; the layer object and the block are linked later by
        // RestoreReferences.
        mId = entity.ObjectID;
        mLayerName = entity.Layer;
        mVersion = 0;
        mBlock = null;
        mLayer = null;
    }

    /// <summary>Copy-constructor, clones the given entity.</summary>
    /// <param name="source">Entity to copy.</param>
    public AcadImportEntity(AcadImportEntity source)
    {
        mId = source.mId;
        mLayerName = source.mLayerName;
        mVersion = source.mVersion;
        mBlock = source.mBlock;
        mLayer = source.mLayer;
    }

    /// <summary>Serialization constructor.</summary>
    /// <param name="info">SerializationInfo with all fields.</param>
    /// <param name="context">Streaming context for deserialization.</param>
    protected AcadImportEntity(SerializationInfo info, StreamingContext context)
    {
        //load id
        try
        {
            // A missing or unreadable ID is ignored and leaves the ID at zero instead of failing
            // the load.
            mId = (long)info.GetValue("ID", typeof(long));
        }
        catch
        {
        }

        //load ref-string of layer
        try
        {
            mLayerName = info.GetString("LayerName");
            // Version is read only when loading a document whose file version is above 0.2; older
            // documents have no such field and get 0. With any other loader, or when reading the
            // layer name fails, the version stays 0.
            if (context.Context is SerializationContext sc && sc.CurrentLoader is Torvolio.CyCore.Serialization.DocumentLoader)
            {
                if (sc.FileVersionLow > 2 || sc.FileVersionHigh > 0)
                {
                    mVersion = info.GetInt32("Version");
                }
                else
                {
                    mVersion = 0;
                }
            }
        }
        catch
        {
        }

        //assume blocks not set
        mBlock = null;
        mLayer = null;
    }

    /// <summary>Performs serialization.</summary>
    /// <param name="info">SerializationInfo for serialization.</param>
    /// <param name="context">Streaming context for serialization.</param>
    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
        //id
        info.AddValue("ID", mId);
        //layer-name
        info.AddValue("LayerName", mLayerName);
        //version
        info.AddValue("Version", mVersion);
    }

    /// <summary>Gets the ID of the original entity.</summary>
    public long ID => mId;

    /// <summary>Gets the block that contains the entity.</summary>
    public AcadImportBlock Block => mBlock;

    /// <summary>Gets the layer of the entity (references AcadDrawingProperties.LayerList).</summary>
    public AcadImportLayer Layer => mLayer;

    protected int Version
    {
        get => mVersion;
        // Takes the larger of the current and new values, so the version never goes down; setting
        // 0 after 2 keeps 2.
        set => mVersion = Torvolio.CyMath.Util.Max(mVersion, value);
    }

    /// <summary>Copies all basic members to the given destination entity.</summary>
    /// <param name="destEntity">Destination entity.</param>
    public virtual void CopyValuesTo(AcadImportEntity destEntity)
    {
        if (destEntity == null)
        {
            return;
        }

        //id
        destEntity.mId = mId;
        //layer-name
        destEntity.mLayerName = mLayerName;
        //block
        destEntity.mBlock = mBlock;
        //layer
        destEntity.mLayer = mLayer;
    }

    /// <summary>Copies all basic members from the given source entity.</summary>
    /// <param name="sourceEntity">Source entity.</param>
    public void CopyValuesFrom(AcadImportEntity sourceEntity)
    {
        if (sourceEntity == null)
        {
            return;
        }

        // Delegates to the source's virtual CopyValuesTo so that derived types of the source copy
        // their own fields as well.
        sourceEntity.CopyValuesTo(this);
    }

    /// <summary>Restores all references after serialization/cloning.</summary>
    /// <param name="parentBlock">The parentBlock used to restore the referencing entity.</param>
    /// <param name="layers">The layers used to restore the referencing entity.</param>
    public void RestoreReferences(AcadImportBlock parentBlock, AcadImportLayerList layers)
    {
        //block
        mBlock = parentBlock;
        //find layer in list
        mLayer = null;
        // A null layer list leaves the entity without a layer, which filtering treats as always
        // visible.
        var layerCount = ((layers != null) ? layers.Count : 0);
        for (var i = 0; i < layerCount; i++)
        {
            var AcadImportLayer = layers[i];
            // Matching ignores case, so "Walls" and "WALLS" resolve to the same layer; the first
            // match wins when names repeat.
            if (string.Compare(AcadImportLayer.Name, mLayerName, ignoreCase: true) == 0)
            {
                mLayer = AcadImportLayer;
                break;
            }
        }
    }

    /// <summary>Calculates the current bounding box.</summary>
    /// <param name="boundingBox">The bounding box to update.</param>
    /// <param name="transformation">The transforamtion to apply.</param>
    public void AddBounds(BBox2 boundingBox, Matrix4 transformation)
    {
        // The entity's own bounds are transformed on their own before merging, so the
        // transformation never applies to bounds already in the target box.
        var bBox = new BBox2();
        AddBounds(bBox);
        bBox.Transform(transformation);
        boundingBox.AddBounds(bBox);
    }
}
