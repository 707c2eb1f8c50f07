namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A line type with its dash pattern.
    /// </summary>
    [ComImport]
    [Guid("7BA6E678-CB56-5A69-97ED-6224AD2BDCBE")]
    public interface IOdaLineType : IAcadLineType
    {
        string Description { get; set; }

        int NumDashes { get; set; }

        double PatternLength { get; set; }

        void set_DashLengthAt(int Index, double pVal);
    }
}
