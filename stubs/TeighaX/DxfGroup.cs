// Stand-in for the DWG/DXF COM server: one group (code and value text) of an ASCII DXF file.
namespace TeighaXServer
{
    internal struct DxfGroup
    {
        internal readonly int Code;
        internal readonly string Value;

        internal DxfGroup(int code, string value)
        {
            Code = code;
            Value = value;
        }
    }
}
