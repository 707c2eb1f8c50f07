namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A true colour; made by GetInterfaceObject("DWGdirectX.AcadAcCmColor").
    /// </summary>
    [ComImport]
    [Guid("06A2B07A-7D69-5677-810F-1FA65A035BC6")]
    public interface IAcadAcCmColor
    {
        AcColorMethod ColorMethod { get; set; }

        void SetRGB(int Red, int Green, int Blue);
    }
}
