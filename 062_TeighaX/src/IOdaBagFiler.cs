namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Gives an object's data as DXF group codes (short[]) and values (object[]; a point's x/y/z as one double[3] under its x code).
    /// </summary>
    [ComImport]
    [Guid("660FC887-3184-50AB-B02A-42D7B7E931FF")]
    public interface IOdaBagFiler
    {
        void ObjectToBuffer(IAcadObject pObj, ref object codes, ref object values);
    }
}
